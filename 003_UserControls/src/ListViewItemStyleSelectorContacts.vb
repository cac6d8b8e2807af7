' WPF calls this StyleSelector's SelectStyle for each item container to choose that item's style.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Public Class ListViewItemStyleSelectorContacts
    Inherits StyleSelector

    Private i = 0

    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As System.Windows.Style
    End Function
End Class
