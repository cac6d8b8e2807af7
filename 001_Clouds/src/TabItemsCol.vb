' Manages the application's open tabs as a collection of Clouds.TabItem objects kept in step with
' a WPF TabControl, whose items are each tab's TB header and content. Tabs enter through
' AddAndLoad or Add plus Init; AddToTabControl builds a header panel with a spinner, an icon, a
' title and a close image, and wires the hosted control's events back to handlers here. Open
' requests go through the ActivateOrLoad family, which reuses a tab with the same identifier or
' URL before creating one. ExecuteJobs starts one pending tab at a time, and only while no browser
' is loading. Closing checks PosibletoCloseTab, then removes the tab from both the list and the
' TabControl, raising Notabs once none remain.
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.IO
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports DataAccess
Imports System.Data.OleDb
Imports System.Net.Sockets
Imports System.Text
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports CommonLib
Imports user = Settings.connect

''' <summary>
''' Keeps its entries in the CollectionBase List in the same order as BasicTabControl.Items. Several
''' methods set SelectedIndex from a List index, so every add or remove must touch both collections
''' at the same position.
''' </summary>
Public Class TabItemsCol
Inherits CollectionBase
''' <summary>
''' Holds the TabControl's most recent SelectedIndex, written by the SelectionChanged handler at the
''' end of the class; it is -1 when nothing is selected.
''' </summary>
Public lastActivatedTab As Integer
''' <summary>
''' Declared WithEvents so the SelectionChanged handler can be attached through a Handles clause; it
''' must be assigned before Init, AddAndLoad or any close method runs, because they all add to or
''' remove from its Items.
''' </summary>
Public WithEvents BasicTabControl As TabControl
''' <summary>
''' Computed on every read from the tabs, not cached: reads True as soon as any tab's browser
''' reports IsLoading. ExecuteJobs uses it to keep more than one page from loading at once.
''' </summary>
Public Property IsLoading() As Boolean
    Get
        Dim i As Integer
        For i = 0 To List.Count - 1
            If Me.Item(i).Browser.IsLoading Then Return True
        Next
        Return False
    End Get
    Set(ByVal value As Boolean)
        _IsLoading = value
    End Set
End Property
''' <summary>
''' Reports whether a tab still has work: a browser tab that has neither finished nor started
''' loading, or a news page that is pending or flagged RefreshNeeded. Its True cases are the same
''' ones FirstToDo tests, so a True here means FirstToDo will find an index.
''' </summary>
Public Property HasJobToDo() As Boolean
    Get
        Dim i As Integer
        For i = 0 To List.Count - 1
            If Me.Item(i).ControlType = TypeControl.WebBrowser Then
                If Me.Item(i).Browser.LoadingEnd = False And Me.Item(i).Browser.IsLoading = False Then
                    Return True
                End If
                ' An untitled, non-folder browser tab ends the scan with False. If its document
                ' already has a title, AfterTitle is called first so a caption can be set, and any
                ' tabs after it are not checked in that pass.
                If Me.Item(i).Caption = "" Then
                    If Me.Item(i).Browser.TypePage <> CtrlInternet.ETypeBrowser.Folders Then
                        If Me.Item(i).Browser.Brw.DocumentTitle <> "" Then
                            Me.Item(i).Browser.AfterTitle()
                        End If
                        Return False
                    End If
                End If
            End If
            If (Me.Item(i).ControlType = TypeControl.NewsPage) Then
                If (Me.Item(i).NewsPage.LoadingEnd = False And Me.Item(i).NewsPage.IsLoading = False) Or Me.Item(i).NewsPage.RefreshNeeded Then
                    Return True
                End If
            End If
        Next
        Return False
    End Get
    Set(ByVal value As Boolean)
        _FirstToDo = value
    End Set
End Property
''' <summary>
''' Walks the list from the end, so removing a tab does not shift the indexes still to be visited.
''' For example, with children at 1 and 3 in a list of four, 3 is removed first and 1 still points
''' at the same tab.
''' </summary>
Public Sub CloseChilderen(ByVal parentiD As String)
    Dim ctrl As TabItem
    For i As Integer = (Me.Count - 1) To 0 Step -1
        ctrl = Me.Item(i)
        If ctrl.ControlType = TypeControl.WebBrowser Then
            If ctrl.Browser.ParentID = parentiD Then
                ' RegularClose is set before close() so the browser control can tell this shutdown
                ' apart from other kinds of close. The header is then removed from the TabControl
                ' and the item from the List, which keeps the two collections aligned.
                ctrl.Browser.RegularClose = True
                ctrl.close()
                BasicTabControl.Items.Remove(ctrl.TB)
                List.Remove(ctrl)
            End If
        End If
    Next
End Sub
''' <summary>
''' Raised when the last tab has been closed, so the owner can react to an empty window.
''' </summary>
Public Event Notabs()

Public Enum TypeTabControl
    Normal = 1
    SearchMultiple = 2
    SearchSolo = 3
End Enum
''' <summary>
''' Raised after each add through AddAndLoad, Add or NewTab.
''' </summary>
Public Event moreasOne()
Public Event navigateToURl(ByVal url As String)
''' <summary>
''' Closes every tab not marked NeverCloseAuto, working backwards for the same reason as
''' CloseChilderen. The result becomes False if the user refuses any confirmation prompt, but the
''' loop still goes on with the remaining tabs.
''' </summary>
Public Function clearAll(ByVal CloseApp As Boolean) As Boolean
    clearAll = True
    Dim S As TabItem
    For i As Integer = (Me.Count - 1) To 0 Step -1
        S = Me.Item(i)
        If S.Browser.Behavior.NeverCloseAuto = False Then
            If PosibletoCloseTab(S) = True Then
                Me.Item(i).Browser.RegularClose = True
                Me.Item(i).close()
                BasicTabControl.Items.Remove(S.TB)
                List.Remove(S)
                S = Nothing
            Else
                clearAll = False
            End If
        End If
    Next
    ' The Notabs check runs against the TabControl count, so it fires only when every header is
    ' gone, including protected ones.
    If Not BasicTabControl Is Nothing Then
        If BasicTabControl.Items.Count = 0 Then
            RaiseEvent Notabs()
        End If
    End If
End Function

''' <summary>
''' Gives one tab precedence: if the tab at Element has neither finished nor started loading, every
''' browser currently loading is told to cancel, and then the chosen tab navigates to its start URL.
''' An Element of -1, as FirstToDo returns for no work, does nothing.
''' </summary>
Public Sub setPriority(ByVal Element As Integer)
    If Element = -1 Then Exit Sub
    Dim i As Integer
    If Not Me.Item(Element).Browser Is Nothing Then
        If Me.Item(Element).Browser.LoadingEnd = False And Me.Item(Element).Browser.IsLoading = False Then
            For i = 0 To List.Count - 1
                If Me.Item(i).ControlType = TypeControl.WebBrowser Then
                    If Not Me.Item(i).Browser Is Nothing Then
                        If Me.Item(i).Browser.IsLoading Then
                            Me.Item(i).Browser.CancelNavigation = True
                        End If
                    End If
                End If
            Next
            Select Case Me.Item(Element).ControlType
                Case TypeControl.WebBrowser
                    Me.Item(Element).Browser.navigateToStartUrl()
            End Select

        End If
        Dim Doc As Object = Me.Item(Element).Browser.Brw.Document
    End If

