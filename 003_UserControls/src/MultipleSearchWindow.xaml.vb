' WPF style selector for list items whose SelectStyle hands back Nothing for every item and
' container.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Public Class ListViewItemStyleSelectorMultipleSearch
    Inherits StyleSelector
    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
        Dim etyle As Style
        ' etyle is never assigned, so Nothing is returned here.
        Return etyle
    End Function
End Class
