' Chooses a style for each item through a WPF StyleSelector, which WPF calls with the item and its
' generated container.
Imports System.Windows.Controls
Imports System.Windows

Public Class ListViewItemStyleSelectorMultipleLink
    Inherits StyleSelector
    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    End Function
End Class