End Sub
''' <summary>
''' Returns the index of the first tab with pending work, using the same rules as HasJobToDo, or -1
''' when there is none. The scan runs on every read, so each call gives the current state.
''' </summary>
Public Property FirstToDo() As Integer
    Set(ByVal value As Integer)
        _FirstToDo = value
    End Set
    Get
        Dim i As Integer
        For i = 0 To List.Count - 1
            If Me.Item(i).ControlType = TypeControl.WebBrowser Then
                If Me.Item(i).Browser.LoadingEnd = False And Me.Item(i).Browser.IsLoading = False Then
                    Return i
                End If
            End If
            If (Me.Item(i).ControlType = TypeControl.NewsPage) Then
                If (Me.Item(i).NewsPage.LoadingEnd = False And Me.Item(i).NewsPage.IsLoading = False) Or Me.Item(i).NewsPage.RefreshNeeded Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Get
End Property

''' <summary>
''' Builds the header and content for every item already in the List, in List order. Because each is
''' appended to the TabControl, item i ends up at Items index i, but only when the TabControl starts
''' empty.
''' </summary>
Public Sub Init()
    Dim i As Integer
    For i = 0 To List.Count - 1
        AddToTabControl(i)
    Next
End Sub
''' <summary>
''' Builds the header panel in a fixed child order: an optional Waiting spinner, the site icon, the
''' title TextBlock named TITLE, a spacer, and a delete image. IconLoaded depends on this order when
''' it takes the first Image child as the icon, and pageIsLoaded depends on it when it looks up
''' TITLE and the Waiting spinner.
''' </summary>
Public Function HeaderTab(ByVal Tb As TabItem) As StackPanel
    Dim sp As New StackPanel
    sp.Orientation = Orientation.Horizontal
    sp.HorizontalAlignment = HorizontalAlignment.Left
    Dim Iimg As New Image
    Iimg.Height = 20
    Iimg.Width = 20
    Iimg.Margin = New Thickness(2)
    Iimg.Tag = "ImgWebsite"
    Iimg.HorizontalAlignment = HorizontalAlignment.Left

    Select Case Tb.ControlType
        Case TypeControl.EditControl
            Dim i As EnmEditType = Tb.EditType
            ' The edit screen's icon is a PNG resource named by the tab's EditIcon, resolved
            ' relative to the application folder.
            Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/" & Tb.EditIcon & ".png", UriKind.Relative))
            Iimg.Source = bitIcon
            Tb.Browser.Icon.isLoaded = True
        Case TypeControl.WebBrowser, TypeControl.SearchPage
            If Tb.Browser.TypePage = CtrlInternet.ETypeBrowser.Folders Then
                Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/folder.png", UriKind.Relative))
                Iimg.Source = bitIcon
                Tb.Browser.Icon.isLoaded = True
            Else
                ' Non-folder browser tabs get a running spinner; it is added to the panel further
                ' down only while LoadingEnd is False, and pageIsLoaded stops and removes it.
                Tb.Wt = New UserControls.Waiting
                Tb.Wt.Name = "WAIT"
                Tb.Wt.Height = 17
                Tb.Wt.Width = 17
                Tb.Wt.Margin = New Thickness(3)
                Tb.Wt.Start()
                If Tb.Browser.Icon.Needed Then
                    ' Icons are cached in the options.Mapicons folder as a .jpg named after the
                    ' tab's GuidBase. When the file is missing, SaveNeeded and SaveFileName are
                    ' set so the browser can store the icon once it arrives, and IconLoaded then
                    ' puts it in the header.
                    If Tb.Browser.GuidBase <> Guid.Empty Then
                        Dim FullFilename As String = options.Mapicons & Tb.Browser.GuidBase.ToString & ".jpg"
                        If Tb.Browser.ContactPage Then
                            Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/user.png", UriKind.Relative))
                            Iimg.Source = bitIcon
                            Tb.Browser.Icon.Needed = False
                        Else
                            If IO.File.Exists(FullFilename) Then
                                Dim bitIcon As BitmapImage = New BitmapImage(New Uri(FullFilename, UriKind.Absolute))
                                Iimg.Source = bitIcon
                                Tb.Browser.Icon.isLoaded = True
                                Dim URLCLASS As New CommonLib.ClsUrl(Tb.Browser.UrlStart, options.Mapicons)
                                Tb.Browser.Icon.DomainIcon = URLCLASS.DomainName
                                Tb.Browser.Icon.Needed = False
                            Else
                                Dim URLCLASS2 As New CommonLib.ClsUrl(Tb.Browser.UrlStart, options.Mapicons)
                                Tb.Browser.Icon.SaveNeeded = True
                                Tb.Browser.Icon.SaveFileName = FullFilename
                            End If
                        End If
                    End If
                Else
                    ' When Icon.Needed is False, a generic link image is shown. When the icon is
                    ' needed but GuidBase is empty, no image source is set at this point.
                    Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/link.png", UriKind.Relative))
                    Iimg.Source = bitIcon
                End If
            End If
        Case TypeControl.NewsPage
            ' News tabs cache their icon under the feed's RssFeedID. On a miss, the feed URL's
            ' favourite icon is shown and saved to that file for next time; otherwise a generic
            ' news image is used.
            If Tb.NewsPage.RssFeedID <> Guid.Empty Then
                Dim FullFilename As String = options.Mapicons + Tb.NewsPage.RssFeedID.ToString + ".jpg"
                If IO.File.Exists(FullFilename) Then
                    Dim bitIcon As BitmapImage = New BitmapImage(New Uri(FullFilename, UriKind.Absolute))
                    Tb.Browser.Icon.Needed = False
                    Iimg.Source = bitIcon

                Else
                    Dim URLCLASS As New ClsUrl(Tb.NewsPage.Url, options.Mapicons)
                    If URLCLASS.FavoriteIconExist = True Then
                        Iimg.Source = URLCLASS.FavoriteIconImage
                        URLCLASS.save(FullFilename)
                    Else
                        Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/news.png", UriKind.Relative))
                        Tb.Browser.Icon.Needed = False
                        Iimg.Source = bitIcon
                    End If

                End If
            End If
        Case Else
            ' The remaining tab types use a fixed resource image chosen by control type.
            Dim cImage As String = ""
            Select Case Tb.ControlType
                Case TypeControl.History
                    cImage = "History.png"
                Case TypeControl.TabsOverview
                    cImage = "overview.png"
                Case TypeControl.SearchPage
                    cImage = "search.png"
                Case TypeControl.SearchPageMultiSeach
                    cImage = "searchplus.png"
            End Select
            Dim bitIcon As BitmapImage = New BitmapImage(New Uri("./Resources/" & cImage, UriKind.Relative))
            Iimg.Source = bitIcon

    End Select
    Select Case Tb.ControlType
        Case TypeControl.WebBrowser, TypeControl.SearchPage
            If Tb.Browser.TypePage <> CtrlInternet.ETypeBrowser.Folders Then
                If Tb.Browser.LoadingEnd = False Then
                    sp.Children.Add(Tb.Wt)
                End If
            End If
    End Select
    sp.Children.Add(Iimg)
    Dim Txt As New TextBlock()
    Txt.Inlines.Add(ConversionLines.Convert(Tb.Caption))
    Txt.VerticalAlignment = VerticalAlignment.Bottom
    Txt.HorizontalAlignment = HorizontalAlignment.Left
    Txt.Name = "TITLE"
    sp.Children.Add(Txt)

    Dim tx As New TextBlock()
    tx.Text = " "
    sp.Children.Add(tx)


    Dim Deleteimg As BitmapImage = New BitmapImage(New Uri("./Resources/Delete.png", UriKind.Relative))
    Dim ImgDelete As New Image
    ' The delete image carries the tab's UniqueIdentifier in its Tag, which is how CloseTab finds
    ' which tab to close when it is clicked.
    ImgDelete.Tag = Tb.UniqueIdentifier

    ImgDelete.Source = Deleteimg
    ImgDelete.Width = 15
    ImgDelete.Height = 15
    ImgDelete.VerticalAlignment = VerticalAlignment.Top
    ImgDelete.HorizontalAlignment = HorizontalAlignment.Left
    AddHandler ImgDelete.MouseLeftButtonDown, AddressOf CloseTab
    sp.Children.Add(ImgDelete)
    Return sp

End Function
''' <summary>
''' Only browser tabs with ConfirmationBeforeClose ask the user first, through a yes/no box; a No
''' returns False and the tab stays open. Every other tab can be closed without asking.
''' </summary>
Public Function PosibletoCloseTab(ByVal Tb As TabItem) As Boolean

    If Tb.ControlType = TypeControl.WebBrowser Then
        If Tb.Browser.Behavior.ConfirmationBeforeClose = True Then
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you realy want close this browser tab '" + Tb.Browser.Title + "'", "Close Tab") = False Then Return False
        End If
    End If
    Return True
End Function
''' <summary>
''' Click handler for the delete image in each header; the image's Tag holds the identifier of the
''' tab to close.
''' </summary>
Public Sub CloseTab(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    Dim Ctrl As Image = CType(sender, Image)
    CloseTabFromUnique(Ctrl.Tag)

End Sub
''' <summary>
''' Returns False only when the user refuses the confirmation. An identifier that matches no tab, or
''' a successful close, both return True.
''' </summary>
Public Function CloseTabFromUnique(ByVal Identifier As String) As Boolean
    Dim Tb As Clouds.TabItem
    Tb = GetTabItemFromUniqueIdentifier(Identifier)
    If Not Tb Is Nothing Then
        If PosibletoCloseTab(Tb) = False Then Return False
        Tb.Browser.RegularClose = True
        Tb.close()
        BasicTabControl.Items.Remove(Tb.TB)
        List.Remove(Tb)
        If List.Count = 0 Then RaiseEvent Notabs()
    End If
    Return True
End Function
Public Sub RedirectNavigating(ByVal url As String)

End Sub
''' <summary>
''' Closes a tab and then activates its parent by passing the parent's identifier to ActivateOrLoad
''' with an empty URL, so no new tab can be created. If the close is refused, the parent is not
''' activated.
''' </summary>
Public Function CloseAndGoToParent(ByVal CloseGuid As String, ByVal parentID As String)
    If CloseTabFromUnique(CloseGuid) = False Then Exit Function
    ActivateOrLoad("", "", parentID, "", False)
