''' <summary>
''' One flag a side panel: set when its rows changed, so the main window reloads the panel the
''' next time it is shown, and clears the flag.
''' </summary>
Public Module Refresh
    Public Refresh_Clouds As Boolean
    Public Refresh_ContactDetail As Boolean
    Public Refresh_Contacts As Boolean
    Public Refresh_Favorites As Boolean
    Public Refresh_Map As Boolean
    Public Refresh_Mix As Boolean
    Public Refresh_MultipleLink As Boolean
    Public Refresh_MultipleSearch As Boolean
    Public Refresh_PageSpecial As Boolean
    Public Refresh_RssFeed As Boolean
    Public Refresh_Search As Boolean
    Public Refresh_SearchRobots As Boolean
    Public Refresh_WindowsProgram As Boolean

    Public Sub AllRefresh()
        Refresh_Clouds = True
        Refresh_ContactDetail = True
        Refresh_Contacts = True
        Refresh_Favorites = True
        Refresh_Map = True
        Refresh_Mix = True
        Refresh_MultipleLink = True
        Refresh_MultipleSearch = True
        Refresh_PageSpecial = True
        Refresh_RssFeed = True
        Refresh_Search = True
        Refresh_SearchRobots = True
        Refresh_WindowsProgram = True
    End Sub
End Module
