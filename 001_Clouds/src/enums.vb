''' <summary>
''' The kinds of tab. The kinds of link that a tab opens keep the numbers of their TypeLinkId (1
''' favorite to 6 multiple search), so a favorite group's member opens by its kind.
''' </summary>
Public Enum TypeControl
    WebBrowser = 1
    NewsPage = 2
    SearchPage = 3
    Map = 4
    Cloud = 5
    SearchPageMultiSeach = 6
    History = 7
    TabsOverview = 8
    EditControl = 9
    favorites = WebBrowser
    RSSFeed = NewsPage
End Enum

''' <summary>
''' The edit tabs: the grid or screen an edit tab holds.
''' </summary>
Public Enum EnmEditType
    favorites = 1
    Clouds = 2
    Map = 3
    WindowsProgram = 4
    PageSpecial = 5
    RssFeed = 6
    SearchRobots = 7
    Maintenance_MultipeSearch = 8
    Maintenance_Contacts = 9
    Maintenance_Groups = 10
    PsWds = 11
    GroupsSecurity = 12
    Groups = 13
End Enum

''' <summary>
''' What the upload window sends to the cloud website.
''' </summary>
Public Enum UploadType
    favorites = 1
    ContactPerson = 2
    AllContacts = 3
End Enum

''' <summary>
''' Why a page is blocked: a forbidden word on it or a forbidden site.
''' </summary>
Public Enum EforbiddenType
    Word = 1
    Site = 2
End Enum