End Function
''' <summary>
''' Turns a tab into a blocked-page notice: the start URL becomes options.PageNotAllowed,
''' forbidden-content checking is switched off for this browser, and the navigation bar is hidden.
''' The message HTML is then written straight into the browser document. Forbiddentype chooses
''' between the blocked-site text and the blocked-words text, and Word fills in the site or the
''' words.
''' </summary>
Public Sub forbidden(ByVal UniqueIdentifier As String, ByVal Word As String, ByVal Forbiddentype As EforbiddenType)
    Dim Tb As TabItem
    Tb = GetTabItemFromUniqueIdentifier(UniqueIdentifier)
    Tb.Browser.UrlStart = options.PageNotAllowed
    Tb.Browser.NoChechForbodden = True
    Tb.Browser.Behavior.HideNavigationBar = True
    Dim Str As String
    Str = "<H2>" & "Albatross Security" & "</H2>"
    Str &= "<p>"
    Str &= "You can you have no access to this page."
    If Forbiddentype = EforbiddenType.Site Then
        Str &= "The access to the site " + Word + " blocked"
    Else
        Str &= "The content of this page has some explicit words that are not compatible with our company values: " + Word
    End If
    Str &= "</p>"
    Tb.Browser.Brw.DocumentText = Str

End Sub
''' <summary>
''' Called when a browser reports its icon file is ready. It updates the first Image in the header,
''' which is the icon because it is added before the delete image, and only while the icon is still
''' Needed. A missing file leaves the current image in place.
''' </summary>
Public Sub IconLoaded(ByVal unique As String, ByVal Filename As String)
    Dim Tb As TabItem
    Tb = GetTabItemFromUniqueIdentifier(unique)
    If Not Tb Is Nothing Then
        Dim sp As StackPanel = CType(Tb.TB.Header, StackPanel)
        For j As Integer = 0 To sp.Children.Count - 1
            Dim eType = sp.Children(j).GetType
            If eType.Name = "Image" Then
                Dim img As Image = CType(sp.Children(j), Image)
                If Not Tb.Browser.Icon.Needed Then
                    Exit For
                Else
                    If IO.File.Exists(Filename) Then
                        Dim bitIcon As BitmapImage = New BitmapImage(New Uri(Filename, UriKind.Absolute))
                        img.Source = bitIcon
                    End If
                    Exit Sub
                End If
            End If
        Next
    End If
