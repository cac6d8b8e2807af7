' Gives WPF list items a style through the StyleSelector hook, but SelectStyle returns Nothing for
' every item and container.
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorMap
    Inherits StyleSelector

    Private i As Object
    Sub New()
        i = 0
    End Sub

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        Dim selectedStyle As Style = Nothing
        ' A Nothing result leaves the container's style to WPF's normal lookup.
        Return selectedStyle
    End Function

End Class
