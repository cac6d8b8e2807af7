''' <summary>
''' A tile of the icon views: a picture with its name below. A click on it raises ClickOnBlock and
''' the mouse entering it Mousenter, both with the Guid of its item.
''' </summary>
Public Class Block
    Inherits Border
    Public Event ClickOnBlock(ByVal GuidITem As Guid)
    Public Event Mousenter(ByVal GuidITem As Guid)
    Public Property GuidITem As Guid
    Private ReadOnly Picture As New Image With {.Width = 32, .Height = 32, .Margin = New Thickness(4)}
    Private ReadOnly Caption As New TextBlock With {.Width = 80, .TextAlignment = TextAlignment.Center, .TextWrapping = TextWrapping.Wrap}

    Public Sub New()
        Dim Panel As New StackPanel
        Panel.Children.Add(Picture)
        Panel.Children.Add(Caption)
        Child = Panel
        Background = Brushes.Transparent
        Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' The icon of the tile, a file or a "./Resources/..." picture of the program.
    ''' </summary>
    Public Sub Setimage(ByVal File As String)
        Picture.Source = TreeviewHelp.GetBitmap(File)
    End Sub

    ''' <summary>
    ''' A picture (an address, or an "IMAGE:" link) that fills the whole tile instead of an icon.
    ''' </summary>
    Public Sub setImageFull(ByVal File As String)
        If File.ToUpper.StartsWith("IMAGE:") Then File = File.Substring(6)
        Picture.Width = 80
        Picture.Height = 80
        Picture.Source = TreeviewHelp.GetBitmap(File)
    End Sub

    Public Sub setText(ByVal Text As String)
        Caption.Text = Text
    End Sub

    Public Sub setTOoltip(ByVal Text As String)
        ToolTip = Text
    End Sub

    Protected Overrides Sub OnMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonUp(e)
        RaiseEvent ClickOnBlock(GuidITem)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As MouseEventArgs)
        MyBase.OnMouseEnter(e)
        RaiseEvent Mousenter(GuidITem)
    End Sub
End Class