End Sub
''' <summary>
''' Opens an empty browser tab and selects it. LoadingEnd is set to True so the job methods do not
''' try to navigate it.
''' </summary>
Public Sub NewTab(ByVal Unique As String)
    Dim Tb As TabItem
    Tb = New TabItem
    Tb.ControlType = TypeControl.WebBrowser
    Tb.Browser.LoadingEnd = True
    List.Add(Tb)
    AddToTabControl(List.Count - 1)
    BasicTabControl.SelectedIndex = Count - 1
    RaiseEvent moreasOne()
End Sub
Public Sub CloseTabBrowser(ByVal Unique As String)
    CloseTabFromUnique(Unique)
End Sub
''' <summary>
''' Keeps one tab by setting its NeverCloseAuto flag to True for the length of clearAll, which skips
''' such tabs. The tab's own setting is restored afterwards.
''' </summary>
Public Sub ClossAllTabsExceptThis(ByVal Unique As String)
    Dim Tb As TabItem
    Try
        Tb = GetTabItemFromUniqueIdentifier(Unique)
        Dim x As Boolean
        x = Tb.Browser.Behavior.NeverCloseAuto
        Tb.Browser.Behavior.NeverCloseAuto = True
        clearAll(False)
        Tb.Browser.Behavior.NeverCloseAuto = x
    Catch
    End Try
End Sub

