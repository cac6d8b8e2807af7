Imports DataAccess.Extensions
Imports System.Windows.Controls
Imports System.Windows

''' <summary>
''' Style selector for the items of the search robots list view.
''' </summary>
''' <remarks>http://www.codeproject.com/Articles/21886/Dynamic-WPF-drag-and-drop-with-note-container-class</remarks>
Public Class ListViewItemStyleSelectorSearchRobots
    Inherits System.Windows.Controls.StyleSelector

    Private i = 0
    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns no style, so the default item style is used.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="container"></param>
    ''' <returns></returns>
    Overrides Function SelectStyle(ByVal item As Object, container As System.Windows.DependencyObject) As System.Windows.Style

    End Function


End Class
