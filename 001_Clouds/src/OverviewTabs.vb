Imports System.Windows.Threading

''' <summary>
''' The content of the overview tab: a tile with the caption of each open tab; a click on a tile
''' shows its tab. A timer keeps the tiles up to date while the overview is open.
''' </summary>
Public Class OverviewTabs
    Inherits ScrollViewer
    Private ReadOnly Tabs As TabItemsCol
    Private ReadOnly Tiles As New WrapPanel
    Private WithEvents Timer As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(2)}

    Public Sub New(ByVal Tabs As TabItemsCol)
        Me.Tabs = Tabs
        Content = Tiles
    End Sub

    Public Sub Load()
        Tiles.Children.Clear()
        For i As Integer = 0 To Tabs.Count - 1
            Dim Index As Integer = i
            Dim Tile As New UserControls.Block With {.Margin = New Thickness(5)}
            Tile.Setimage("./Resources/overview.png")
            Tile.setText(Tabs.Item(i).Caption)
            AddHandler Tile.ClickOnBlock, Sub() Tabs.BasicTabControl.SelectedIndex = Index
            Tiles.Children.Add(Tile)
        Next
        Timer.Start()
    End Sub

    Public Sub stoptimer()
        Timer.Stop()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        Load()
    End Sub
End Class