''' <summary>
''' Gives the tab at index its header and content, subscribes this class to the hosted control's
''' events, and then appends its TB to the TabControl. Callers pass the last List index so the new
''' header lands at the matching position.
''' </summary>
Private Sub AddToTabControl(ByVal index As Integer)
    Me.Item(index).TB.Header = HeaderTab(Me.Item(index))

    Select Case Me.Item(index).ControlType
        Case TypeControl.EditControl
            ' Edit tabs show their EditScreen, whose Content is replaced by a grid or editor
            ' picked by EditType. Most grids get the tab's Tag as their UniqueIdentifier and send
            ' NavigateClick to ActivateOrLoad, so links open as browser tabs.
            Me.Item(index).TB.Content = Me.Item(index).EditScreen
            Select Case Me.Item(index).EditType

                Case EnmEditType.favorites
                    Dim objProgram As New UserControls.GridFavorites
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    AddHandler objProgram.NavigateClick, AddressOf ActivateOrLoad
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.Clouds
                    Dim objProgram As New UserControls.GridClouds
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    AddHandler objProgram.NavigateClick, AddressOf ActivateOrLoad
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.Map
                    Dim objProgram As New UserControls.GridMap
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    AddHandler objProgram.NavigateClick, AddressOf ActivateOrLoad
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.WindowsProgram
                    Dim objProgram As New UserControls.GridWindowsProgram
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.PageSpecial
                Case EnmEditType.RssFeed
                    Dim objProgram As New UserControls.GridRssFeed
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    AddHandler objProgram.NavigateClick, AddressOf ActivateOrLoad
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.SearchRobots
                    Dim objProgram As New UserControls.GridSearchRobots
                    objProgram.UniqueIdentifier = Me.Item(index).TB.Tag
                    AddHandler objProgram.NavigateClick, AddressOf ActivateOrLoad
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
                Case EnmEditType.Maintenance_MultipeSearch
                    Dim o As New UserControls.Ctrl_MultipeSearchToSearch
                    Me.Item(index).EditScreen.Content = o
                Case EnmEditType.Maintenance_Contacts
                    Dim o As New UserControls.MasterDetail_Contacts
                    Me.Item(index).EditScreen.Content = o
                Case EnmEditType.Maintenance_Groups
                    Dim o As New UserControls.Ctrl_MultipeLinkToLink
                    Me.Item(index).EditScreen.Content = o
                Case EnmEditType.PsWds
                    Dim o As New UserControls.GridPsWds
                    o.initCtrl()
                    ' The password grid is filtered to the current user's rows, and new rows get
                    ' that UserID as their default value.
                    o.BindDataFilter("UserID = '" & Trim(user.UserID.ToString) & "'")
                    o.DefaulValues("UserID") = user.UserID.ToString
                    Me.Item(index).EditScreen.Content = o
                Case EnmEditType.GroupsSecurity
                    Dim o As New UserControls.Ctrl_GroupsSecurity
                    Me.Item(index).EditScreen.Content = o
                Case EnmEditType.Groups
                    Dim o As New UserControls.GridGroups
                    o.initCtrl()
                    Me.Item(index).EditScreen.Content = o
                ' Any edit type not listed above falls back to the favourites grid, without an
                ' identifier or navigation handler.
                Case Else
                    Dim objProgram As New UserControls.GridFavorites
                    objProgram.initCtrl()
                    Me.Item(index).EditScreen.Content = objProgram
            End Select
        Case TypeControl.WebBrowser
            ' Browser tabs route every request back to this collection: new tabs, icon and
            ' page-loaded updates, full screen, closing, redirects to other tabs, closing child
            ' tabs, search results and blocked pages.
            Me.Item(index).TB.Content = Me.Item(index).Browser
            AddHandler Me.Item(index).Browser.NewTab, AddressOf NewTab
            AddHandler Me.Item(index).Browser.IconIsloaded, AddressOf IconLoaded
            AddHandler Me.Item(index).Browser.PageIsloaded, AddressOf pageIsLoaded
            AddHandler Me.Item(index).Browser.FullScreenClick, AddressOf FullScreen
            AddHandler Me.Item(index).Browser.ClossTab, AddressOf CloseTabBrowser
            AddHandler Me.Item(index).Browser.ClossAllTabsExceptThis, AddressOf ClossAllTabsExceptThis
            AddHandler Me.Item(index).Browser.RedirectNavigating, AddressOf ActivateOrLoad
            AddHandler Me.Item(index).Browser.RedirectNavigating3, AddressOf ActivateOrLoad3
            AddHandler Me.Item(index).Browser.CloseChilderen, AddressOf CloseChilderen
            AddHandler Me.Item(index).Browser.Finisched, AddressOf SearchPageFinisched
            AddHandler Me.Item(index).Browser.CloseAndGoToParent, New CtrlInternet.CloseAndGoToParentEventHandler(AddressOf CloseAndGoToParent)
            AddHandler Me.Item(index).Browser.Forbidden, AddressOf forbidden
        Case TypeControl.NewsPage
            Me.Item(index).TB.Content = Me.Item(index).NewsPage
            AddHandler Me.Item(index).NewsPage.CloseChilderen, AddressOf CloseChilderen
            AddHandler Me.Item(index).NewsPage.HyperlinkClick, AddressOf ActivateOrLoad
        Case TypeControl.SearchPageMultiSeach
            AddHandler Me.Item(index).MultipeSearch.SerchMultiple, AddressOf MultipeSearch
            AddHandler Me.Item(index).MultipeSearch.SerchMultipleOne, AddressOf MultipeSearchOne
            AddHandler Me.Item(index).MultipeSearch.CloseChilderen, AddressOf CloseChilderen
            Me.Item(index).TB.Content = Me.Item(index).MultipeSearch
        Case TypeControl.TabsOverview
            ' The overview tab is built over this same collection, so it can list the other tabs.
            Me.Item(index).OverviewTabs = New OverviewTabs(Me)
            Me.Item(index).OverviewTabs.Load()
            Me.Item(index).TB.Content = Me.Item(index).OverviewTabs
            AddHandler Me.Item(index).MultipeSearch.CloseChilderen, AddressOf CloseChilderen
        Case TypeControl.History
            Me.Item(index).TB.Content = Me.Item(index).History
            Me.Item(index).History.load()
            AddHandler Me.Item(index).History.HistoryClick, AddressOf ActivateOrLoad
            AddHandler Me.Item(index).History.CloseChilderen, AddressOf CloseChilderen

    End Select
    BasicTabControl.Items.Add(Me.Item(index).TB)
End Sub
''' <summary>
''' Records whether a tab's content is currently moved into the full-screen window.
''' </summary>
Private _maximized As Boolean = False
Public Property maximized() As Boolean
    Get
        Return _maximized
    End Get
    Set(ByVal value As Boolean)
        _maximized = value
    End Set
End Property
''' <summary>
''' One full-screen window is created with the collection and reused for every toggle.
''' </summary>
Dim objFullScreen As New FullScreen
''' <summary>
''' Toggles full screen for one tab. Going full screen moves the tab's content into the window's
''' ContentC and shows the window modally, so the call blocks until the window is hidden. Coming
''' back moves the content to the tab again and hides the window. Any exception is swallowed.
''' </summary>
Public Sub FullScreen(ByVal UniqeIdentifier As String)
    Try
        Dim Tb As TabItem
        Tb = GetTabItemFromUniqueIdentifier(UniqeIdentifier)
        If maximized = False Then
            Dim obj As Object = Tb.TB.Content
            Tb.TB.Content = Nothing
            objFullScreen.ContentC.Content = obj
            maximized = True
            objFullScreen.ShowDialog()
        Else
            Dim obj As Object = objFullScreen.ContentC.Content
            objFullScreen.ContentC.Content = Nothing
            Tb.TB.Content = obj
            objFullScreen.Hide()
            maximized = False
        End If
    Catch ex As Exception
    End Try
