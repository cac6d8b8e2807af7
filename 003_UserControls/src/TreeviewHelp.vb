Imports CommonLib

''' <summary>
''' Pictures of the side panels: tree headers, the icon of an item kind and the saved site icons.
''' </summary>
Public Module TreeviewHelp
    ''' <summary>
    ''' A picture from a file, an address or a "./Resources/..." picture of the program.
    ''' </summary>
    Public Function GetBitmap(ByVal File As String) As BitmapImage
        Return New BitmapImage(New Uri(File, UriKind.RelativeOrAbsolute))
    End Function

    ''' <summary>
    ''' A tree item header: a small picture followed by the text.
    ''' </summary>
    Public Function getStackPanel(ByVal ImagePath As String, ByVal Text As String) As StackPanel
        Dim Panel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Panel.Children.Add(New Image With {.Source = GetBitmap(ImagePath), .Width = 16, .Height = 16, .Margin = New Thickness(0, 0, 4, 0)})
        Panel.Children.Add(New TextBlock With {.Text = Text})
        Return Panel
    End Function

    ''' <summary>
    ''' The icon of an item of the "All items" list by its TypeLink (the numbers of TypeControl).
    ''' </summary>
    Public Function GetMixicon(ByVal TypeLink As Integer) As String
        Select Case TypeLink
            Case Crm.TypeControl.favorites : Return "./Resources/link.png"
            Case Crm.TypeControl.RssFeed : Return "./Resources/news.png"
            Case Crm.TypeControl.SearchPage : Return "./Resources/search.png"
            Case Crm.TypeControl.Map : Return "./Resources/folder.png"
            Case Crm.TypeControl.Cloud : Return "./Resources/clouds.png"
            Case Crm.TypeControl.SearchPageMultiSeach : Return "./Resources/searchplus.png"
            Case Crm.TypeControl.multipleLink : Return "./Resources/group.png"
            Case Crm.TypeControl.windowsProgram : Return "./Resources/window.png"
            Case Else : Return "./Resources/settings.png"
        End Select
    End Function

    ''' <summary>
    ''' Where the icon of a site is saved (ClsUrl.getFavIcon, from the browser): one file for each
    ''' domain in options.Mapicons.
    ''' </summary>
    Public Function GetPictureFromUrl(ByVal Url As String) As String
        Dim Site As New ClsUrl(Url, options.Mapicons)
        Return CommonFunctions.plusbar(Site.MapIcons) + Site.DomainNameClean + ".jpg"
    End Function

    ''' <summary>
    ''' The saved icon of a site, or "" when the browser has not saved one yet.
    ''' </summary>
    Public Function GetPictureFromUrlTag(ByVal Url As String) As String
        Dim File As String = GetPictureFromUrl(Url)
        If IO.File.Exists(File) Then Return File
        Return ""
    End Function
End Module
