' Supplies a WPF StyleSelector whose SelectStyle override returns Nothing for every item and
' container.
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorContactDetail
    Inherits StyleSelector

    Private i = 0
    Public Overrides Function SelectStyle(ByVal item As System.Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style
    End Function

End Class