End Sub
''' <summary>
''' Refreshes a header once its page has loaded. Titles longer than 25 characters are shortened and
''' the full title goes into a tooltip: a normal page keeps the first 25 characters plus "...", so a
''' 30-character title shows as 28 characters. Folder pages keep "..." plus the last 25 characters,
''' and only while the tab has no caption yet. The Name argument is overwritten with the browser's
''' title.
''' </summary>
Public Sub pageIsLoaded(ByVal UniqeIdentifier As String, ByVal Name As String)
    Dim Tb As TabItem
    Dim eType As Type
    Tb = GetTabItemFromUniqueIdentifier(UniqeIdentifier)
    If Not Tb Is Nothing Then
        Dim sp As StackPanel = CType(Tb.TB.Header, StackPanel)
        ' Contact pages and multiple-search result tabs keep their original title, but their
        ' spinner is still removed below.
        If Not Tb.Browser.ContactPage Then
            sp = CType(Tb.TB.Header, StackPanel)
            For j As Integer = 0 To sp.Children.Count - 1
                eType = sp.Children(j).GetType
                If Tb.MultipleSearchRedirect = False Then
                    If eType.Name = "TextBlock" Then
                        Dim txtBlck As TextBlock = CType(sp.Children(j), TextBlock)
                        If Tb.Browser.TypePage <> CtrlInternet.ETypeBrowser.Folders Then
                            If txtBlck.Name = "TITLE" Then
                                Name = Tb.Browser.Title
                                Tb.Caption = Name
                                If Len(Name) > 25 Then
                                    Name = Left(Name, 25) & "..."
                                    txtBlck.ToolTip = Tb.Browser.Title
                                End If
                                txtBlck.Text = Name
                            End If
                        Else
                            If txtBlck.Name = "TITLE" Then
                                If Tb.Caption = "" Then
                                    Name = Tb.Browser.Title
                                    If Len(Name) > 25 Then
                                        Name = "..." & Right(Name, 25)
                                        txtBlck.ToolTip = Tb.Browser.Title
                                    End If
                                    txtBlck.Text = Name
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        ' Stops the first Waiting spinner and removes it; Exit For is needed because removing a
        ' child shifts the ones after it.
        For j As Integer = 0 To sp.Children.Count - 1
            eType = sp.Children(j).GetType
            If eType.Name = "Waiting" Then
                Dim Img As UserControls.Waiting = CType(sp.Children(j), UserControls.Waiting)
                Img.End()
                sp.Children.Remove(sp.Children(j))
                Exit For
            End If
        Next
    End If
End Sub
Private _IsLoading As Boolean
Private _HasJobToDo As Boolean
Private _FirstToDo As Integer
''' <summary>
''' Replaces search-result tabs with new ones for the given links. The trimming loop only removes
''' positions below the last one, so with four tabs it removes indexes 2 and then 1, leaving the
''' first and the last tab open.
''' </summary>
Public Sub SearchPageFinisched(ByVal links As List(Of Clouds.HLinks), ByVal parentID As String)
    If List.Count > 1 Then
        For i2 As Integer = List.Count - 1 To 1 Step -1
            If List.Count - 1 > i2 Then
                Me.Item(i2).Browser.RegularClose = True
                Me.Item(i2).close()
                List.RemoveAt(i2)
            End If
            If BasicTabControl.Items.Count - 1 > i2 Then
                BasicTabControl.Items.RemoveAt(i2)
            End If
        Next
    End If

    ' Links with an empty URL are skipped. Each new tab is marked as a search redirect and made a
    ' child of parentID, so CloseChilderen can remove it later. Its UniqueIdentifier is written
    ' back into the link.
    For i As Integer = 0 To links.Count - 1
        If links.Item(i).Link <> "" Then
            Dim TabI As New Clouds.TabItem
            TabI.SearchPageRedirect = True
            TabI.Browser.ParentID = parentID
            TabI.ControlType = Clouds.TypeControl.WebBrowser
            TabI.Browser.UrlStart = links.Item(i).Link
            TabI.Caption = links.Item(i).Title
            links.Item(i).UniqueIdentifier = TabI.UniqueIdentifier
            AddAndLoad(TabI)
        End If
    Next

End Sub


''' <summary>
''' Handles a browser's new-window request. It first selects a tab whose header Tag matches
''' uniqueIdentifier, then an existing browser tab showing the same URL, and only then opens a new
''' tab.
''' </summary>
Public Sub ActivateOrLoad3(ByVal e As WebBrowserNewWindow2EventArgs, ByVal Name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean, ByVal Url As String)
    Dim Tb As System.Windows.Controls.TabItem
    For i As Integer = 0 To BasicTabControl.Items.Count - 1
        Tb = BasicTabControl.Items(i)
        If Tb.Tag = uniqueIdentifier Then
            BasicTabControl.SelectedIndex = i
            Exit Sub
        End If
    Next
    Dim SameUrl As Boolean
    For i As Integer = 0 To List.Count - 1
        Dim item As Clouds.TabItem = List.Item(i)
        If item.ControlType = Global.Clouds.TypeControl.WebBrowser Then
            ' Redirect tabs are matched on the URL they started with, because their current URL
            ' may have moved on; other tabs are matched on their current URL. The match sets
            ' SelectedIndex from a List index, which relies on the List and TabControl staying
            ' aligned.
            If item.SearchPageRedirect Or item.MultipleSearchRedirect Then
                If item.Browser.UrlStart = Url.ToString Then
                    SameUrl = True
                End If
            Else
                If item.Browser.Url = Url.ToString Then
                    SameUrl = True
                End If
            End If
            If SameUrl Then
                BasicTabControl.SelectedIndex = i
                Exit Sub
            End If
        End If
    Next


    If Url.ToString <> "" Then
        ' Phone, mail and speech links are not opened in a tab at all.
        If SpecialLink(Url.ToString) = True Then Exit Sub
        Dim TabI As New Clouds.TabItem
        TabI.ControlType = Global.Clouds.TypeControl.WebBrowser
        TabI.Caption = Name
        ' Assigning the new browser's Application object to ppDisp makes the requested window open
        ' inside this tab. LoadingEnd is set to True so the job methods do not navigate it a
        ' second time.
        e.ppDisp = TabI.Browser.Brw.Application
        TabI.Browser.LoadingEnd = True
        TabI.Browser.UrlStart = Url.ToString
        TabI.Browser.Behavior.ConfirmationBeforeClose = confirmation
        TabI.Browser.ParentID = Parent

        AddAndLoad(TabI)
        If List.Count > 0 Then
            BasicTabControl.SelectedIndex = (Me.BasicTabControl.Items.Count - 1)
        End If
    End If
End Sub
''' <summary>
''' Case-insensitive prefix test against the Words.Phone, Words.Mail and Words.Speak schemes; any
''' match returns True.
''' </summary>
Public Function SpecialLink(ByVal urltext As String)
    If urltext.ToUpper.StartsWith(Words.Phone.ToUpper) Then Return True
    If urltext.ToUpper.StartsWith(Words.Mail.ToUpper) Then Return True
    If urltext.ToUpper.StartsWith(Words.Speak.ToUpper) Then Return True
    Return False
End Function
''' <summary>
''' Returns the List index of the first edit tab of the given EditType, or -1 when there is none.
''' </summary>
Public Function getEditScreen(ByVal TypEdit As EnmEditType) As Integer
    For i As Integer = 0 To List.Count - 1
        Dim Tb As TabItem
        Tb = List.Item(i)
        If Tb.ControlType = Global.Clouds.TypeControl.EditControl Then
            If Tb.EditType = TypEdit Then
                Return i
            End If
        End If
    Next
    Return -1
