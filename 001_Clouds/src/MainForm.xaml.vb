Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.Diagnostics
Imports Microsoft.Win32
Imports NorviTia
Imports UserControls
Imports System.IO
Imports System.ComponentModel
Imports CommonLib
Partial Public Class Main

    ''' <summary>
    ''' Dispatcher timer with a one-second interval, so its Tick runs on the UI thread and may touch
    ''' controls. It is created stopped in the constructor and only OpenTimerIfNeeded starts it.
    ''' </summary>
    Private Tmr As System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for navigateToURl, Notabs and moreasOne can bind
    ''' to it. The open methods select a new tab with ColTabItems.Count - 1 as the index into
    ''' BasicTabControl, which relies on the collection and the tab control holding their items in
    ''' the same order.
    ''' </summary>
    Public WithEvents ColTabItems As TabItemsCol
    Dim handler As EventHandler

    ''' <summary>
    ''' Names the kind of selection control currently placed in BrdNavigate. The members start at 1,
    ''' so the field's initial value of 0 matches none of them, and the first MakeViewState call of
    ''' any kind always swaps its control in.
    ''' </summary>
    Public Enum ActiveSearchSelectction
        Contacts = 1
        SearchRobots = 2
        MultipleSearch = 3
        Clouds = 4
        Favorites = 5
        MultipleLink = 6
        RssFeed = 7
        Map = 8
        WindowsProgram = 9
        Mix = 10
        PageSpecial = 11
    End Enum


    ''' <summary>
    ''' Set at the end of each MakeViewState method and never cleared when a panel closes. Reopening
    ''' the same kind therefore keeps the control already in BrdNavigate instead of assigning it
    ''' again.
    ''' </summary>
    Public ActiveSearch As ActiveSearchSelectction
    ''' <summary>
    ''' Width of the selection column while it is hidden. Each Close handler copies the live column
    ''' width here before collapsing it, each MakeViewState writes it back, and closeApplication
    ''' stores it in options.PanelWidth. Start first loads it from that stored value.
    ''' </summary>
    Public MenuWidth As GridLength

    ''' <summary>
    ''' Expanders are matched by Name, so any expander whose Name equals the sender's, including
    ''' another unnamed one when the sender is unnamed, is left open. The type is compared by its
    ''' full name as a string, so a class derived from Expander is skipped and never collapsed.
    ''' </summary>
    Private Sub DoExpand(ByVal sender As Object, ByVal e As RoutedEventArgs)
        'Expander expand
        'macht alles van het expander scherm toen opent

        Dim oExp As Expander = CType(sender, Expander)
        Dim sSender As String = oExp.Name

        ' Children are walked by index and cast only after the type check, because StackPnl may
        ' hold controls of other types.
        For i As Integer = 0 To StackPnl.Children.Count - 1
            Dim v As Visual = StackPnl.Children(i)
            If v.GetType.ToString = "System.Windows.Controls.Expander" Then
                Dim oExpAct As Expander = CType(StackPnl.Children(i), Expander)
                If oExpAct.Name <> sSender Then
                    oExpAct.IsExpanded = False
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stopping the timer first keeps a second tick from being queued while ExecuteJobs runs. It is
    ''' restarted only if options.PreOpen is still set, so switching that option off ends the cycle
    ''' after the current tick.
    ''' </summary>
    Private Sub Tmr_Elapsed(ByVal sender As Object, ByVal e As System.EventArgs)
        Tmr.Stop()

        ColTabItems.ExecuteJobs()

        OpenTimerIfNeeded()
    End Sub

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Window1.Loaded

    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, as TblBasic does not exist before it. ColTabItems must
    ''' receive its BasicTabControl before any handler runs, because every open method selects tabs
    ''' through that property. The help address set here is used by both the help hyperlink and the
    ''' HELP special page.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ColTabItems = New TabItemsCol
        ColTabItems.BasicTabControl = TblBasic
        Tmr = New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(1)}
        AddHandler Tmr.Tick, AddressOf Tmr_Elapsed
        urlHelp = "http://www.softwarehome.example/?GO=HELP"
    End Sub

    ''' <summary>
    ''' Opens the database named on the command line (Application_Startup), else the one opened last,
    ''' else a new one copied from new.alb into the user's documents, with its settings and user
    ''' (setDatabase); then the width of the side panels and the timer that opens waiting tabs. It
    ''' runs once the window is shown, as the logon windows it may open need it as their owner.
    ''' </summary>
    Private Sub Start()
        ' When the configured file is missing, the fallback copy in Documents is created from the
        ' template only if it is not there yet. An earlier fallback database is reopened rather
        ' than overwritten.
        If Not File.Exists(options.Database) Then
            Dim NewDatabase As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Clouds.alb")
            If Not File.Exists(NewDatabase) Then FileCopy(GetMapExecutable() & "new.alb", NewDatabase)
            options.Database = NewDatabase
        End If
        setDatabase(True)
        ' The one-argument GridLength constructor gives a width in pixels, matching what
        ' closeApplication saves from MenuWidth.Value.
        MenuWidth = New GridLength(options.PanelWidth)
        OpenTimerIfNeeded()
    End Sub

    ''' <summary>
    ''' Fires whenever TblBasic.SelectedIndex changes, including the changes the open methods make
    ''' in code. Tabs selected that way are therefore reprioritized even where the open method does
    ''' not call setPriority itself.
    ''' </summary>
    Private Sub TblBasic_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles TblBasic.SelectionChanged
        setPriority(TblBasic.SelectedIndex)
    End Sub

    ''' <summary>
    ''' The timer is paused around ColTabItems.setPriority so a tick cannot run queued jobs while
    ''' the collection is reordering them. It is then resumed under the same PreOpen rule as after a
    ''' tick.
    ''' </summary>
    Public Sub setPriority(ByVal index As Integer)
        Tmr.Stop()

        ColTabItems.setPriority(index)

        OpenTimerIfNeeded()
    End Sub

    ''' <summary>
    ''' When options.PreOpen is off nothing happens, and the timer stays stopped after the Stop that
    ''' setPriority or a tick just made.
    ''' </summary>
    Public Sub OpenTimerIfNeeded()
        If options.PreOpen Then
            Tmr.IsEnabled = True
            Tmr.Start()
        End If
    End Sub

    ''' <summary>
    ''' A tab asking to open a link always gets a fresh tab through AddToTabUrl, with no check for a
    ''' tab already showing that address.
    ''' </summary>
    Private Sub NavigateToURl(ByVal url As String) Handles ColTabItems.navigateToURl
        AddToTabUrl(url, "Link")
    End Sub

    ''' <summary>
    ''' Raised when the last tab closes: the stpBox placeholder takes the place of the empty tab
    ''' control.
    ''' </summary>
    Private Sub AllClosed() Handles ColTabItems.Notabs
        stpBox.Visibility = System.Windows.Visibility.Visible
        TblBasic.Visibility = System.Windows.Visibility.Hidden
    End Sub


    ''' <summary>
    ''' The reverse of AllClosed; Makevisible sets the same two visibilities directly before some
    ''' tabs are added.
    ''' </summary>
    Private Sub MoreAsOne() Handles ColTabItems.moreasOne
        stpBox.Visibility = System.Windows.Visibility.Hidden
        TblBasic.Visibility = System.Windows.Visibility.Visible
    End Sub


    ''' <summary>
    ''' The menu images react on MouseDown rather than on a click. This handler and the next two
    ''' share their targets with the Ctrl+F2, Ctrl+F3 and Ctrl+F4 shortcuts in Main_PreviewKeyDown.
    ''' </summary>
    Private Sub ImgMnuMnuDefaultSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgMnuDefaultSearch.MouseDown
        OpenDefaultSearch()
    End Sub

    Private Sub ImgMnuMnuClearAll_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgMnuClearAll.MouseDown
        clearAll()
    End Sub

    Private Sub ImgMnumnuOverview_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuOverview.MouseDown
        overview()
    End Sub

    '=========================================================================
    'start contacts
    Private WithEvents ContactsSelection As CtrlContactsSelection
    ''' <summary>
    ''' The contacts image and Ctrl+T both come here; the other kinds below follow the same pattern
    ''' with their own control, Refresh flag and ActiveSearch value.
    ''' </summary>
    Public Sub ImgMakeVisibleContacts() Handles ImgMnu_Contacts.MouseDown
        MakeViewStateContacts()
    End Sub

    ''' <summary>
    ''' The early return applies only when the contacts panel is already the active one, is visible
    ''' and has no reload pending, so pressing Ctrl+T again does nothing, not even move focus. If
    ''' the panel was closed, DpSelection is hidden and the method carries on: the existing control
    ''' is kept because ActiveSearch still says Contacts, and only visibility, width and focus are
    ''' restored.
    ''' </summary>
    Public Sub MakeViewStateContacts()
        If ActiveSearch = ActiveSearchSelectction.Contacts And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_Contacts = False Then
            Return
        End If
        ' The control is built and loaded on first use only. Later it is reloaded only when
        ' Refresh.Refresh_Contacts is set, and the flag is cleared so one reload serves one
        ' change.
        If ContactsSelection Is Nothing Then
            ContactsSelection = New UserControls.CtrlContactsSelection
            ContactsSelection.Load()
        ElseIf Refresh.Refresh_Contacts Then
            ContactsSelection.Load()
            Refresh.Refresh_Contacts = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        ContactsSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.Contacts Then
            BrdNavigate.Child = ContactsSelection
        End If

        ' Restores the width the last Close saved. Before any close it is the options.PanelWidth
        ' value loaded in Start.
        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        ' Focus is requested after the panel and control are made visible, because WPF does not
        ' move keyboard focus to a hidden element.
        ContactsSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.Contacts
    End Sub

    ''' <summary>
    ''' The current width is saved before the column is set to 0, so a width the user dragged
    ''' survives closing. Swapping those two steps would save a width of 0 and reopen the panel
    ''' collapsed.
    ''' </summary>
    Public Sub ContactsClose() Handles ContactsSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        ContactsSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' AddUserControl keeps a single edit tab per EnmEditType, so repeated edit clicks select the
    ''' same tab.
    ''' </summary>
    Private Sub ContactsEdit() Handles ContactsSelection.ClickEdit
        AddUserControl(EnmEditType.Maintenance_Contacts, "Contacts", "usergroup")
    End Sub

    ''' <summary>
    ''' With options.HidePanels set, the panel is collapsed before the contact opens, without
    ''' copying the width into MenuWidth. The next showing therefore uses the width from the last
    ''' Close or from startup.
    ''' </summary>
    Private Sub ContactsSelect(ByVal ContactsID As System.Guid) Handles ContactsSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            ContactsSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openContactsSelection(ContactsID)
    End Sub
    'end contacts
    '=========================================================================

    '=========================================================================
    '*start SearchRobots
    Private WithEvents SearchRobotsSelection As CtrlSearchRobotsSelection

    ''' <summary>
    ''' Reached from the search page image and from Ctrl+F5.
    ''' </summary>
    Public Sub ImgMakeVisibleSearchRobots() Handles ImgMnuSearchPage.MouseDown
        MakeViewStateSearchRobots()
    End Sub

    ''' <summary>
    ''' Same show or reload flow as the contacts panel, using Refresh.Refresh_SearchRobots. The
    ''' early return happens only when this panel is active, visible and not due for a reload.
    ''' </summary>
    Public Sub MakeViewStateSearchRobots()
        If ActiveSearch = ActiveSearchSelectction.SearchRobots And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_SearchRobots = False Then
            Return
        End If
        If SearchRobotsSelection Is Nothing Then
            SearchRobotsSelection = New UserControls.CtrlSearchRobotsSelection
            SearchRobotsSelection.Load()
        ElseIf Refresh.Refresh_SearchRobots Then
            SearchRobotsSelection.Load()
            Refresh.Refresh_SearchRobots = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        SearchRobotsSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.SearchRobots Then
            BrdNavigate.Child = SearchRobotsSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        SearchRobotsSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.SearchRobots
    End Sub

    ''' <summary>
    ''' Width is saved before the column collapses, for the same reason as in ContactsClose.
    ''' </summary>
    Public Sub SearchRobotsClose() Handles SearchRobotsSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        SearchRobotsSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab of type SearchRobots.
    ''' </summary>
    Private Sub SearchRobotsEdit() Handles SearchRobotsSelection.ClickEdit

        AddUserControl(EnmEditType.SearchRobots, "Search Robot", "search")
    End Sub

    ''' <summary>
    ''' Hides the panel first when options.HidePanels is set, then opens the search page. If a tab
    ''' already shows its address, that tab is selected instead of a new one being made.
    ''' </summary>
    Private Sub SearchRobotsSelect(ByVal SearchRobotsID As System.Guid) Handles SearchRobotsSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            SearchRobotsSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openSearchRobotsSelection(SearchRobotsID)
    End Sub
    'end SearchRobots
    '=========================================================================

    '=========================================================================
    'start MultipleSearch
    Private WithEvents MultipleSearchSelection As CtrlMultipleSearchSelection

    ''' <summary>
    ''' Reached from the multiple search image and from Ctrl+F6.
    ''' </summary>
    Public Sub ImgMakeVisibleMultipleSearch() Handles ImgMnuMultipleSearch.MouseDown
        MakeViewStateMultipleSearch()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_MultipleSearch and
    ''' ActiveSearchSelectction.MultipleSearch.
    ''' </summary>
    Public Sub MakeViewStateMultipleSearch()
        If ActiveSearch = ActiveSearchSelectction.MultipleSearch And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_MultipleSearch = False Then
            Return
        End If
        If MultipleSearchSelection Is Nothing Then
            MultipleSearchSelection = New UserControls.CtrlMultipleSearchSelection
            MultipleSearchSelection.Load()
        ElseIf Refresh.Refresh_MultipleSearch Then
            MultipleSearchSelection.Load()
            Refresh.Refresh_MultipleSearch = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        MultipleSearchSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.MultipleSearch Then
            BrdNavigate.Child = MultipleSearchSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        MultipleSearchSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.MultipleSearch
    End Sub

    ''' <summary>
    ''' Saves the dragged width, then collapses the column and hides both the dock panel and this
    ''' control.
    ''' </summary>
    Public Sub MultipleSearchClose() Handles MultipleSearchSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        MultipleSearchSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' The edit tab for multiple search groups uses EnmEditType.Maintenance_MultipeSearch; its
    ''' caption becomes "Edit " followed by the title passed here.
    ''' </summary>
    Private Sub MultipleSearchEdit() Handles MultipleSearchSelection.ClickEdit

        AddUserControl(EnmEditType.Maintenance_MultipeSearch, "Multipe Search Goup", "searchplus")
    End Sub

    ''' <summary>
    ''' openMultipleSearchSelection matches open tabs by the group's name rather than by an address.
    ''' </summary>
    Private Sub MultipleSearchSelect(ByVal MultipleSearchID As System.Guid) Handles MultipleSearchSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            MultipleSearchSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openMultipleSearchSelection(MultipleSearchID)
    End Sub
    'end MultipleSearch
    '=========================================================================

    '=========================================================================
    'start Clouds
    Private WithEvents CloudsSelection As CtrlCloudsSelection

    ''' <summary>
    ''' Reached from the clouds image and from Ctrl+F7.
    ''' </summary>
    Public Sub ImgMakeVisibleClouds() Handles ImgMnuClouds.MouseDown
        MakeViewStateClouds()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_Clouds.
    ''' </summary>
    Public Sub MakeViewStateClouds()
        If ActiveSearch = ActiveSearchSelectction.Clouds And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_Clouds = False Then
            Return
        End If
        If CloudsSelection Is Nothing Then
            CloudsSelection = New UserControls.CtrlCloudsSelection
            CloudsSelection.Load()
        ElseIf Refresh.Refresh_Clouds Then
            CloudsSelection.Load()
            Refresh.Refresh_Clouds = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        CloudsSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.Clouds Then
            BrdNavigate.Child = CloudsSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        CloudsSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.Clouds
    End Sub

    ''' <summary>
    ''' Closing keeps the control in BrdNavigate and ActiveSearch unchanged, so reopening only makes
    ''' it visible again.
    ''' </summary>
    Public Sub CloudsClose() Handles CloudsSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        CloudsSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for clouds.
    ''' </summary>
    Private Sub CloudsEdit() Handles CloudsSelection.ClickEdit

        AddUserControl(EnmEditType.Clouds, "Clouds", "clouds")
    End Sub

    ''' <summary>
    ''' Whether a tab opens at all is up to AddCloudsToTab: records set to use the default browser
    ''' open outside the window.
    ''' </summary>
    Private Sub CloudsSelect(ByVal CloudsID As System.Guid) Handles CloudsSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            CloudsSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openCloudsSelection(CloudsID)
    End Sub
    'end Clouds
    '=========================================================================

    '=========================================================================
    'start Favorites
    Private WithEvents FavoritesSelection As CtrlFavoritesSelection

    ''' <summary>
    ''' Reached from the favorite image and from Ctrl+F8.
    ''' </summary>
    Public Sub ImgMakeVisibleFavorites() Handles ImgMnuFavorite.MouseDown
        MakeViewStateFavorites()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_Favorites.
    ''' </summary>
    Public Sub MakeViewStateFavorites()
        If ActiveSearch = ActiveSearchSelectction.Favorites And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_Favorites = False Then
            Return
        End If
        If FavoritesSelection Is Nothing Then
            FavoritesSelection = New UserControls.CtrlFavoritesSelection
            FavoritesSelection.Load()
        ElseIf Refresh.Refresh_Favorites Then
            FavoritesSelection.Load()
            Refresh.Refresh_Favorites = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        FavoritesSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.Favorites Then
            BrdNavigate.Child = FavoritesSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        FavoritesSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.Favorites
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the favorites panel.
    ''' </summary>
    Public Sub FavoritesClose() Handles FavoritesSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        FavoritesSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for favorites.
    ''' </summary>
    Private Sub FavoritesEdit() Handles FavoritesSelection.ClickEdit

        AddUserControl(EnmEditType.favorites, "Favorite", "link")
    End Sub

    ''' <summary>
    ''' Opening goes through AddToTabLink, which may hand the address elsewhere, reuse a tab or open
    ''' the tabs overview instead of a browser tab.
    ''' </summary>
    Private Sub FavoritesSelect(ByVal FavoritesID As System.Guid) Handles FavoritesSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            FavoritesSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openFavoritesSelection(FavoritesID)
    End Sub
    'end Favorites
    '=========================================================================

    '=========================================================================
    'start MultipleLink
    Private WithEvents MultipleLinkSelection As CtrlMultipleLinkSelection

    ''' <summary>
    ''' The favorite group image leads to the MultipleLink panel; no Ctrl shortcut other than
    ''' Ctrl+F9 reaches it.
    ''' </summary>
    Public Sub ImgMakeVisibleMultipleLink() Handles ImgMnuFavoriteGroup.MouseDown
        MakeViewStateMultipleLink()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_MultipleLink.
    ''' </summary>
    Public Sub MakeViewStateMultipleLink()
        If ActiveSearch = ActiveSearchSelectction.MultipleLink And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_MultipleLink = False Then
            Return
        End If
        If MultipleLinkSelection Is Nothing Then
            MultipleLinkSelection = New UserControls.CtrlMultipleLinkSelection
            MultipleLinkSelection.Load()
        ElseIf Refresh.Refresh_MultipleLink Then
            MultipleLinkSelection.Load()
            Refresh.Refresh_MultipleLink = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        MultipleLinkSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.MultipleLink Then
            BrdNavigate.Child = MultipleLinkSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        MultipleLinkSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.MultipleLink
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the favorite group panel.
    ''' </summary>
    Public Sub MultipleLinkClose() Handles MultipleLinkSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        MultipleLinkSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Favorite groups are edited in the Maintenance_Groups edit tab.
    ''' </summary>
    Private Sub MultipleLinkEdit() Handles MultipleLinkSelection.ClickEdit

        AddUserControl(EnmEditType.Maintenance_Groups, "Favorite Group", "group")
    End Sub

    ''' <summary>
    ''' A group opens all of its members as tabs through openMultipleLinkSelection, which may first
    ''' close the existing tabs when the group's RemoveTabs is set.
    ''' </summary>
    Private Sub MultipleLinkSelect(ByVal MultipleLinkID As System.Guid) Handles MultipleLinkSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            MultipleLinkSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openMultipleLinkSelection(MultipleLinkID)
    End Sub
    'end MultipleLink
    '=========================================================================

    '=========================================================================
    'start RssFeed
    Private WithEvents RssFeedSelection As CtrlRssFeedSelection

    ''' <summary>
    ''' The news pages image and Ctrl+N both lead to the RSS feed panel.
    ''' </summary>
    Public Sub ImgMakeVisibleRssFeed() Handles ImgMnu_NewsPages.MouseDown
        MakeViewStateRssFeed()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_RssFeed.
    ''' </summary>
    Public Sub MakeViewStateRssFeed()
        If ActiveSearch = ActiveSearchSelectction.RssFeed And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_RssFeed = False Then
            Return
        End If
        If RssFeedSelection Is Nothing Then
            RssFeedSelection = New UserControls.CtrlRssFeedSelection
            RssFeedSelection.Load()
        ElseIf Refresh.Refresh_RssFeed Then
            RssFeedSelection.Load()
            Refresh.Refresh_RssFeed = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        RssFeedSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.RssFeed Then
            BrdNavigate.Child = RssFeedSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        RssFeedSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.RssFeed
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the news panel.
    ''' </summary>
    Public Sub RssFeedClose() Handles RssFeedSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        RssFeedSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for RSS feeds.
    ''' </summary>
    Private Sub RssFeedEdit() Handles RssFeedSelection.ClickEdit

        AddUserControl(EnmEditType.RssFeed, "News Pages", "news")
    End Sub

    ''' <summary>
    ''' An RSS feed that already has a news tab for the same address is only selected.
    ''' </summary>
    Private Sub RssFeedSelect(ByVal RssFeedID As System.Guid) Handles RssFeedSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            RssFeedSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openRssFeedSelection(RssFeedID)
    End Sub
    'end RssFeed
    '=========================================================================

    '=========================================================================
    'start Map
    Private WithEvents MapSelection As CtrlMapSelection

    ''' <summary>
    ''' Reached from the map image and from Ctrl+F11.
    ''' </summary>
    Public Sub ImgMakeVisibleMap() Handles ImgMnuMap.MouseDown
        MakeViewStateMap()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_Map.
    ''' </summary>
    Public Sub MakeViewStateMap()
        If ActiveSearch = ActiveSearchSelectction.Map And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_Map = False Then
            Return
        End If
        If MapSelection Is Nothing Then
            MapSelection = New UserControls.CtrlMapSelection
            MapSelection.Load()
        ElseIf Refresh.Refresh_Map Then
            MapSelection.Load()
            Refresh.Refresh_Map = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        MapSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.Map Then
            BrdNavigate.Child = MapSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        MapSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.Map
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the map panel.
    ''' </summary>
    Public Sub MapClose() Handles MapSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        MapSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for maps.
    ''' </summary>
    Private Sub MapEdit() Handles MapSelection.ClickEdit

        AddUserControl(EnmEditType.Map, "Map", "folder")
    End Sub

    ''' <summary>
    ''' openMapSelection resolves special folders before looking for an open tab with the same path.
    ''' </summary>
    Private Sub MapSelect(ByVal MapID As System.Guid) Handles MapSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            MapSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openMapSelection(MapID)
    End Sub
    'end Map
    '=========================================================================

    '=========================================================================
    'start WindowsProgram
    Private WithEvents WindowsProgramSelection As CtrlWindowsProgramSelection

    ''' <summary>
    ''' Reached from the program image and from Ctrl+F12.
    ''' </summary>
    Public Sub ImgMakeVisibleWindowsProgram() Handles ImgmnuProgram.MouseDown
        MakeViewStateWindowsProgram()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_WindowsProgram.
    ''' </summary>
    Public Sub MakeViewStateWindowsProgram()
        If ActiveSearch = ActiveSearchSelectction.WindowsProgram And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_WindowsProgram = False Then
            Return
        End If
        If WindowsProgramSelection Is Nothing Then
            WindowsProgramSelection = New UserControls.CtrlWindowsProgramSelection
            WindowsProgramSelection.Load()
        ElseIf Refresh.Refresh_WindowsProgram Then
            WindowsProgramSelection.Load()
            Refresh.Refresh_WindowsProgram = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        WindowsProgramSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.WindowsProgram Then
            BrdNavigate.Child = WindowsProgramSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        WindowsProgramSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.WindowsProgram
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the program panel.
    ''' </summary>
    Public Sub WindowsProgramClose() Handles WindowsProgramSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        WindowsProgramSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for programs.
    ''' </summary>
    Private Sub WindowsProgramEdit() Handles WindowsProgramSelection.ClickEdit

        AddUserControl(EnmEditType.WindowsProgram, "Program", "window")
    End Sub

    ''' <summary>
    ''' Programs start as separate processes rather than tabs; a missing program may lead to an
    ''' installer or a download tab.
    ''' </summary>
    Private Sub WindowsProgramSelect(ByVal WindowsProgramID As System.Guid) Handles WindowsProgramSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            WindowsProgramSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openWindowsProgramSelection(WindowsProgramID)
    End Sub
    'end WindowsProgram
    '=========================================================================

    '=========================================================================
    'start Mix
    Private WithEvents MixSelection As CtrlMixSelection

    ''' <summary>
    ''' Reached from the mix image and from Ctrl+A.
    ''' </summary>
    Public Sub ImgMakeVisibleMix() Handles ImgmnuMix.MouseDown
        MakeViewStateMix()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_Mix. The mix control has no edit
    ''' handler, unlike the other kinds.
    ''' </summary>
    Public Sub MakeViewStateMix()
        If ActiveSearch = ActiveSearchSelectction.Mix And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_Mix = False Then
            Return
        End If
        If MixSelection Is Nothing Then
            MixSelection = New UserControls.CtrlMixSelection
            MixSelection.Load()
        ElseIf Refresh.Refresh_Mix Then
            MixSelection.Load()
            Refresh.Refresh_Mix = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        MixSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.Mix Then
            BrdNavigate.Child = MixSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        MixSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.Mix
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the mix panel.
    ''' </summary>
    Public Sub MixClose() Handles MixSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        MixSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' A mix item's ID is passed to openMixSelection, which asks the data layer which kind the ID
    ''' belongs to and opens it the way that kind opens.
    ''' </summary>
    Private Sub MixSelect(ByVal MixID As System.Guid) Handles MixSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            MixSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openMixSelection(MixID)
    End Sub
    'end Mix
    '=========================================================================


    Private Sub ImgMnumnuHistory_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuHistory.MouseDown
        ' Shared with Ctrl+H; keeps a single history tab.
        History()
    End Sub

    '=========================================================================
    'start PageSpecial
    Private WithEvents PageSpecialSelection As CtrlPageSpecialSelection

    ''' <summary>
    ''' The admin users image and Ctrl+S both open the special pages panel.
    ''' </summary>
    Public Sub ImgMakeVisiblePageSpecial() Handles ImgmnuAdminUsers.MouseDown
        MakeViewStatePageSpecial()
    End Sub

    ''' <summary>
    ''' Same flow as the other panels, keyed on Refresh.Refresh_PageSpecial.
    ''' </summary>
    Public Sub MakeViewStatePageSpecial()
        If ActiveSearch = ActiveSearchSelectction.PageSpecial And DpSelection.Visibility = System.Windows.Visibility.Visible And Refresh.Refresh_PageSpecial = False Then
            Return
        End If
        If PageSpecialSelection Is Nothing Then
            PageSpecialSelection = New UserControls.CtrlPageSpecialSelection
            PageSpecialSelection.Load()
        ElseIf Refresh.Refresh_PageSpecial Then
            PageSpecialSelection.Load()
            Refresh.Refresh_PageSpecial = False
        End If
        DpSelection.Visibility = System.Windows.Visibility.Visible
        PageSpecialSelection.Visibility = System.Windows.Visibility.Visible

        If ActiveSearch <> ActiveSearchSelectction.PageSpecial Then
            BrdNavigate.Child = PageSpecialSelection
        End If

        ColSelection.Width = Me.MenuWidth

        If DpSelection.Visibility = System.Windows.Visibility.Hidden Then
            DpSelection.Visibility = System.Windows.Visibility.Visible
        End If
        PageSpecialSelection.setFocusText()
        ActiveSearch = ActiveSearchSelectction.PageSpecial
    End Sub

    ''' <summary>
    ''' Saves the width, then hides the special pages panel.
    ''' </summary>
    Public Sub PageSpecialClose() Handles PageSpecialSelection.ClickClose

        Me.MenuWidth = ColSelection.Width
        DpSelection.Visibility = System.Windows.Visibility.Hidden
        PageSpecialSelection.Visibility = System.Windows.Visibility.Hidden
        ColSelection.Width = New GridLength(0)
    End Sub

    ''' <summary>
    ''' Opens or selects the single edit tab for special pages.
    ''' </summary>
    Private Sub PageSpecialEdit() Handles PageSpecialSelection.ClickEdit

        AddUserControl(EnmEditType.PageSpecial, "Special", "settings")
    End Sub

    ''' <summary>
    ''' openPageSpecialSelection checks the user's rights before running the action chosen by the
    ''' page's code.
    ''' </summary>
    Private Sub PageSpecialSelect(ByVal PageSpecialID As System.Guid) Handles PageSpecialSelection.ClickItem
        If options.HidePanels Then
            ColSelection.Width = New GridLength(0)
            DpSelection.Visibility = System.Windows.Visibility.Hidden
            PageSpecialSelection.Visibility = System.Windows.Visibility.Hidden
        End If
        openPageSpecialSelection(PageSpecialID)
    End Sub
    'end PageSpecial
    '=========================================================================

    Private Sub ImgMnumnuFull_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuFull.MouseDown
        ' Shared with Ctrl+V; toggles between full screen and a bordered window.
        Full()
    End Sub

    ''' <summary>
    ''' Shared with Ctrl+X; the process ends only if every tab agrees to close.
    ''' </summary>
    Private Sub ImgMnumnuClose_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ImgmnuClose.MouseDown
        closeApp()
    End Sub

    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+Shift or Ctrl+Alt combinations match none of
    ''' the keys. Each key is tested separately, but one event carries one key, so at most one
    ''' action runs. e.Handled is never set, so the key still reaches the focused control after the
    ''' action.
    ''' </summary>
    Private Sub Main_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control Then
            If e.Key = Input.Key.F2 Then
                OpenDefaultSearch()
            End If
            If e.Key = Input.Key.F3 Then
                clearAll()
            End If
            If e.Key = Input.Key.F4 Then
                overview()
            End If
            '=====================================
            If e.Key = Input.Key.T Then '"T" Contacts
                MakeViewStateContacts()
            End If
            If e.Key = Input.Key.F5 Then '"F5" SearchRobots
                MakeViewStateSearchRobots()
            End If
            If e.Key = Input.Key.F6 Then '"F6" MultipleSearch
                MakeViewStateMultipleSearch()
            End If
            If e.Key = Input.Key.F7 Then '"F7" Clouds
                MakeViewStateClouds()
            End If
            If e.Key = Input.Key.F8 Then '"F8" Favorites
                MakeViewStateFavorites()
            End If
            If e.Key = Input.Key.F9 Then '"F9" MultipleLink
                MakeViewStateMultipleLink()
            End If
            If e.Key = Input.Key.N Then  '"N" RssFeed
                MakeViewStateRssFeed()
            End If
            If e.Key = Input.Key.F11 Then '"F11" Map
                MakeViewStateMap()
            End If
            If e.Key = Input.Key.F12 Then '"F12" windows
                MakeViewStateWindowsProgram()
            End If
            If e.Key = Input.Key.A Then '"A" Mix
                MakeViewStateMix()
            End If
            If e.Key = Input.Key.H Then  '"H" History
                History()
            End If
            If e.Key = Input.Key.S Then '"S" Settings
                MakeViewStatePageSpecial()
            End If
            If e.Key = Input.Key.V Then '"V" Volledig
                Full()
            End If
            '=====================================
            If e.Key = Input.Key.X Then '"X" Closing application
                ' Ctrl+X goes through closeApp, which asks the tabs to close before ending the
                ' process.
                closeApp()
            End If
        End If
    End Sub

    ''' <summary>
    ''' End stops the process at once when closeApplication returns True; otherwise nothing happens
    ''' and the window stays open.
    ''' </summary>
    Public Sub closeApp()
        If closeApplication() Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Cancelling keeps the window open when the tabs refuse to close. On success, End terminates
    ''' the process from inside the Closing event.
    ''' </summary>
    Private Sub Main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If closeApplication() = False Then
            e.Cancel = True
        Else
            End
        End If
    End Sub

    Private Sub Main_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Opens the hyperlink's fixed address in a fresh tab, each click making a new one.
    ''' </summary>
    Private Sub hpNorvoTia_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpNorvoTia.Click
        AddToTabUrl("HTTP://WWW.SOFTWAREHOME.EXAMPLE", "")
    End Sub

    Private Sub Image_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    End Sub


    ''' <summary>
    ''' Same action as the overview menu image and Ctrl+F4.
    ''' </summary>
    Private Sub ImgScroll_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        overview()
    End Sub

    Private Sub StackPnl_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles StackPnl.SizeChanged

    End Sub
    ''' <summary>
    ''' Filled in the constructor and read by the help hyperlink and by the HELP special page.
    ''' </summary>
    Dim urlHelp As String

    ''' <summary>
    ''' Each click opens another help tab; AddToTabUrl does not look for an existing one.
    ''' </summary>
    Private Sub hpHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles hpHelp.Click
        AddToTabUrl(urlHelp, "Help")
    End Sub

#Region "Logon Functions"
    ''' <summary>
    ''' Returns True when the user has a non-empty password and False when it is empty. It also
    ''' returns True when Fetch finds no user, so an unknown ID is sent to the password dialog
    ''' rather than let through.
    ''' </summary>
    Public Function LogonUserNeedsPasword(ByVal userID As Guid) As Boolean
        Dim u As New Crm.ClsUsers
        If u.Fetch(userID) Then
            If u.PassWord <> "" Then
                Return True
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' An empty string gives False without a lookup. A non-empty string goes through New Guid,
    ''' which throws a FormatException when the text is not in a GUID format, so callers must pass
    ''' stored IDs only.
    ''' </summary>
    Public Function logonUserExist(ByVal StrUser As String) As Boolean
        Dim UserID As System.Guid = Guid.Empty
        If StrUser <> "" Then
            UserID = New Guid(StrUser)
            Dim u As New Crm.ClsUsers
            If u.Fetch(UserID) Then
                Return True
            End If
            Return False
        Else

            Return False
        End If
    End Function

    ''' <summary>
    ''' First deletes users whose user group no longer exists, so the picker lists only users with a
    ''' group. The dialog is modal and owned by this window, and the chosen ID is returned only when
    ''' it reports ReturnOk; otherwise Guid.Empty.
    ''' </summary>
    Public Function logonSimple() As Guid
        Crm.ClsGlobal.QueryNoView("delete * from users where  usergroupID not in  (select usergroupID from usergroups)")
        Dim u As New Crm.ClsUsers
        Dim screenUsers As New UserControls.ScrUsersSelection
        screenUsers.Owner = Me
        screenUsers.ShowDialog()
        If screenUsers.ReturnOk Then
            Dim UserID As System.Guid = screenUsers.UserID
            Return UserID
        End If
        Return Guid.Empty
    End Function

    ''' <summary>
    ''' The stored logon name is put into the dialog when the user is found. The dialog signals
    ''' success through its Tag being "OK", and UserID is ByRef so the caller gets the ID the dialog
    ''' returns, which can differ from the one passed in.
    ''' </summary>
    Public Function LogonAskPassword(ByRef UserID As Guid) As Boolean
        Dim LogonName As String
        Dim u As New Crm.ClsUsers()
        If u.Fetch(UserID) Then
            LogonName = u.Logon
        End If
        Dim sScreenPasword As New ScreenLogon

        sScreenPasword.Owner = Me
        sScreenPasword.CtrlSet.setLogon(LogonName)
        sScreenPasword.ShowDialog()
        If sScreenPasword.Tag = "OK" Then
            UserID = sScreenPasword.UserID
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object holding a Boolean. It returns False
    ''' only when the user is not found. When the group is not found it still returns True, but the
    ''' rights and blocked lists keep whatever the previous user left there.
    ''' </summary>
    Public Function setUser(ByVal TmpUserID As Guid)
        Dim u As New Crm.ClsUsers
        If u.Fetch(TmpUserID) Then
            user.UserID = u.UserID
            user.UserName = u.FirstName & " " & u.Name
            user.UserGroupID = u.UserGroupID
        Else
            Return False
        End If

        Dim ug As New Crm.ClsUserGroups
        If ug.Fetch(u.UserGroupID) Then
            user.Administrator = ug.Administrator
            ' Non-administrators get empty lists that are refilled below from their group.
            ' PrivateItem mirrors CanAddFavorites, so a group that may add private links makes new
            ' items private.
            If user.Administrator = False Then
                user.ForBiddenWebsites.Clear()
                user.ForBiddenWords.Clear()
                user.ForbiddenIsAllowed = ug.ForbiddenIsAllowed
                user.EveryThingExceptThis = ug.EveryThingExceptThis
                user.CanAddFavorites = ug.UserCanAddPrivateLinks
                If user.CanAddFavorites Then
                    user.PrivateItem = True
                Else
                    user.PrivateItem = False
                End If

                ' The group ID is written as a {guid {...}} literal for the Access query, with
                ' Guid.ToString giving the 36-character hyphenated form. The join returns every
                ' blocked address linked to the user's group.
                Dim sql As String = " SELECT Forbidden.Url, GroupToForbidden.UserGroupID "
                sql = sql + " FROM Forbidden INNER JOIN GroupToForbidden ON Forbidden.ForBiddenID = GroupToForbidden.ForbiddenID "
                sql = sql + " WHERE (((GroupToForbidden.UserGroupID)=" _
                        & "{guid {" & user.UserGroupID.ToString() & "}}" & "))"

                Dim f As New Crm.ClsForbidden
                f.SqlSpecial = sql
                Dim viu As DataView = f.GetListForbidden("")
                For i As Integer = 0 To viu.Count - 1
                    ' Each blocked address is reduced through ClsUrl to its NameNaked form before
                    ' storing, so the list holds that form and not the raw stored address.
                    Dim forbiddenURl As New CommonLib.ClsUrl(viu.Item(i).Item("Url"), options.Mapicons)
                    user.ForBiddenWebsites.Add(forbiddenURl.NameNaked)
                Next


                sql = " SELECT ForbiddenWords.Word, GroupToForbiddenWords.UserGroupID "
                sql = sql + " FROM ForbiddenWords INNER JOIN GroupToForbiddenWords ON ForbiddenWords.ForbiddenWordID = GroupToForbiddenWords.ForbiddenWordID "
                sql = sql + " WHERE (((GroupToForbiddenWords.UserGroupID)=" _
                        & "{guid {" & user.UserGroupID.ToString() & "}}" & "))"

                Dim fw As New Crm.ClsForbiddenWords
                fw.SqlSpecial = sql
                viu = fw.GetListForbiddenWords("")

                For i As Integer = 0 To viu.Count - 1
                    ' Rows whose Word is DBNull are skipped, so the list holds only real words.
                    If IsDBNull(viu.Item(i).Item("Word")) = False Then
                        user.ForBiddenWords.Add(viu.Item(i).Item("Word"))
                    End If
                Next
            Else
                ' Administrators have no blocked sites or words, may always add favorites, and
                ' create shared rather than private items.
                user.ForBiddenWebsites.Clear()
                user.ForBiddenWords.Clear()
                user.Administrator = True
                user.CanAddFavorites = True
                user.PrivateItem = False
            End If
        End If
        ' Sets every Refresh flag, so each side panel reloads for the new user the next time it is
        ' shown.
        Refresh.AllRefresh()
        Return True
    End Function
