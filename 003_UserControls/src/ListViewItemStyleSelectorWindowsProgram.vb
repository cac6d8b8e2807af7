' Plugs into WPF as a StyleSelector that picks a Style for each list view item.
Imports Controls
Imports System.Windows
Imports System.Windows.Controls

Public Class ListViewItemStyleSelectorWindowsProgram
    Inherits StyleSelector


    Dim i = 0

    ''' <summary>
    ''' With an empty body, the function returns Nothing, the default for a Style result.
    ''' </summary>
    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As Style


    End Function
End Class