End Function
''' <summary>
''' Returns the List index of the browser tab showing the given contact, or -1 when there is none.
''' </summary>
Public Function getLoadContact(ByVal ContactID As String) As Integer
    For i As Integer = 0 To List.Count - 1
        Dim Tb As TabItem
        Tb = List.Item(i)
        If Tb.ControlType = Global.Clouds.TypeControl.WebBrowser Then
            If Tb.Browser.ContactIDLoaded = ContactID Then
                Return i
            End If
        End If
    Next
    Return -1
End Function
Public Function IsTheSameUrl(ByVal Url1 As String, Url2 As String) As Boolean
    Try
        If Not Url1.EndsWith("/") Then Url1 = Url1 & "/"
        If Not Url2.EndsWith("/") Then Url2 = Url2 & "/"
        If Url1.ToUpper = Url2.ToUpper Then
            Return True
        End If
    Catch
    End Try
End Function
''' <summary>
''' Finds an existing tab of the requested type: browser tabs are compared by URL with IsTheSameUrl,
''' news pages by exact URL, and multiple-search tabs by Title against the url argument. Returns -1
''' when nothing matches.
''' </summary>
Public Function getLoadIndex(ByVal url As String, ByVal mTypeControl As TypeControl) As Integer
    For i As Integer = 0 To List.Count - 1
        Dim Tb As TabItem
        Tb = List.Item(i)
        Select Case mTypeControl
            Case TypeControl.WebBrowser
                If Tb.ControlType = Global.Clouds.TypeControl.WebBrowser Then
                    If IsTheSameUrl(Tb.Browser.Url, url) = True Then
                        Return i
                    End If
                End If
            Case TypeControl.NewsPage
                If Tb.ControlType = Global.Clouds.TypeControl.NewsPage Then
                    If Tb.NewsPage.Url = url Then
                        Return i
                    End If
                End If
            Case TypeControl.SearchPageMultiSeach
                If Tb.ControlType = Global.Clouds.TypeControl.SearchPageMultiSeach Then
                    If Tb.MultipeSearch.Title = url.ToString Then
                        Return i
                    End If
                End If
        End Select
    Next
    Return -1
