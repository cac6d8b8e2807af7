' Supplies a WPF style selector for list items that returns no style, whatever the item.
Imports System.Windows
Imports System.Windows.Controls
Public Class ListViewItemStyleSelectorFavorites

    Inherits StyleSelector

    Dim i = 0

    ''' <summary>
    ''' Neither item nor container is read, so every call gives the same Nothing result.
    ''' </summary>
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style

        Dim cGrid As Style = Nothing

        Return cGrid

    End Function
End Class
