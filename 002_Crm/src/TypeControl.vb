''' <summary>
''' Members after WebBrowser number on implicitly, so RssFeed is 2.
''' </summary>
Public Enum TypeControl
    WebBrowser = 1
    RssFeed
    SearchPage
    Map
    CloudsApp
    SearchPlus
End Enum
