''' <summary>
''' Members after WebBrowser number on implicitly, so RssFeed is 2. The numbers are the TypeLinkId
''' of the items (1 favorite to 6 multiple search) and the TypeLink of the Mix view (7 to 9).
''' </summary>
Public Enum TypeControl
    WebBrowser = 1
    RssFeed
    SearchPage
    Map
    CloudsApp
    SearchPlus
    favorites = WebBrowser
    Cloud = CloudsApp
    SearchPageMultiSeach = SearchPlus
    multipleLink = 7
    windowsProgram = 8
    PageSpecial = 9
End Enum
