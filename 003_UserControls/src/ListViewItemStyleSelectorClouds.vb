' A WPF style selector for list view items that never picks a style.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorClouds
    Inherits StyleSelector

    Private i As Object = 0

#Region "Methods"

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        ' Nothing is returned for every item and container, so no style is chosen here.
        Return Nothing
    End Function

#End Region

End Class