#End Region

    ''' <summary>
    ''' The folder path comes from GetSpecialMap when the record uses a special folder, or from the
    ''' stored path otherwise. A browser tab already showing that path is selected and False is
    ''' returned, so True means a new folder tab was added. A missing record also returns False.
    ''' </summary>
    Public Function openMapSelection(ByVal MapID As Guid) As Boolean
        Dim m As New Crm.ClsMap
        If m.Fetch(MapID) Then
            Dim Map As String
            Dim j As Integer
            If m.UseSpecialMap Then
                Map = CommonFunctions.GetSpecialMap(m.SpecialMapID)
            Else
                Map = m.Map
            End If

            ' getLoadIndex returns -1 when no tab of that type shows the path; any index of 0 or
            ' more is an existing tab.
            j = ColTabItems.getLoadIndex(Map, TypeControl.WebBrowser)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            Else
                Dim t As New TabItem
                t.ControlType = TypeControl.WebBrowser
                t.Browser.TypePage = CtrlInternet.ETypeBrowser.Folders
                t.Browser.Icon.Needed = False
                t.Browser.Behavior.NeverCloseAuto = m.NeverClose
                If m.UseSpecialMap Then
                    t.Browser.UrlStart = CommonFunctions.GetSpecialMap(m.SpecialMapID)
                Else
                    t.Browser.UrlStart = m.Map
                End If
                t.Caption = m.Name
                ColTabItems.AddAndLoad(t)
                ' The new tab is last, so Count - 1 is its index both in the collection and in
                ' TblBasic.
                ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
                setPriority(ColTabItems.Count - 1)

                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Sub Selection_Program()

    End Sub

    Public Sub Selection_SearchPage()

    End Sub

    ''' <summary>
    ''' Keeps a single history tab: an existing one is selected and its list reloaded, and the
    ''' Return stops at the first match. Otherwise a new one is created and selected.
    ''' </summary>
    Public Sub History()
        For i As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems.Item(i).ControlType = TypeControl.History Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                ColTabItems.Item(i).History.load()
                Return
            End If
        Next
        Dim t As New TabItem
        t.ControlType = TypeControl.History
        t.Caption = "History"
        ColTabItems.AddAndLoad(t)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    ''' <summary>
    ''' Like History, but an existing overview tab is only selected and not reloaded.
    ''' </summary>
    Public Sub overview()
        For i As Integer = 0 To ColTabItems.Count - 1
            If ColTabItems.Item(i).ControlType = TypeControl.TabsOverview Then
                ColTabItems.BasicTabControl.SelectedIndex = i
                Return
            End If
        Next
        Dim t As New TabItem
        t.ControlType = TypeControl.TabsOverview
        t.Caption = "Overview"
        ColTabItems.AddAndLoad(t)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    ''' <summary>
    ''' The toggle reads the window's current WindowStyle, not options.FullScreen, so it flips
    ''' whatever is on screen. The new state is saved in options before SetScreen applies it.
    ''' </summary>
    Public Sub Full()
        If Me.WindowStyle = System.Windows.WindowStyle.None Then
            options.FullScreen = False
        Else
            options.FullScreen = True
        End If
        SetScreen()
    End Sub

    ''' <summary>
    ''' Only the window style changes: None removes the title bar and border, and WindowState is
    ''' left as it is.
    ''' </summary>
    Public Sub SetScreen()
        If options.FullScreen = False Then
            Me.WindowStyle = System.Windows.WindowStyle.ThreeDBorderWindow
        Else
            Me.WindowStyle = System.Windows.WindowStyle.None
        End If
    End Sub

    ''' <summary>
    ''' The open-tab check comes before RemoveTabs, so a search page already open is just selected,
    ''' even when the record asks for the other tabs to be removed. The new tab is selected through
    ''' BasicTabControl.Items.Count - 1, which equals ColTabItems.Count - 1 as long as both hold the
    ''' same tabs.
    ''' </summary>
    Public Function openSearchRobotsSelection(ByVal searchRobotID As Guid) As Boolean
        Dim s As New Crm.ClsSearchRobots
        If s.Fetch(searchRobotID) Then
            Dim j As Integer = ColTabItems.getLoadIndex(s.Url, TypeControl.WebBrowser)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            End If

            Dim t As New TabItem
            t.ControlType = TypeControl.WebBrowser
            t.Browser.UrlStart = s.Url
            t.Browser.Behavior.OpenLinksNewScreen = s.OpenLinksNewScreen
            t.Browser.Behavior.AutoLoad = s.AutoLoad
            t.Browser.Behavior.NeverCloseAuto = s.NeverClose
            t.Browser.TypePage = CtrlInternet.ETypeBrowser.SearchPage
            t.Browser.GuidBase = searchRobotID
            t.Caption = s.Name
            ' clearAll is called with False here, the same argument as the clear-all menu action,
            ' and its result is not checked before the new tab is added.
            If s.RemoveTabs Then
                ColTabItems.clearAll(False)
            End If
            ColTabItems.AddAndLoad(t)

            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.BasicTabControl.Items.Count - 1
            setPriority(ColTabItems.Count - 1)

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike overview, this always adds a new overview tab. The TABS special page and favorites
    ''' whose address starts with $OVERVIEW come here.
    ''' </summary>
    Public Sub openTabsOverview()
        Dim t As New TabItem
        t.ControlType = TypeControl.TabsOverview
        t.Caption = "Overview"
        ColTabItems.AddAndLoad(t)
        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    ''' <summary>
    ''' Opens or selects the single passwords edit tab.
    ''' </summary>
    Public Sub openPassWordScreen()
        AddUserControl(EnmEditType.PsWds, "Passwords", "Key")
    End Sub

    ''' <summary>
    ''' Upgrades the schema of the opened database. Each ALTER TABLE runs inside its own error trap,
    ''' so a column that already exists raises an error that is ignored, and the whole method can
    ''' run on every open. The Version column of ScreenSettings is added before the version gate, so
    ''' it is attempted on each run.
    ''' </summary>
    Public Sub correctionDatabase()
        addField("ALTER TABLE ScreenSettings  ADD COLUMN Version Number ")

        ' Databases whose stored version is below 11 get the columns, the seeded special page and
        ' the feed renumbering below.
        If options.Version < 11 Then
            Try
                Crm.ClsGlobal.QueryNoView(" ALTER TABLE Search  ADD COLUMN Checked Bit ")
            Catch
            End Try
            Try
                Crm.ClsGlobal.QueryNoView(" ALTER TABLE PsWds  ADD COLUMN Hint TEXT(100) ")
            Catch
            End Try
            Try
                Crm.ClsGlobal.QueryNoView(" ALTER TABLE History  ADD COLUMN NameUrl TEXT(100) ")
            Catch
            End Try
            addField("ALTER TABLE ScreenSettings  ADD COLUMN AlbatrossWebsite Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN Code TEXT(10) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CodeText TEXT(30) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN FTPAddress TEXT(150) ")

            addField("ALTER TABLE ScreenSettings  ADD COLUMN logon TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN Pswd TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN DatabaseGuid TEXT(40) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ViewWebCloud Number ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN ViewContacts  Number ")

            addField("ALTER TABLE favorites  ADD COLUMN ExcludeCloudWeb Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN PhoneExe TEXT(150) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN PhoneCommand TEXT(50) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN MapDocuments TEXT(150) ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN CheckCloudWebsite Bit ")
            addField("ALTER TABLE ScreenSettings  ADD COLUMN StartPage TEXT(150) ")
            addField("ALTER TABLE Contacts  ADD COLUMN ExcludeCloudWebsite Bit ")
            addField("ALTER TABLE ContactDetail  ADD COLUMN ExcludeCloudWebsite Bit ")
            addField("ALTER TABLE ContactDetail  ADD COLUMN ImageUrl TEXT(250) ")

            ' The FTP special page is added only when none with code FTP exists, so repeated runs
            ' do not duplicate it. Its ADMIN right keeps non-administrators out through
            ' openPageSpecialSelection.
            Dim e As New Crm.ClsPageSpecial
            Dim view = e.GetListPageSpecial("Code = 'FTP'")
            If view.Count = 0 Then
                e.Name = "Make Cloud Website"
                e.Code = "FTP"
                e.Description = "Upload your favorites to the web and share it. You can see the links from anywhere in the world"
                e.Sequence = 5
                e.Rights = "ADMIN"
                e.AddNew()
            End If

            ' Renumbers the RSS feeds 1, 2, 3 and so on in the order GetListRssFeed returns them;
            ' with three feeds they get Sequence 1, 2 and 3. Feeds that fail to fetch keep their
            ' old number but still use up a position.
            Dim r As New Crm.ClsRssFeed
            view = r.GetListRssFeed("")
            For i As Integer = 0 To view.Count - 1
                If r.Fetch(view.Item(i).Item("RssFeedID")) Then
                    r.Sequence = i + 1
                    r.Update()
                End If
            Next

            options.Version = 10
        End If
    End Sub

    ''' <summary>
    ''' Runs one SQL statement and ignores any error, such as adding a column that is already there.
    ''' </summary>
    Public Sub addField(ByVal Sql As String)
        Try
            Crm.ClsGlobal.QueryNoView(Sql)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the old connection is closed, the data layer is pointed at
    ''' options.Database, options gets the new connection string and loads its settings with init,
    ''' and only then is the schema corrected. After that the display name is set, the panels are
    ''' flagged for reload and a user is logged on. Startup is True only from Start; it skips
    ''' OpenDefaultSearch because Main_Loaded opens it right after Start.
    ''' </summary>
    Public Sub setDatabase(ByVal Startup As Boolean, Optional ByVal NewDatabaseName As String = "")
        Crm.ClsGlobal.CloseConnection()
        Crm.ClsGlobal.MSAccesFile = options.Database
        options.setCon(Crm.ClsGlobal.GetConnectionString)
        options.init()
        correctionDatabase()
        ' Only newdatabase passes a name, taken from the new file's name; other callers keep the
        ' name stored in the database.
        If NewDatabaseName <> "" Then
            options.NameDatabase = NewDatabaseName
        End If
        Crm.ClsGlobal.MSAccesFile = options.Database
        Refresh.AllRefresh()

        ' With a last user stored, logon may show the picker or the password dialog, and refusing
        ' it ends the process. Without one, the first administrator is taken and stored without a
        ' password check. If no administrator exists, Guid.Empty is stored and setUser returns
        ' False without changing user.
        If options.LastUser <> "" Then
            If logon(options.LastUser) = False Then
                End
            End If
        Else
            If options.LastUser = "" Or logonUserExist(options.LastUser) = False Then
                Dim tmpUserID As Guid = logonGetFirstAdministrator()
                options.LastUser = tmpUserID.ToString
            End If
            setUser(New Guid(options.LastUser))
        End If
        If Startup = False Then
            OpenDefaultSearch()
        End If
        ' InitStartSettings(True) also speaks the welcome message, so it is heard each time a
        ' database is set.
        InitStartSettings(True)
    End Sub

    ''' <summary>
    ''' AddToTabContact returns True only for a new tab, so an existing contact tab it already
    ''' selected is not selected again here.
    ''' </summary>
    Public Sub openContactsSelection(ByVal ContactsID As System.Guid)
        If AddToTabContact(ContactsID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Sub
    ''' <summary>
    ''' Non-administrators are refused only when the page's Rights is exactly "ADMIN"; every other
    ''' value lets them through. The page's Code then picks the action, and a code not listed here
    ''' does nothing.
    ''' </summary>
    Public Sub openPageSpecialSelection(ByVal openspecialPageID As System.Guid)
        Dim s As New Crm.ClsPageSpecial
        If s.Fetch(openspecialPageID) Then
            If user.Administrator = False Then
                If s.Rights = "ADMIN" Then
                    NorviTia.clsMessageBox.MessageBoxOK(("You don't have the user right to change " & s.Name), "No Access", Me)
                    Exit Sub
                End If
            End If
            ' LOG calls logon with an empty ID, so the picker appears only when
            ' options.SimpleUserSwitch is set.
            Select Case s.Code
                Case "IE"
                    Loadfavorites()
                Case "PAS"
                    openPassWordScreen()
                Case "TABS"
                    openTabsOverview()
                Case "LOG"
                    logon("")
                Case "HELP"
                    AddToTabUrl(urlHelp, "Help")
                Case "IMPOR"
                    ' Any exception from the import is swallowed; when one occurs no message is
                    ' shown and the panels are not flagged for reload.
                    Dim ii As New Crm.Import
                    If CommonLib.Dialog.OpenFileDialog("Xml", "Albatross XML file", options.MapDocuments) Then
                        Try
                            If ii.Import(CommonLib.Dialog.FileName) Then
                                NorviTia.clsMessageBox.MessageBoxOK(("Import " & CommonLib.Dialog.FileName) & " succesfull", "Albatross Clouds", Me)
                            Else
                                NorviTia.clsMessageBox.MessageBoxOK(("Error Import " & CommonLib.Dialog.FileName), "Albatross Clouds", Me)
                            End If
                            Refresh.AllRefresh()
                        Catch
                        End Try
                    End If
                ' The settings dialog is modal and centred on this window. If it changed the
                ' database, all tabs are closed and setDatabase(False) reopens everything,
                ' including the default search. The clearAll result is not checked on that path.
                Case "SET"
                    Dim screenSettings As New ScreenSettings
                    screenSettings.WindowStartupLocation = WindowStartupLocation.CenterOwner
                    screenSettings.Owner = Me
                    screenSettings.ShowDialog()
                    If screenSettings.CtrlSet.DataBaseChanged Then
                        ColTabItems.clearAll(True)
                        setDatabase(False, "")
                    End If
                    IconVisibility()
                    InitStartSettings(True)
                Case "USER"
                    AdminUsers()
                    Refresh.AllRefresh()
                Case "PRIV"
                    PrivacyReport()
                Case "INOP"
                    InternetOptions()
                Case "CAT"
                    AddUserControl(EnmEditType.Groups, "Categories", "cat")
                Case "NEW"
                    newdatabase()
                ' Clearing LastUser first sends setDatabase down the first-administrator branch
                ' for the newly opened file instead of trying a user ID from the previous
                ' database.
                Case "LOAD"
                    options.LastUser = ""
                    Opendatabase()
                Case "ABOUT"
                    AddToTabUrl("http://www.softwarehome.example/?GO=ABOUT", "About Bluefield Software")
                ' FTPC uploads all contacts and FTP uploads the favorites; after a successful
                ' upload the user may open the two addresses the upload dialog returns, each in a
                ' new tab.
                Case "FTPC"
                    Dim u As New upload
                    u.Uploadtype = UploadType.AllContacts
                    u.setView(1)
                    u.Owner = Me
                    u.ShowDialog()
                    If u.uploadok Then
                        If clsMessageBox.MessageBoxYesNo("Do you want to see your cloud site with a link in the Albatross Browser and on the softwarehome.example website?", "Check site", Window.GetWindow(Me)) Then
                            AddToTabUrl(u.HyperlinkName, options.NameDatabase)
                            AddToTabUrl(u.HyperlinkNameAPTools, "")
                        End If
                    End If
                Case "FTP"
                    Dim u As New upload
                    u.Uploadtype = UploadType.favorites
                    u.Owner = Me
                    u.ShowDialog()
                    If u.uploadok Then
                        If clsMessageBox.MessageBoxYesNo("Do you want to see your cloud site with a link in the Albatross Browser and on the softwarehome.example website?", "Check site", Window.GetWindow(Me)) Then
                            AddToTabUrl(u.HyperlinkName, options.NameDatabase)
                            AddToTabUrl(u.HyperlinkNameAPTools, "")
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs only when every tab has closed; cancelling the file dialog leaves the current database
    ''' open. Declared without a return type and never returns a value, so callers get Nothing.
    ''' </summary>
    Public Function Opendatabase()
        If ColTabItems.clearAll(True) Then
            If Dialog.OpenFileDialog("Alb", "Albatross Database", options.MapDocuments) Then
                options.Database = Dialog.FileName
                setDatabase(False)
            End If
        End If
    End Function

    ''' <summary>
    ''' The folder of the running assembly, passed through plusbar; callers append file names such
    ''' as new.alb and Clouds.png straight to the result.
    ''' </summary>
    Public Function GetMapExecutable() As String
        Dim sPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
        sPath = System.IO.Path.GetDirectoryName(sPath)
        sPath = CommonFunctions.plusbar(sPath)
        Return sPath
    End Function

    ''' <summary>
    ''' Tabs must close first, and LastUser is cleared so the new file logs on its first
    ''' administrator. The copy of new.alb becomes the database, and its file name without extension
    ''' becomes the display name: a file saved as Family.alb is shown as Family. Errors from copying
    ''' or opening are shown in a message box.
    ''' </summary>
    Public Function newdatabase()
        If ColTabItems.clearAll(True) Then
            If Dialog.saveFileDialog("Alb", "Albatross Database", options.MapDocuments) Then
                Dim MapExe As String = GetMapExecutable()
                Try
                    options.LastUser = ""
                    FileCopy((CommonFunctions.plusbar(MapExe) & "new.alb"), Dialog.FileName)
                    options.Database = Dialog.FileName
                    setDatabase(False, System.IO.Path.GetFileNameWithoutExtension(Dialog.FileName))
                Catch ex As Exception
                    NorviTia.clsMessageBox.MessageBoxOK(ex.Message, "Error", Me)
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Only the first administrator group returned is searched. If that group has no users,
    ''' Guid.Empty comes back even when another administrator group has some.
    ''' </summary>
    Public Function logonGetFirstAdministrator() As System.Guid
        Dim u As New Crm.ClsUsers
        Dim ug As New Crm.ClsUserGroups

        Dim v As DataView = ug.GetListUserGroups("Administrator = True")
        If v.Count > 0 Then
            v = u.GetListUsers("Users.UserGroupID = '" & v.Item(0).Item("UserGroupId").ToString & "'")
            If v.Count > 0 Then
                If u.Fetch(v.Item(0).Item("UserId")) Then
                    Return u.UserID
                End If
            End If
            Return Guid.Empty
        End If
        Return Guid.Empty
    End Function

    'This function ask the user to logon
    Public Function logon(ByVal StrUserID As String) As Boolean
        ' An empty ID stays Guid.Empty, and only with options.SimpleUserSwitch is the picker
        ' shown; cancelling it returns False. The user must then pass the password check and every
        ' tab must close before setUser switches the user. If the tabs refuse, the user is told
        ' and False is returned.
        Dim UserID As System.Guid = Guid.Empty
        If StrUserID <> "" Then
            UserID = New Guid(StrUserID)
        End If
        If UserID = Guid.Empty And options.SimpleUserSwitch Then
            UserID = logonSimple()
            If UserID = Guid.Empty Then
                Return False
            End If
        End If
        ' LogonAskPassword may replace UserID with the one matching the logon typed in the dialog.
        If LogonUserNeedsPasword(UserID) Then
            If LogonAskPassword(UserID) = False Then
                Return False
            End If
        End If
        ' Tabs are closed before the switch so that no tab stays open under the previous user's
        ' rights.
        If ColTabItems.clearAll(True) Then
            setUser(UserID)
            Return True
        Else
            NorviTia.clsMessageBox.MessageBoxOK("You must first close all tabs before you can logon to a different user", "Albatross Clouds", Me)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Saves the side panel width, then returns whether all tabs closed. Both closeApp and the
    ''' window's Closing handler end the process only on True.
    ''' </summary>
    Public Function closeApplication() As Boolean
        Try
            options.PanelWidth = MenuWidth.Value
        Catch

        End Try
        If ColTabItems.clearAll(True) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Both this and InternetOptions hand over to BrwModule and return without updating anything
    ''' here.
    ''' </summary>
    Public Sub PrivacyReport()
        BrwModule.ShowPrivacyReport()
    End Sub

    Public Sub clearAll()
        ColTabItems.clearAll(False)
    End Sub

    Public Sub InternetOptions()
        BrwModule.ShowInternetOptions()
    End Sub

    ''' <summary>
    ''' Opens or selects the single GroupsSecurity edit tab.
    ''' </summary>
    Public Sub AdminUsers()
        AddUserControl(EnmEditType.GroupsSecurity, "Admin Users", "user")
    End Sub

    ''' <summary>
    ''' Unlike the SET special page, this dialog is shown without an owner or centring and nothing
    ''' is refreshed afterwards.
    ''' </summary>
    Public Sub Settings()
        Dim screenSettings As New ScreenSettings
        screenSettings.ShowDialog()
    End Sub

    ''' <summary>
    ''' For the default favorite group, each entry of search page type has its search robot
    ''' rewritten to the Internet Explorer start page read from the current user's registry. The new
    ''' name is "Start " followed by LeftNormal of the domain and the rest of the domain in lower
    ''' case, so a domain Mysite gives a tail of "ysite". Entries stay unchanged when the registry
    ''' value is empty, and any error is swallowed.
    ''' </summary>
    Public Sub DefaultSearchSetHomePage()
        Try
            Dim m As New Crm.ClsMultipleLink
            Dim MultipleLinkID As System.Guid = m.GetDefaultID
            If MultipleLinkID <> Guid.Empty Then
                Dim m2 As New Crm.ClsMultipleLink
                If m2.Fetch(MultipleLinkID) Then
                    Dim sSql As String = ""
                    sSql = sSql + "SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" + MultipleLinkID.ToString + "' " _
                        + "Order by Sequence"
                    Dim vi As DataView = Crm.ClsGlobal.Query(sSql)
                    For i As Integer = 0 To vi.Count - 1
                        Dim f As New Crm.ClsMultipleLink_To_Link
                        If f.Fetch(vi(i)("MultipleToLinkID")) Then
                            If f.TypeLinkId = TypeControl.SearchPage Then
                                Dim s As New Crm.ClsSearchRobots
                                If s.Fetch(f.ReferenceID) Then
                                    Dim strHome As String = ""
                                    ' The empty string passed as the default means a missing
                                    ' registry value leaves the robot untouched.
                                    strHome = ClsRegistry.RegValue(Microsoft.Win32.RegistryHive.CurrentUser, "Software\Microsoft\Internet Explorer\Main", "Start Page", "")
                                    If strHome <> "" Then
                                        Dim c As New CommonLib.ClsUrl(strHome, "")
                                        ' Mid(..., 2) takes everything after the first character
                                        ' of the domain.
                                        s.Name = "Start " & CommonLib.CommonFunctions.LeftNormal(c.DomainNameNaked, 1) & Mid(c.DomainNameNaked, 2).ToLower
                                        If SearchStandaard(c.DomainNameNaked) Then
                                            s.OpenLinksNewScreen = True
                                        Else
                                            s.OpenLinksNewScreen = False
                                        End If
                                        s.Description = "Start Page Url"
                                        s.Url = strHome
                                        s.Update()
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Function SearchStandaard(ByVal url As String) As Boolean
        Dim sStandaard As New List(Of String)
        sStandaard.Add("Google")
        sStandaard.Add("Yahoo")
        sStandaard.Add("bing")
        sStandaard.Add("Symbaloo")
        sStandaard.Add("cuil")
        sStandaard.Add("altavista")
        sStandaard.Add("ask")
        sStandaard.Add("lycos")
        sStandaard.Add("lycos")
        sStandaard.Add("mama")
        For i As Integer = 0 To sStandaard.Count - 1
            ' InStr returns 0 when not found, and 0 converts to False in the If.
            If InStr(1, url.ToUpper, sStandaard(i).ToUpper) Then
                Return True
            End If
        Next

    End Function

    ''' <summary>
    ''' Does nothing when no favorite group is marked as default.
    ''' </summary>
    Public Sub OpenDefaultSearch()
        Dim m As New Crm.ClsMultipleLink
        Dim MultipleLinkID As System.Guid = m.GetDefaultID
        If MultipleLinkID <> Guid.Empty Then
            openMultipleLinkSelection(MultipleLinkID)
        End If
    End Sub

    ''' <summary>
    ''' Open tabs are matched by the group's name, not by an address, and RemoveTabs is applied only
    ''' when no such tab exists. The control loads its search group before the tab is added.
    ''' setPriority is not called here; the SelectionChanged handler runs it when the selection
    ''' moves. It declares an Integer result but never sets one, so callers get 0.
    ''' </summary>
    Public Function openMultipleSearchSelection(ByVal MultipeSearchID As Guid) As Integer
        Dim m As New Crm.ClsMultipleSearch
        If m.Fetch(MultipeSearchID) Then
            Dim l As Integer = ColTabItems.getLoadIndex(m.Name, TypeControl.SearchPageMultiSeach)
            If l >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = l
            Else
                ' clearAll(False) runs before the new tab is built, so the new tab is the only one
                ' added afterwards.
                If m.RemoveTabs Then
                    ColTabItems.clearAll(False)
                End If
                Dim t As New TabItem
                t.MultipeSearch.searchPlusID = m.MultipeSearchID
                t.MultipeSearch.LoadMultipleSeach()
                t.MultipeSearch.Load()
                t.ControlType = TypeControl.SearchPageMultiSeach
                t.Caption = m.Name
                ColTabItems.AddAndLoad(t)
                ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1

                ' Focus is requested after the tab is selected, as its text box cannot take focus
                ' before the tab is shown.
                t.MultipeSearch.TxtSearch.Focus()
                t.MultipeSearch.TxtSearch.Focus()

            End If
        End If
    End Function

    ''' <summary>
    ''' The tab area is shown before the cloud opens, in case only the placeholder was visible. The
    ''' new tab is selected only when AddCloudsToTab reports a new one, and the function never sets
    ''' its Boolean result, so it returns False.
    ''' </summary>
    Public Function openCloudsSelection(ByVal CloudID As Guid) As Boolean
        Makevisible()
        If AddCloudsToTab(CloudID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Function

    ''' <summary>
    ''' GetMixType tells which kind the ID belongs to, and the matching open method is called. A
    ''' type not listed in the Select Case, such as contacts, opens nothing.
    ''' </summary>
    Public Sub openMixSelection(ByVal MixID As Guid)
        Dim m As New Crm.ClsMix
        Select Case m.GetMixType(MixID)
            Case Crm.TypeControl.favorites
                openFavoritesSelection(MixID)
            Case Crm.TypeControl.Cloud
                openCloudsSelection(MixID)
            Case Crm.TypeControl.Map
                openMapSelection(MixID)
            Case Crm.TypeControl.multipleLink
                openMultipleLinkSelection(MixID)
            Case Crm.TypeControl.SearchPageMultiSeach
                openMultipleSearchSelection(MixID)
            Case Crm.TypeControl.RSSFeed
                openRssFeedSelection(MixID)
            Case Crm.TypeControl.SearchPage
                openSearchRobotsSelection(MixID)
            Case Crm.TypeControl.windowsProgram
                openWindowsProgramSelection(MixID)
            Case Crm.TypeControl.PageSpecial
                openPageSpecialSelection(MixID)
        End Select
    End Sub


    ''' <summary>
    ''' AddToTabLink returns True only for a new browser tab, so reused tabs, default browser links
    ''' and the overview path are not selected again here.
    ''' </summary>
    Public Sub openFavoritesSelection(ByVal FavoriteID As System.Guid)
        If AddToTabLink(FavoriteID) Then
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
        End If
    End Sub
    ''' <summary>
    ''' A file name starting with "$" skips the existence check and has the "$" stripped before
    ''' launch, so "$notepad" starts "notepad" through the shell. Otherwise a missing file leads to
    ''' the installer when it exists locally, to a download tab when it is a web address, or to a
    ''' "not found" message when there is no installation file. Every launch uses shell execute with
    ''' the record's arguments, verb and working folder, and a failure is shown with its message.
    ''' </summary>
    Public Sub openWindowsProgramSelection(ByVal WindowsProgramID As Guid)
        Dim m As New Crm.ClsWindowsProgram
        If m.Fetch(WindowsProgramID) Then
            Try
                Dim proc As New Process
                proc.StartInfo.UseShellExecute = True
                ' The two tests together mean: the file does not exist and the name is not marked
                ' with "$".
                If System.IO.File.Exists(m.FileName) = False And Strings.Left(m.FileName, 1) <> "$" Then
                    If m.InstallationFile <> "" Then
                        If System.IO.File.Exists(m.InstallationFile) Then
                            If (MsgBox("The Program is not installated on your computer. Do you want to install it now?", vbYesNo)) = vbYes Then
                                CopyInstallationKey(m.InstallationKey)
                                proc.StartInfo.FileName = m.InstallationFile
                                proc.Start()
                            End If
                        Else
                            Dim u As New CommonLib.ClsUrl(m.InstallationFile, options.Mapicons)
                            If u.isURl Then
                                If clsMessageBox.MessageBoxYesNo("The Program is not installated on your computer. Do you want to go to the download page now?", "Installation", Me) Then
                                    CopyInstallationKey(m.InstallationKey)
                                    Dim oTab As New TabItem
                                    oTab.ControlType = TypeControl.WebBrowser
                                    oTab.Browser.UrlStart = m.InstallationFile
                                    ColTabItems.AddAndLoad(oTab)
                                    ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
                                    setPriority(ColTabItems.Count - 1)
                                End If
                            End If
                        End If
                    Else
                        clsMessageBox.MessageBoxOK("File " & m.FileName & " not found", "Albatross Clouds", Me)
                    End If
                Else
                    ' Removing the "$" leaves the rest for the shell to resolve, for example a
                    ' program on the search path or a registered document type.
                    If Strings.Left(m.FileName, 1) = "$" Then
                        m.FileName = Mid(m.FileName, 2)
                    End If
                    proc.StartInfo.Arguments = m.Arguments
                    proc.StartInfo.Verb = m.Action
                    proc.StartInfo.FileName = m.FileName
                    proc.StartInfo.WorkingDirectory = m.StartUpMap
                    proc.Start()
                End If
            Catch ex As Exception
                clsMessageBox.MessageBoxOK("Error start program: " & ex.Message, "Error start ", Me)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The user is told first and the key is copied afterwards; an empty key does neither. Declared
    ''' without a return type, so it returns Nothing.
    ''' </summary>
    Public Function CopyInstallationKey(ByVal key As String)
        If key <> "" Then
            clsMessageBox.MessageBoxOK("The installation key is copied to the clipboard", "Installation", Me)
            Clipboard.SetData(DataFormats.Text, key)
        End If
    End Function

    ''' <summary>
    ''' Entries are read in Sequence order and each is opened through the method of its type; types
    ''' not listed, such as programs and contacts, are skipped. After the first entry,
    ''' lastActivatedTab is remembered and selected at the end, so a group of three favorites opens
    ''' three tabs with the first one in front. Any error stops the loop silently.
    ''' </summary>
    Public Sub openMultipleLinkSelection(ByVal MutipleLinkID As Guid)
        Try
            Dim m As New Crm.ClsMultipleLink
            If m.Fetch(MutipleLinkID) Then
                ' Clearing happens before any member opens, so the group's tabs replace the
                ' existing ones instead of adding to them.
                If m.RemoveTabs Then
                    ColTabItems.clearAll(False)
                End If
                Dim sSql As String = ""
                sSql = sSql + "SELECT *  From  MultipleLink_To_Link  where MultipleLinkID ='" + MutipleLinkID.ToString + "' " _
                    + "Order by Sequence"
                Dim vi As DataView = Crm.ClsGlobal.Query(sSql)
                Dim NewTabIndex As Integer
                Dim k As Boolean
                For i As Integer = 0 To vi.Count - 1
                    Dim f As New Crm.ClsMultipleLink_To_Link
                    If f.Fetch(vi(i)("MultipleToLinkID")) Then
                        Select Case f.TypeFavorite
                            Case TypeControl.SearchPageMultiSeach
                                openMultipleSearchSelection(f.ReferenceID)
                            Case TypeControl.favorites
                                openFavoritesSelection(f.ReferenceID)
                            Case TypeControl.RSSFeed
                                openRssFeedSelection(f.ReferenceID)
                            Case TypeControl.SearchPage
                                k = openSearchRobotsSelection(f.ReferenceID)
                            Case TypeControl.Map
                                k = openMapSelection(f.ReferenceID)
                            Case TypeControl.Cloud
                                k = AddCloudsToTab(f.ReferenceID)
                        End Select
                        ' Only the first row sets NewTabIndex; if that row fails to fetch, the
                        ' index stays 0 and the first tab in the control is selected at the end.
                        If i = 0 Then
                            NewTabIndex = ColTabItems.lastActivatedTab
                        End If
                    End If
                Next
                ' Skipped when nothing opened, since an index into an empty tab control would be
                ' meaningless.
                If ColTabItems.Count > 0 Then
                    ColTabItems.BasicTabControl.SelectedIndex = NewTabIndex
                    setPriority(NewTabIndex)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A news tab already showing the feed's address is selected and False is returned. A new tab
    ''' gets a Newscontrol2 that shares the tab's UniqueIdentifier and the feed's refresh settings.
    ''' With options.PreOpen off, the news screen loads here; with it on, it is not loaded here. The
    ''' tab is not selected here; openRssFeedSelection does that.
    ''' </summary>
    Public Function AddToTabNews(ByVal RssFeedID As Guid) As Boolean
        Dim r As New Crm.ClsRssFeed
        If r.Fetch(RssFeedID) Then
            Dim j As Integer = ColTabItems.getLoadIndex(r.Url, TypeControl.NewsPage)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            End If

            Dim t As New TabItem
            t.NewsPage = New Newscontrol2
            t.NewsPage.UniqueIdentifier = t.UniqueIdentifier

            t.ControlType = TypeControl.NewsPage
            t.NewsPage.RssFeedID = RssFeedID
            t.NewsPage.Url = r.Url
            t.NewsPage.RefreshNews = r.Refresh
            t.NewsPage.RefreshSeconds = r.RefreshSeconds
            t.NewsPage.AutoLoadStart = r.RefreshByOpen
            t.Browser.Behavior.NeverCloseAuto = r.NeverClose
            t.Caption = r.Name
            ColTabItems.AddAndLoad(t)

            ' With PreOpen off the timer never runs jobs, so the screen has to be loaded here.
            If options.PreOpen = False Then t.NewsPage.loadScreen()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Selects the last tab only when a new one was added; a reused tab was already selected inside
    ''' AddToTabNews.
    ''' </summary>
    Public Sub openRssFeedSelection(ByVal RssFeedID As Guid)
        If AddToTabNews(RssFeedID) = False Then
            Return
        End If

        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.BasicTabControl.Items.Count - 1
        setPriority(ColTabItems.Count - 1)
    End Sub

    ''' <summary>
    ''' Shows the tab control in place of the placeholder before a tab is added, as AllClosed hid it
    ''' when the last tab closed.
    ''' </summary>
    Public Sub Makevisible()
        stpBox.Visibility = System.Windows.Visibility.Hidden
        TblBasic.Visibility = System.Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' Returns True only for a new tab and never selects it; callers do that. A record set to use
    ''' the default browser is opened outside the window and returns False so that callers select
    ''' nothing.
    ''' </summary>
    Public Function AddCloudsToTab(ByVal RobotID As Guid) As Boolean
        Dim r As New Crm.ClsClouds
        If r.Fetch(RobotID) Then
            ' The default-browser check comes before the open-tab check, so such a cloud never
            ' reuses or creates a tab.
            If r.DefaultBrowser Then
                CommonFunctions.NavigateTo(r.Url)
                Return False
            End If
            Dim j As Integer = ColTabItems.getLoadIndex(r.Url, TypeControl.WebBrowser)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            End If

            Dim t As New TabItem
            t.ControlType = TypeControl.WebBrowser
            t.Browser.UrlStart = r.Url
            t.Browser.Logon.LogonHTMLFiekd = r.LogonHTMLFiekd
            t.Browser.Logon.PasswordHTMLFiekd = r.PasswordHTMLFiekd
            ' getLogon turns the stored logon, password, name and hint into the values given to
            ' the tab's automatic logon.
            Dim g As New getLogon(r.Logon, r.PassWord, r.Name, r.Hint)
            t.Browser.Logon.LogonID = g.Logon
            t.Browser.Logon.LogonPassWord = g.PassWrd
            t.Browser.Logon.LogonPassHint = g.Hint
            t.Browser.Logon.ShowLogonBox = r.ShowLogonScreen
            t.Browser.Logon.AccountName = r.Name
            t.Browser.Behavior.HideNavigationBar = r.NavigationHide
            t.Browser.Behavior.ConfirmationBeforeClose = r.ConfirmationBeforeClose
            t.Caption = r.Name
            t.Browser.GuidBase = r.CloudID
            t.Browser.Behavior.NeverCloseAuto = r.NeverClose
            t.Browser.Behavior.Blockpopup = r.PopupBlocker
            t.Browser.Behavior.PopupInNewTab = r.PopupInNewTab
            t.Browser.Behavior.SecuredConnection = r.SecuredConnection
            ColTabItems.AddAndLoad(t)

            Return True

        End If
        Return False
    End Function
    ''' <summary>
    ''' Always adds a new tab with a fresh GUID, without looking for one already showing the
    ''' address, then selects it and returns True. Round-tripping Guid.NewGuid through ToString and
    ''' New Guid gives back the same value.
    ''' </summary>
    Public Function AddToTabUrl(ByVal Url As String, ByVal caption As String) As Boolean
        Dim t As New TabItem
        t.ControlType = TypeControl.WebBrowser
        t.Browser.UrlStart = Url
        t.Browser.Behavior.HideNavigationBar = False
        t.Browser.Behavior.ConfirmationBeforeClose = False
        t.Caption = ""
        t.Browser.GuidBase = New Guid(Guid.NewGuid.ToString)
        t.Browser.Behavior.NeverCloseAuto = False
        t.Browser.Behavior.PopupInNewTab = True
        t.Browser.Behavior.Blockpopup = False
        ColTabItems.AddAndLoad(t)


        ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
        setPriority(ColTabItems.Count - 1)
        Return True

    End Function

    ''' <summary>
    ''' An already open tab for the contact is selected and False is returned, unless
    ''' Refresh.Refresh_ContactDetail is set; then the flag is cleared and a new tab is built so the
    ''' changed details show. A contact with no detail rows, no cloud website and no start page gets
    ''' a message and no tab.
    ''' </summary>
    Public Function AddToTabContact(ByVal ContactID As System.Guid) As Boolean
        Makevisible()
        ' The flag is read once per call and cleared here, so only the first contact opened after
        ' a change skips the open-tab check.
        If Refresh.Refresh_ContactDetail = False Then
            Dim j As Integer = ColTabItems.getLoadContact(ContactID.ToString)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            End If
        Else
            Refresh.Refresh_ContactDetail = False
        End If
        Dim c As New Crm.ClsContacts
        If c.Fetch(ContactID) Then
            Dim vi As DataView = Crm.ClsGlobal.Query("Select Top 1 * from ContactDetail where contactID = '" & c.ContactID.ToString & "'")
            Dim ShowEnterScreenEmpty As Boolean
            If vi.Count = 0 Then
                ShowEnterScreenEmpty = True
            End If
            ' Only a contact with no detail rows and neither address is refused; any one of the
            ' three lets a tab open.
            If ShowEnterScreenEmpty AndAlso c.CloudWebSite = "" And c.Startpage = "" Then
                NorviTia.clsMessageBox.MessageBoxOK(c.Name & " has no contact details. Add first some links, mail, phone...or a tel domain", "No Details", Me)
                Return False
            Else
                Dim t As New TabItem
                t.ControlType = TypeControl.WebBrowser
                If ShowEnterScreenEmpty = False Then
                    t.Browser.ShowContactID(ContactID)
                End If
                Dim strStartUp As String = ""
                ' The start page wins; otherwise the cloud website is used only when there are no
                ' detail rows, and the fixed default page is the fallback. A contact with detail
                ' rows and only a cloud website therefore opens the default page with its details
                ' shown through ShowContactID.
                If c.Startpage <> "" Then
                    strStartUp = c.Startpage
                Else
                    If c.CloudWebSite <> "" Then
                        If ShowEnterScreenEmpty Then
                            strStartUp = c.CloudWebSite
                        End If
                    End If
                    If strStartUp = "" Then
                        strStartUp = "HTTP://WWW.SOFTWAREHOME.EXAMPLE/cwdefault.html"
                    End If
                End If
                t.Browser.UrlStart = strStartUp
                t.Browser.ContactPage = True
                If ShowEnterScreenEmpty = False Then
                    t.Browser.ShowContactID(ContactID)
                Else
                    t.Browser.ContactIDLoaded = c.ContactID.ToString
                End If
                t.Caption = c.Name
                t.Browser.GuidBase = ContactID
                t.Browser.Behavior.NeverCloseAuto = False
                t.Browser.Behavior.PopupInNewTab = True
                t.Browser.Behavior.Blockpopup = False
                t.Browser.Behavior.SecuredConnection = True
                ColTabItems.AddAndLoad(t)

                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps one edit tab per EnmEditType: getEditScreen returns -1 when none is open, and then a
    ''' new tab captioned "Edit " plus the title is added and selected, returning True. The reuse
    ''' path only selects the tab and returns the Boolean default, False.
    ''' </summary>
    Public Function AddUserControl(ByVal Type As EnmEditType, ByVal Title As String, ByVal Icon As String) As Boolean
        Dim k As Integer = ColTabItems.getEditScreen(Type)
        If k <> -1 Then
            ColTabItems.BasicTabControl.SelectedIndex = k
        Else
            Dim t As New TabItem
            t.ControlType = TypeControl.EditControl
            t.EditType = Type
            t.Caption = "Edit " & Title
            t.EditIcon = Icon
            ColTabItems.AddAndLoad(t)
            ColTabItems.BasicTabControl.SelectedIndex = ColTabItems.Count - 1
            setPriority(ColTabItems.Count - 1)
            Return True
        End If
    End Function

    ''' <summary>
    ''' EvaluateUrlString returning True means the address was handled elsewhere, and no tab opens.
    ''' Otherwise the tab area is shown, default-browser favorites open outside, and an open tab
    ''' with the same address is reused. An address starting with $OVERVIEW in any case opens the
    ''' overview tab and falls through to False, so callers do not select again.
    ''' </summary>
    Public Function AddToTabLink(ByVal FavoriteID As Guid) As Boolean
        Dim f As New Crm.ClsFavorites()
        If f.Fetch(FavoriteID) Then
            ' This check comes before Makevisible, so a handled address leaves the placeholder as
            ' it was.
            If GlobalInternet.EvaluateUrlString(f.Url, f.Description) Then
                Return False
            End If
            Makevisible()
            If f.DefaultBrowser Then
                CommonFunctions.NavigateTo(f.Url)
                Return False
            End If
            Dim j As Integer = ColTabItems.getLoadIndex(f.Url, TypeControl.WebBrowser)
            If j >= 0 Then
                ColTabItems.BasicTabControl.SelectedIndex = j
                Return False
            End If

            Dim t As New TabItem
            ' StartsWith runs on the upper-cased address, so $overview and $Overview match as
            ' well.
            If f.Url.ToUpper.StartsWith("$OVERVIEW") Then
                openTabsOverview()
            Else
                t.ControlType = TypeControl.WebBrowser
                t.Browser.UrlStart = f.Url
                t.Browser.Logon.LogonHTMLFiekd = f.LogonHTMLFiekd
                t.Browser.Logon.PasswordHTMLFiekd = f.PasswordHTMLFiekd
                Dim g As New getLogon(f.Logon, f.PassWord, f.Name, f.Hint)
                t.Browser.Logon.LogonID = g.Logon
                t.Browser.Logon.LogonPassWord = g.PassWrd
                t.Browser.Logon.LogonPassHint = g.Hint
                t.Browser.Logon.ShowLogonBox = f.ShowLogonScreen
                t.Browser.Logon.AccountName = f.Name
                t.Browser.Behavior.HideNavigationBar = f.NavigationHide
                t.Browser.Behavior.ConfirmationBeforeClose = f.ConfirmationBeforeClose
                t.Caption = f.Name
                t.Browser.GuidBase = f.FavoriteID
                t.Browser.Behavior.NeverCloseAuto = f.NeverClose
                t.Browser.Behavior.PopupInNewTab = f.PopupInNewTab
                t.Browser.Behavior.Blockpopup = f.PopupBlocker
                t.Browser.Behavior.SecuredConnection = f.SecuredConnection
                ColTabItems.AddAndLoad(t)
                Return True
            End If
        Else
            Return False
        End If
    End Function

    'Imports the Internet Explorer favorites as favorites and favorite groups
    Public Sub Loadfavorites()
        ' The Favorites folder and every folder below it each become a group named after the
        ' folder, reusing a group that already has that name. Each .url file becomes a favorite
        ' named after the file, unless a favorite with that name exists, which is then reused. The
        ' wait cursor and the final refresh apply even when an error ends the import early.
        Try
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to import the favorite links from the Microsoft Internet Explorer in Albatross?", "Albatross Clouds", Window.GetWindow(Me)) Then
                Me.Cursor = Cursors.Wait
                Dim g As New Crm.ClsGroups
                Dim f As New Crm.ClsFavorites

                'Find all links in all my favorites
                Dim strFavorites As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Favorites)
                Dim dir As New IO.DirectoryInfo(strFavorites)
                Dim Mappen As New List(Of String)
                Mappen.Add(strFavorites)
                ' AllDirectories walks the whole tree, and the root folder was added above, so
                ' links directly in Favorites are imported too.
                For Each fol As IO.DirectoryInfo In dir.GetDirectories("*.*", SearchOption.AllDirectories)
                    Mappen.Add(fol.FullName)
                Next
                For Each favor As String In Mappen
                    Dim strFavoritesFiles = My.Computer.FileSystem.GetFiles(favor, FileIO.SearchOption.SearchTopLevelOnly, "*.url")

                    ' Group names come from the last folder name only, so two folders with the
                    ' same name in different places share one group.
                    Dim GroupName As String = System.IO.Path.GetFileName(favor)
                    If g.ExistsGroupName(GroupName) = False Then
                        g.Clear()
                        g.GroupName = GroupName
                        g.AddNew()
                    Else
                        Dim vi As DataView = g.GetListGroups("GroupName ='" & GroupName.Replace("'", "''") & "'")
                        If vi.Count > 0 Then
                            g.Fetch(vi.Item(0).Item("GroupId"))
                        End If
                    End If
                    Dim TotalFavorites As Integer = 0
                    Dim FavoritesLink As New List(Of Guid)
                    For i As Integer = 0 To strFavoritesFiles.Count - 1
                        Dim FileName As String = ""
                        Try
                            FileName = Path.GetFileNameWithoutExtension(strFavoritesFiles(i))
                            ' Favorites are matched by name across the whole database, so a link
                            ' file whose name is already used keeps the existing favorite and its
                            ' address.
                            If f.ExistsName(FileName) = False Then
                                f.Clear()
                                f.GetDefaulValues()
                                f.Name = FileName
                                Dim Ini As New tlxIni(strFavoritesFiles(i))
                                ' The address comes from the URL key of the INTERNETSHORTCUT
                                ' section of the link file, with an empty string when it is
                                ' missing.
                                f.Url = Ini.GetString("INTERNETSHORTCUT", "URL", String.Empty)
                                f.UserID = user.UserID
                                f.GroupID = g.GroupID
                                f.AddNew()
                            Else
                                Dim vi As DataView = f.GetListFavorites("Name ='" & FileName.Replace("'", "''") & "'")
                                If vi.Count > 0 Then
                                    f.Fetch(vi.Item(0).Item("FavoriteID"))
                                End If
                            End If
                            FavoritesLink.Add(f.FavoriteID)
                            ' Only links that were added or found are counted and kept for the
                            ' group below.
                            TotalFavorites = TotalFavorites + 1
                        Catch ex As Exception
                            ' A file that fails to read or save is skipped: it is neither counted
                            ' nor linked into a group.
                            FileName = FileName
                        End Try
                    Next

                    'count number of links
                    If TotalFavorites < 7 And TotalFavorites > 1 Then
                        ' Reached only for folders holding 2 to 6 imported links: a folder with 4
                        ' links gets a favorite group, while folders with 1 or 7 get none. No
                        ' group is made when one with that name exists, and a new one removes
                        ' other tabs when opened.
                        Dim m As New Crm.ClsMultipleLink
                        Dim ml As New Crm.ClsMultipleLink_To_Link
                        If Not m.ExistsName(GroupName) Then
                            m.GetDefaulValues()
                            m.Name = GroupName
                            m.RemoveTabs = True
                            m.UserID = user.UserID
                            m.GroupID = g.GroupID

                            m.AddNew()
                            For i As Integer = 0 To FavoritesLink.Count - 1
                                ml.Clear()
                                ml.MultipleLinkID = m.MutipleLinkID
                                ml.ReferenceID = FavoritesLink.Item(i)
                                ml.TypeLinkId = 1  'favorite
                                ml.AddNew()
                            Next
                        End If
                    End If
                Next
                clsMessageBox.MessageBoxOK("The favorite links from the Microsoft Internet Explorer are imported in Albatross?", "Albatross Clouds", Me)
            End If
        Catch ex As Exception

        End Try
        ' Runs after the Try, so the cursor is restored and the panels are flagged for reload even
        ' when the import failed.
        Me.Cursor = Cursors.Arrow
        Refresh.AllRefresh()
    End Sub


    ''' <summary>
    ''' The start image is Clouds.png beside the program when options.ImageStart is empty, the
    ''' configured file when it exists, and otherwise a file of the same name in the database's
    ''' folder. For example, a missing D:\old\pic.png with the database in E:\data tries
    ''' E:\data\pic.png, then falls back to Clouds.png. Any error, such as a missing default image,
    ''' is swallowed and leaves the rest of the method undone.
    ''' </summary>
    Public Sub InitStartSettings(ByVal Start As Boolean)

        Try
            Dim imgStartImage As BitmapImage
            Dim File As String
            Dim MapExe As String = GetMapExecutable()
            ' An empty setting uses the default image without touching the file system.
            If options.ImageStart = "" Then
                File = MapExe & "Clouds.png"
            Else
                If System.IO.File.Exists(options.ImageStart) Then
                    File = options.ImageStart
                Else

                    ' Lets a database moved with its image find the picture beside it again.
                    Dim ImageCheck As String = CommonFunctions.plusbar(System.IO.Path.GetDirectoryName(options.Database)) & System.IO.Path.GetFileName(options.ImageStart)
                    If System.IO.File.Exists(ImageCheck) Then
                        File = ImageCheck
                    Else
                        File = MapExe & "Clouds.png"
                    End If
                End If
            End If
            ' UriKind.Absolute needs a full path, which every branch above produces.
            imgStartImage = New BitmapImage(New Uri(File, UriKind.Absolute))
            imgStart.Source = imgStartImage
            If options.NameDatabase <> "" Then
                Me.Title = options.NameDatabase
            End If

            TxtDatabase.Text = options.NameDatabase
            TxtUser.Text = user.UserName
            ' Start is True on every call shown here, so the welcome message is spoken whenever
            ' this runs.
            If Start Then
                speaker.Speak(options.WelcomeMessage)
            End If
            IconVisibility()


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The history icon follows options.HistoryKeep. With options.HideEmptyGroups set, each kind's
    ''' menu icon shows only when that kind has items, and the mix icon only when more than one kind
    ''' is visible. With the option off, those icons are all shown.
    ''' </summary>
    Public Sub IconVisibility()
        If options.HistoryKeep Then
            ImgmnuHistory.Visibility = System.Windows.Visibility.Visible
            StpmnuHistory.Visibility = System.Windows.Visibility.Visible
        Else
            ImgmnuHistory.Visibility = System.Windows.Visibility.Collapsed
            StpmnuHistory.Visibility = System.Windows.Visibility.Collapsed
        End If

        ' Counts the visible kinds; starting at 0 means a database with items of a single kind,
        ' say only favorites, ends at 1 and hides the mix icon.
        Dim VisibleGroups As Integer
        If options.HideEmptyGroups Then
            Dim c As New Crm.ClsContacts
            If c.HasItems = False Then
                StpMnu_Contacts.Visibility = System.Windows.Visibility.Collapsed
                ImgMnu_Contacts.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnu_Contacts.Visibility = System.Windows.Visibility.Visible
                ImgMnu_Contacts.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If


            Dim s As New Crm.ClsSearchRobots
            If s.HasItems = False Then
                StpMnuSearchPage.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuSearchPage.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuSearchPage.Visibility = System.Windows.Visibility.Visible
                ImgMnuSearchPage.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If


            Dim m As New Crm.ClsMultipleSearch
            If m.HasItems = False Then
                StpMnuMultipleSearch.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuMultipleSearch.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuMultipleSearch.Visibility = System.Windows.Visibility.Visible
                ImgMnuMultipleSearch.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim cl As New Crm.ClsClouds
            If cl.HasItems = False Then
                StpMnuClouds.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuClouds.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuClouds.Visibility = System.Windows.Visibility.Visible
                ImgMnuClouds.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim f As New Crm.ClsFavorites
            If f.HasItems = False Then
                StpMnuFavorite.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuFavorite.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuFavorite.Visibility = System.Windows.Visibility.Visible
                ImgMnuFavorite.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim ml As New Crm.ClsMultipleLink
            If ml.HasItems = False Then
                StpMnuFavoriteGroup.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuFavoriteGroup.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuFavoriteGroup.Visibility = System.Windows.Visibility.Visible
                ImgMnuFavoriteGroup.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim r As New Crm.ClsRssFeed
            If r.HasItems = False Then
                StpMnu_NewsPages.Visibility = System.Windows.Visibility.Collapsed
                ImgMnu_NewsPages.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnu_NewsPages.Visibility = System.Windows.Visibility.Visible
                ImgMnu_NewsPages.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim mp As New Crm.ClsMap
            If mp.HasItems = False Then
                StpMnuMap.Visibility = System.Windows.Visibility.Collapsed
                ImgMnuMap.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpMnuMap.Visibility = System.Windows.Visibility.Visible
                ImgMnuMap.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            Dim w As New Crm.ClsWindowsProgram
            If w.HasItems = False Then
                StpmnuProgram.Visibility = System.Windows.Visibility.Collapsed
                ImgmnuProgram.Visibility = System.Windows.Visibility.Collapsed
            Else
                StpmnuProgram.Visibility = System.Windows.Visibility.Visible
                ImgmnuProgram.Visibility = System.Windows.Visibility.Visible
                VisibleGroups = VisibleGroups + 1
            End If

            ' Mix needs at least two visible kinds, since with one kind it would list the same
            ' items as that kind's own panel.
            If VisibleGroups > 1 Then
                StpmnuMix.Visibility = System.Windows.Visibility.Visible
                ImgmnuMix.Visibility = System.Windows.Visibility.Visible
            Else
                StpmnuMix.Visibility = System.Windows.Visibility.Collapsed
                ImgmnuMix.Visibility = System.Windows.Visibility.Collapsed
            End If
        Else
            ' With the option off every kind is shown whether it has items or not; the contacts
            ' icons are left as they are.
            StpMnuSearchPage.Visibility = System.Windows.Visibility.Visible
            ImgMnuSearchPage.Visibility = System.Windows.Visibility.Visible
            StpMnuMultipleSearch.Visibility = System.Windows.Visibility.Visible
            ImgMnuMultipleSearch.Visibility = System.Windows.Visibility.Visible
            StpMnuClouds.Visibility = System.Windows.Visibility.Visible
            ImgMnuClouds.Visibility = System.Windows.Visibility.Visible
            StpMnuFavorite.Visibility = System.Windows.Visibility.Visible
            ImgMnuFavorite.Visibility = System.Windows.Visibility.Visible
            StpMnuFavoriteGroup.Visibility = System.Windows.Visibility.Visible
            ImgMnuFavoriteGroup.Visibility = System.Windows.Visibility.Visible
            StpMnu_NewsPages.Visibility = System.Windows.Visibility.Visible
            ImgMnu_NewsPages.Visibility = System.Windows.Visibility.Visible
            StpMnuMap.Visibility = System.Windows.Visibility.Visible
            ImgMnuMap.Visibility = System.Windows.Visibility.Visible
            StpmnuProgram.Visibility = System.Windows.Visibility.Visible
            ImgmnuProgram.Visibility = System.Windows.Visibility.Visible
            ImgmnuMix.Visibility = System.Windows.Visibility.Visible
            StpmnuMix.Visibility = System.Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Start runs here rather than in the constructor because the logon dialogs it may open take
    ''' this window as owner. The default search opens once here, as Start's call to setDatabase
    ''' passes True to skip it.
    ''' </summary>
    Private Sub Main_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Start()
        OpenDefaultSearch()
    End Sub

    Public Sub ImgScroll_MouseLeftButtonDown()

    End Sub
End Class