End Function
''' <summary>
''' Same lookup order as ActivateOrLoad3: first the tab Tag, then an existing browser tab with the
''' same URL, then a new tab when Url is not empty. LoadingEnd is not set here, so the actual
''' navigation is left to ExecuteJobs or ExecuteAllJobsToDo whenever the new tab reports it as not
''' finished.
''' </summary>
Public Sub ActivateOrLoad(ByVal Url As String, ByVal Name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Dim Tb As System.Windows.Controls.TabItem
    For i As Integer = 0 To BasicTabControl.Items.Count - 1
        Tb = BasicTabControl.Items(i)
        If Tb.Tag = uniqueIdentifier Then

            BasicTabControl.SelectedIndex = i
            Exit Sub
        End If
    Next
    Dim SameUrl As Boolean
    For i As Integer = 0 To List.Count - 1
        Dim item As Clouds.TabItem = List.Item(i)
        If item.ControlType = Global.Clouds.TypeControl.WebBrowser Then
            If item.SearchPageRedirect Or item.MultipleSearchRedirect Then
                If item.Browser.UrlStart = Url Then
                    SameUrl = True
                End If
            Else
                If item.Browser.Url = Url Then
                    SameUrl = True
                End If
            End If
            If SameUrl Then
                BasicTabControl.SelectedIndex = i
                Exit Sub
            End If

        End If
    Next
    If Url <> "" Then
        Dim TabI As New Clouds.TabItem
        TabI.ControlType = Global.Clouds.TypeControl.WebBrowser
        TabI.Caption = Name

        TabI.Browser.UrlStart = Url
        TabI.Browser.Behavior.ConfirmationBeforeClose = confirmation
        TabI.Browser.ParentID = Parent
        AddAndLoad(TabI)
        If List.Count > 0 Then
            BasicTabControl.SelectedIndex = (Me.BasicTabControl.Items.Count - 1)
        End If
    End If
End Sub
''' <summary>
''' With goWebsite set, opens the item's website address; otherwise it opens the item's search URL
''' with its logon details.
''' </summary>
Public Sub MultipeSearchOne(ByVal MultipleItems As Clouds.MultipeSearchItem, ByVal parentID As String, ByVal goWebsite As Boolean)
    If goWebsite = True Then
        ActivateOrLoad(MultipleItems.urlWebPage, MultipleItems.Name, "", parentID, False)
    Else
        ActivateOrLoadMultipleSearchItem(MultipleItems, "", parentID, False)
    End If

End Sub
''' <summary>
''' Works like ActivateOrLoad but keys on the item's search URL. The new tab also receives the HTML
''' field names and the credentials resolved by getLogon, which the browser uses to fill in a logon
''' form.
''' </summary>
Public Sub ActivateOrLoadMultipleSearchItem(ByVal MultipleItems As Clouds.MultipeSearchItem, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Dim Tb As System.Windows.Controls.TabItem
    For i As Integer = 0 To BasicTabControl.Items.Count - 1
        Tb = BasicTabControl.Items(i)
        If Tb.Tag = uniqueIdentifier Then
            BasicTabControl.SelectedIndex = i
            Exit Sub
        End If
    Next
    Dim SameUrl As Boolean
    For i As Integer = 0 To List.Count - 1
        Dim item As Clouds.TabItem = List.Item(i)
        If item.ControlType = Global.Clouds.TypeControl.WebBrowser Then
            If item.SearchPageRedirect Or item.MultipleSearchRedirect Then
                If item.Browser.UrlStart = MultipleItems.urlSearch Then
                    SameUrl = True
                End If
            Else
                If item.Browser.Url = MultipleItems.urlSearch Then
                    SameUrl = True
                End If
            End If
            If SameUrl Then
                BasicTabControl.SelectedIndex = i
                Exit Sub
            End If

        End If
    Next
    If MultipleItems.urlSearch <> "" Then
        Dim TabI As New Clouds.TabItem
        TabI.ControlType = Global.Clouds.TypeControl.WebBrowser
        TabI.Caption = MultipleItems.Name
        TabI.Browser.UrlStart = MultipleItems.urlSearch
        TabI.Browser.Behavior.ConfirmationBeforeClose = confirmation
        TabI.Browser.Logon.LogonHTMLFiekd = MultipleItems.LogonHTMLFiekd
        TabI.Browser.Logon.PasswordHTMLFiekd = MultipleItems.PasswordHTMLFiekd
        Dim l As New getLogon(MultipleItems.Logon, MultipleItems.PassWord, MultipleItems.Name, MultipleItems.Hint)
        TabI.Browser.Logon.LogonID = l.Logon
        TabI.Browser.Logon.LogonPassWord = l.PassWrd
        TabI.Browser.Logon.LogonPassHint = l.Hint
        TabI.Browser.Logon.ShowLogonBox = MultipleItems.ShowLogonScreen
        TabI.Browser.ParentID = Parent
        AddAndLoad(TabI)
        If List.Count > 0 Then
            BasicTabControl.SelectedIndex = (Me.BasicTabControl.Items.Count - 1)
        End If
    End If
End Sub
''' <summary>
''' Runs a multiple search. Earlier result tabs under ParenID are closed first, so running again
''' replaces them instead of adding to them. With checked False every item gets a tab; with checked
''' True only items marked Checked do. The new tabs are added without being selected.
''' </summary>
Public Sub MultipeSearch(ByVal MultipleItems As Clouds.MultipeSearchItems, ByVal ParenID As String, ByVal checked As Boolean)
    CloseChilderen(ParenID)
    For i As Integer = 0 To MultipleItems.Count - 1
        Dim Add As Boolean = False
        If checked = False Then
            Add = True
        Else
            If MultipleItems.Item(i).Checked Then Add = True
        End If
        If Add = True Then
            Dim TabI As New Clouds.TabItem
            TabI.MultipleSearchRedirect = True
            TabI.ControlType = Global.Clouds.TypeControl.WebBrowser
            TabI.MultipleSearchRedirect = True
            TabI.Browser.ParentID = ParenID
            TabI.Browser.UrlStart = MultipleItems.Item(i).urlSearch
            TabI.Browser.Logon.LogonHTMLFiekd = MultipleItems.Item(i).LogonHTMLFiekd
            TabI.Browser.Logon.PasswordHTMLFiekd = MultipleItems.Item(i).PasswordHTMLFiekd


            Dim l As New getLogon(MultipleItems.Item(i).Logon, MultipleItems.Item(i).PassWord, MultipleItems.Item(i).Name, MultipleItems.Item(i).Hint)
            TabI.Browser.Logon.LogonID = l.Logon
            TabI.Browser.Logon.LogonPassWord = l.PassWrd
            TabI.Browser.Logon.LogonPassHint = l.Hint
            TabI.Browser.Logon.ShowLogonBox = MultipleItems.Item(i).ShowLogonScreen
            TabI.Caption = MultipleItems.Item(i).Name

            AddAndLoad(TabI)

        End If
    Next

End Sub

''' <summary>
''' Starts navigation in every browser tab that has neither finished nor started loading, all at
''' once, unlike ExecuteJobs, which starts one.
''' </summary>
Public Sub ExecuteAllJobsToDo()
    For i As Integer = 0 To List.Count - 1
        If Me.Item(i).ControlType = TypeControl.WebBrowser Then
            If Me.Item(i).Browser.LoadingEnd = False And Me.Item(i).Browser.IsLoading = False Then
                Me.Item(i).Browser.navigateToStartUrl()
            End If
        End If
    Next
End Sub
''' <summary>
''' Linear search by UniqueIdentifier. When nothing matches, the function ends without a Return and
''' gives back Nothing, which callers such as CloseTabFromUnique and IconLoaded check for.
''' </summary>
Public Function GetTabItemFromUniqueIdentifier(ByVal UniqueIdentifier As String) As Object
    For i As Integer = 0 To List.Count - 1
        Dim Tb As TabItem
        Tb = List.Item(i)
        If Tb.UniqueIdentifier = UniqueIdentifier Then Return Tb
    Next
End Function
''' <summary>
''' Called repeatedly to load tabs one at a time. It acts only when no browser is loading and some
''' tab has work, then starts the first pending one: a browser navigates to its start URL, and a
''' news page loads its screen. FirstToDo is computed again on each read.
''' </summary>
Public Sub ExecuteJobs()
    If Me.IsLoading = False Then
        If Me.HasJobToDo = True Then
            Select Case Me.Item(FirstToDo).ControlType
                Case TypeControl.WebBrowser
                    Me.Item(FirstToDo).Browser.navigateToStartUrl()
                Case TypeControl.NewsPage
                    Me.Item(FirstToDo).NewsPage.loadScreen()
            End Select

        End If
    End If
End Sub
''' <summary>
''' Adds the tab and builds its header and content; it must be appended last so its index matches
''' the new TabControl position.
''' </summary>
Public Sub AddAndLoad(ByVal TabItem As Clouds.TabItem)
    List.Add(TabItem)
    AddToTabControl(List.Count - 1)
    RaiseEvent moreasOne()
End Sub
''' <summary>
''' Adds to the List only. No header is built, so Init must run later for the tab to appear.
''' </summary>
Public Sub Add(ByVal TabItem As Clouds.TabItem)
    List.Add(TabItem)
    RaiseEvent moreasOne()

End Sub
''' <summary>
''' Removes only from the List, not the TabControl; an out-of-range index writes a console message
''' and changes nothing.
''' </summary>
Public Sub Remove(ByVal index As Integer)
    If index > Count - 1 Or index < 0 Then
        Console.WriteLine("Can't add this item")
    Else
        List.RemoveAt(index)
    End If
End Sub

''' <summary>
''' Default indexer that casts List entries to Clouds.TabItem.
''' </summary>
Default Public ReadOnly Property Item(ByVal index As Integer) As Clouds.TabItem
    Get
        Return List.Item(index)
    End Get

End Property

Private Sub BasicTabControl_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles BasicTabControl.SelectionChanged
    lastActivatedTab = BasicTabControl.SelectedIndex
End Sub

End Class
