' Derives from WPF's StyleSelector, so a list control can ask it for a style for each item.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Markup
Public Class ListViewItemStyleSelectorRssFeed
    Inherits StyleSelector

    ''' <summary>
    ''' Declared without As, so its type is Object, holding a boxed 0.
    ''' </summary>
    Private i = 0
   ''' <summary>
   ''' With an empty body, this returns Nothing for every item and container.
   ''' </summary>
   Public Overrides Function SelectStyle(item As Object, container As System.Windows.DependencyObject) As System.Windows.Style
        
        End Function
    End Class
