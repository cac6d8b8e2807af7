' Implements a WPF control for picking a search-robot record in one of three layouts: an
' alphabetic list with a text search and a group filter combo, a tree grouped by group name, or a
' grid of image blocks. Load reads the saved layout from options.ViewSearchRobots and calls one of
' loadAlfabet, loadTreeview or loadBlocks; each of these calls setview, which shows the matching
' panel and writes the layout back to options. Selection is tracked per layout (list index, tree
' item Tag, or blockGuid), and GetSearchRobotsID turns whichever is active into an ID. The host
' learns of choices and requests through the ClickItem, ClickEdit and ClickClose events. Add,
' update and delete open ScrSearchRobotsDetail or a confirm box, then call Load to rebuild the
' current layout.
Imports System.Data
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Crm
Imports NorviTia
Partial Public Class CtrlSearchRobotsSelection

    ''' <summary>
    ''' Set while the control rebuilds its lists or resets the group combo, so
    ''' GrpItems_SelectionChanged does not run a second query in the middle of a load.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView bound to the alphabetic list; loadAlfabet, the text search, the alphabetic
    ''' button and the group filter each replace it with a freshly filtered view.
    ''' </summary>
    Private dvw As DataView

    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object: it supplies the list queries, PossibleToDo and deleteItem load the
    ''' current record into it, and it is handed to the detail form for add and update.
    ''' </summary>
    Public searchrobots As New ClsSearchRobots
    ''' <summary>
    ''' Extra DataView row-filter text that is joined with " and " to the name and group filters;
    ''' when empty, the list shows all rows the query returns.
    ''' </summary>
    Public ExtraFilter As String = ""

    Event ClickItem(ByVal SearchRobotsID As Guid)
    Event ClickEdit()
    Event ClickClose()
    Dim _ReturnOk As Boolean
    Dim _searchrobotsid As Guid = Guid.Empty
    ''' <summary>
    ''' ID of the block last clicked in the block layout; Guid.Empty means no block is selected.
    ''' loadAlfabet and loadTreeview clear it.
    ''' </summary>
    Dim blockGuid As Guid

    ''' <summary>
    ''' Hover handler for list item borders; the Border's Tag is expected to hold the robot's Guid.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim Iobj As New Border
        Iobj = CType(sender, Border)

        ShowToolTip(CType(Iobj.Tag, Guid))
    End Sub


    ''' <summary>
    ''' Fills the description panel for robot G. If the robot has a non-blank description, that text
    ''' is shown under its name. Otherwise the panel shows its group as "GroupName: Description", or
    ''' just the group name when the group has no description. If the group cannot be fetched, the
    ''' text is empty. If the robot itself cannot be fetched, the panel keeps its previous content.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        Dim OBIMSearchRobots As New ClsSearchRobots
        If OBIMSearchRobots.Fetch(G) = True Then
            If Trim(OBIMSearchRobots.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = OBIMSearchRobots.Name
                txtDescription.Text = OBIMSearchRobots.Description
            Else
                Dim Description As String = ""
                Dim OBJIMGroup As New ClsGroups
                If OBJIMGroup.Fetch(OBIMSearchRobots.GroupID) = True Then
                    If OBJIMGroup.Description <> "" Then
                        Description = OBJIMGroup.GroupName & ": " & OBJIMGroup.Description
                    Else
                        Description = OBJIMGroup.GroupName
                    End If

                End If
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = OBIMSearchRobots.Name
                txtDescription.Text = Description
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left mouse-up on the list confirms the current row through OkClick; other buttons do
    ''' nothing here.
    ''' </summary>
    Private Sub LstSearchRobots_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearchRobots.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstSearchRobots_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearchRobots.SelectionChanged

    End Sub

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Rebuilds the saved layout. A stored value of 0 gives the list, 1 the tree and 2 the blocks,
    ''' and any other value falls back to the list. It then shows or hides the edit controls by
    ''' administrator status and puts focus in the search box. _IsLoading stays true for the whole
    ''' rebuild, so the combo reset inside loadAlfabet does not trigger a filter query.
    ''' </summary>
    Sub Load()

        _IsLoading = True
        Select Case options.ViewSearchRobots
            Case 0
                'Alfabetic
                loadAlfabet()
            Case 1
                'Tree
                loadTreeview()
            Case 2
                'Blocks
                loadBlocks()
            Case Else
                loadAlfabet()
        End Select
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Hidden
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        If user.Administrator = False Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            SptExtendedEditHeader.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
        End If
        ' Keeps Tab from stopping on the list, so keyboard focus goes to the search box set just
        ' below.
        LstSearchRobots.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Called from the menus and the footer without _IsLoading set, so the combo reset below sets
    ''' it itself to keep the group filter handler from reloading the list.
    ''' </summary>
    Function loadAlfabet()
        ' Switching to the list drops any block selection, so GetSearchRobotsID and IsItemSelected
        ' cannot return a stale block ID later.
        blockGuid = Guid.Empty
        dvw = searchrobots.GetListSearchRobots(ExtraFilter)
        ' The initial list is ordered by Sequence; the text search, the alphabetic button and the
        ' group filter re-sort by Name.
        dvw.Sort = "Sequence"
        LstSearchRobots.DataContext = dvw
        GrpItems.Items.Clear()
        Dim DVGroups As DataView = searchrobots.GetGroupName
        ' The group combo appears only when there are two or more groups; with zero or one group a
        ' filter adds nothing, so it is collapsed. Index 0 is always the "Everything" entry added
        ' first, and GrpItems_SelectionChanged treats index 0 as "no group filter".
        If DVGroups.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For I As Integer = 0 To DVGroups.Count - 1
                GrpItems.Items.Add(DVGroups(I).Item("GroupName"))
            Next
            Dim wasLoading As Boolean = _IsLoading
            _IsLoading = True
            GrpItems.SelectedIndex = 0
            _IsLoading = wasLoading
            GrpItems.Visibility = Windows.Visibility.Visible
        Else
            GrpItems.Visibility = Windows.Visibility.Collapsed
        End If

        setview(viewLayout.Alfabet)

    End Function
    
    ''' <summary>
    ''' Returns True at once for administrators. Other users may edit or delete only a record they
    ''' own that is also marked private. Failing that, a message is shown and False is returned.
    ''' Note that this call loads the selected record into the shared searchrobots object.
    ''' </summary>
    Function PossibleToDo() As Boolean
        If user.Administrator = True Then Return True
        searchrobots.Fetch(GetSearchRobotsID)

        If searchrobots.UserID = user.UserID And searchrobots.PrivateItem = True Then
            Return True
        End If
        clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))
        Return False
    End Function

    Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    ''' <summary>
    ''' Reports whether the active layout has a real selection. In the tree, group header nodes have
    ''' no Tag, so only robot leaves count; a header or an empty tree falls through and returns the
    ''' default False.
    ''' </summary>
    Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
                Dim k As TreeViewItem = CType(TrvSearchRobots.SelectedItem, TreeViewItem)
                If k IsNot Nothing Then
                    If Not k.Tag = Nothing Then Return True
                End If
            Case viewLayout.Alfabet
                If LstSearchRobots.SelectedIndex <> -1 Then Return True
                Return False
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then Return True
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the ID selected in the active layout, or Guid.Empty (the default return value) when
    ''' nothing is selected. List rows are read from the bound DataRowView, tree leaves from their
    ''' Tag, and blocks from blockGuid.
    ''' </summary>
    Function GetSearchRobotsID() As Guid
        Dim drv As DataRowView
        Dim k As TreeViewItem
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstSearchRobots.SelectedIndex <> -1 Then
                    drv = CType(LstSearchRobots.SelectedItem, DataRowView)
                    Return New Guid(ClsGuid.ToGuid(CType(drv.Item("SearchRobotsID"), Guid)))
                End If
            Case viewLayout.Tree
                k = CType(TrvSearchRobots.SelectedItem, TreeViewItem)
                If k IsNot Nothing Then
                    If Not k.Tag = Nothing Then
                        GetSearchRobotsID = CType(k.Tag, Guid)
                    End If
                End If
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    GetSearchRobotsID = blockGuid
                End If
        End Select
    End Function

    ''' <summary>
    ''' Confirms the selection: it stores the ID in SearchRobotsID, raises ClickItem and sets
    ''' ReturnOk so the host can read the result afterwards.
    ''' </summary>
    Sub OkClick()
        If LstSearchRobots.SelectedIndex = -1 Then Return

        SearchRobotsID = GetSearchRobotsID()
        RaiseEvent ClickItem(SearchRobotsID)
        ReturnOk = True

    End Sub

    Public Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Public Property SearchRobotsID As Guid
        Get
            Return _searchrobotsid
        End Get
        Set(value As Guid)
            _searchrobotsid = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on every change to the search text. The text is matched anywhere in Name with a LIKE
    ''' filter, and ExtraFilter is added with "and". Single quotes are doubled so the filter
    ''' expression stays well formed; for example, O'Neil becomes Name like '%O''Neil%'.
    ''' </summary>
    Private Sub Alfabetsearch(txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = searchrobots.GetListSearchRobots("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = searchrobots.GetListSearchRobots("Name like '%" & safeTxt & "%'")
        End If
        dvw.Sort = "Name"
        LstSearchRobots.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Resets the list to all rows, sorted by name. _IsLoading is held true around the combo reset
    ''' to "Everything", so the group handler does not run the same query twice.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If

        dvw = searchrobots.GetListSearchRobots(ExtraFilter)
        dvw.Sort = "Name"
        LstSearchRobots.DataContext = dvw

        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub HpExtendededit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()

    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Filters the list by the chosen group unless a load is in progress. Index 0 ("Everything")
    ''' applies only ExtraFilter. Any other entry filters on GroupName, with its quotes doubled, and
    ''' adds ExtraFilter when it is set. Focus then goes back to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged


        If _IsLoading = False Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = searchrobots.GetListSearchRobots(ExtraFilter)
                dvw.Sort = "Name"
                LstSearchRobots.DataContext = dvw
            Else
                dvw = searchrobots.GetListSearchRobots(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"
                LstSearchRobots.DataContext = dvw
            End If


            setFocusText()
        End If

    End Sub

    Private Sub CtrlSearchRobotsSelection_Loaded(sender As System.Object, e As RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

    Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()

    End Sub
    ''' <summary>
    ''' Opens the detail form in add mode, with GroupID preset to the default group. The form
    ''' signals a save by setting its Tag to "OK". After a save, the control reloads and selects the
    ''' last row of the rebuilt list.
    ''' </summary>
    Sub AddNewITem()
        Dim form As New ScrSearchRobotsDetail
        Dim OBJIMGroup As New ClsGroups
        form.DefaulValues.Add("GroupID", OBJIMGroup.GetDefaultID)


        form.SearchRobots = searchrobots
        form.Owner = Window.GetWindow(Me)
        form.StatusAddNew()
        form.ShowDialog()
        If form.Tag = "OK" Then
            Load()
            LstSearchRobots.SelectedIndex = LstSearchRobots.Items.Count - 1
        End If

    End Sub
    Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Requires a selection and edit rights, then loads the record to show its name in the
    ''' confirmation. After a confirmed delete, the control reloads on success or shows the object's
    ''' error message on failure.
    ''' </summary>
    Sub deleteItem()

        If IsItemSelected() = False Then Return
        If PossibleToDo() = False Then Return
        searchrobots.Fetch(GetSearchRobotsID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & searchrobots.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then
            If False = searchrobots.Delete() Then
                MsgBox(searchrobots.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub
    Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' Opens the detail form in update mode for the selected record; the control reloads only if
    ''' the form's Tag comes back as "OK".
    ''' </summary>
    Sub UptdateItem()
        If IsItemSelected() = False Then Return
        If PossibleToDo() = False Then Return
        ' The index tells whether the alphabetic list had a selection, so the same robot can be
        ' reselected after Load rebuilds the list; outside the alphabetic view it is -1.
        Dim k As Integer = LstSearchRobots.SelectedIndex
        ' The ID is captured before the dialog opens, because Load rebuilds the list and the old
        ' selection is lost.
        Dim selId As Guid = GetSearchRobotsID()
        Dim form As New ScrSearchRobotsDetail
        form.SearchRobots = searchrobots
        form.StatusUpdate(GetSearchRobotsID)
        form.Owner = Window.GetWindow(Me)
        form.ShowDialog()

        If form.Tag = "OK" Then
            ' After reloading, the selection is cleared first and then set to the row whose
            ' SearchRobotsID matches the edited record. If no row matches, nothing is selected.
            Load()
            LstSearchRobots.SelectedIndex = -1
            If k <> -1 Then
                For Each drv As DataRowView In LstSearchRobots.Items
                    If CType(drv.Item("SearchRobotsID"), Guid) = selId Then
                        LstSearchRobots.SelectedItem = drv
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Keyboard shortcuts are Ctrl+U update, Ctrl+A add, Ctrl+D delete and Ctrl+L edit. The
    ''' Modifiers check is an exact match, so Ctrl+Shift+U, for example, does nothing.
    ''' </summary>
    Private Sub CtrlSearchRobotsSelection_PreviewKeyDown(sender As System.Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then UptdateItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then AddNewITem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then deleteItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then RaiseEvent ClickEdit()
    End Sub
    ''' <summary>
    ''' Enter in the search box confirms only when the filter leaves exactly one row; with zero or
    ''' several matches, nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstSearchRobots.Items.Count = 1 Then
            LstSearchRobots.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    ''' <summary>
    ''' The context menus for the list, tree and block layouts each offer the same three layout
    ''' switches and route to the same loaders.
    ''' </summary>
    Private Sub RmLayAlfabet_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmLayTree_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmLayIcon_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmLayIcon.Click
        loadBlocks()
    End Sub


    Private Sub RmTRLayAlfabet_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmTRLayTree_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmTRLayIcon_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRLayIcon.Click
        loadBlocks()
    End Sub


    Private Sub RmICOLayAlfabet_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmICOLayICOee_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmICOLayIcon_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOLayIcon.Click
        loadBlocks()
    End Sub

    ''' <summary>
    ''' Rebuilds the block grid from all robots, ordered by Sequence. Each block shows the image
    ''' named after the robot's ID in options.Mapicons, or the bundled search icon when that file
    ''' does not exist. Each block's click and hover events are wired to stpClicl and
    ''' BlockMouseEnter. The local dvw shadows the field, so the list's bound view is left alone.
    ''' </summary>
    Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)

        Dim dvw As DataView
        Dim defaultimg As String
        Dim theIMG As String
        Dim filterString As String = ""

        dvw = searchrobots.GetListSearchRobots("")
        defaultimg = "./Resources/search.png"
        StpBlocks.Children.Clear()
        dvw.Sort = "Sequence"

        For I = 0 To dvw.Count - 1

            theIMG = options.Mapicons & dvw(I).Item("SearchRobotsID").ToString & ".jpg"
            If System.IO.File.Exists(theIMG) = False Then
                theIMG = defaultimg
            End If
            Dim Mblock As New block
            Mblock.Margin = New Thickness(5)
            Mblock.Setimage(theIMG)
            Mblock.setText(dvw(I).Item("Name"))
            ' Description may be DBNull in the data, so the tooltip is set only when a value
            ' exists.
            If IsDBNull(dvw(I).Item("Description")) = False Then Mblock.setTOoltip(dvw(I).Item("Description"))
            Mblock.GuidITem = dvw(I).Item("SearchRobotsID")
            AddHandler Mblock.ClickOnBlock, AddressOf stpClicl
            AddHandler Mblock.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(Mblock)

        Next

    End Function
    ''' <summary>
    ''' Builds a two-level tree: a header node for each group with robots as its children. Group
    ''' header nodes get no Tag, and this is how the other methods tell them apart from robot
    ''' leaves.
    ''' </summary>
    Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)

        Dim dvw As DataView
        Dim prvgrp As String = "", chags1, defaultimg, defaultimg4, theimg As String
        dvw = searchrobots.GetListSearchRobots("")
        ' Sorting by group name keeps rows of the same group next to each other, so a single pass
        ' can start a new header node whenever the name changes. For example, rows in groups A, A,
        ' B produce two headers, with two leaves under A and one under B.
        dvw.Sort = "GroupsGroupName"
        TrvSearchRobots.Items.Clear()
        chags1 = "./Resources/search.png"
        defaultimg4 = "./Resources/search.png"

        Dim NewTree As TreeViewItem
        Dim NewTree1 As TreeViewItem
        Dim GroupName As String
        For I = 0 To dvw.Count - 1
            dvw.Sort = "GroupsGroupName"
            GroupName = ""
            If IsDBNull(dvw(I).Item("GroupsGroupName")) = False Then
                GroupName = dvw(I).Item("GroupsGroupName")

            Else
                ' Rows without a group are filed under an "Unknown" header.
                GroupName = "Unknown"

            End If

            If I = 0 Or (I > 0 And prvgrp <> GroupName) Then
                NewTree1 = New System.Windows.Controls.TreeViewItem
                Dim OnWerpAddsSP = New StackPanel
                OnWerpAddsSP.Orientation = Orientation.Horizontal
                NewTree1.Header = TreeviewHelp.getStackPanel(defaultimg4, GroupName)
                TrvSearchRobots.Items.Add(NewTree1)
                prvgrp = GroupName
            End If

            NewTree = New System.Windows.Controls.TreeViewItem
            AddHandler NewTree.MouseEnter, AddressOf treeitemMouseEnter
            theimg = options.Mapicons & dvw(I).Item("SearchRobotsID").ToString & ".jpg"
            If System.IO.File.Exists(theimg) = False Then
                theimg = chags1
            End If

            NewTree.Header = TreeviewHelp.getStackPanel(theimg, dvw(I).Item("Name"))
            ' The leaf's Tag holds the robot ID; GetSearchRobotsID, IsItemSelected, the hover
            ' handler and the selection handler all read it from here.
            NewTree.Tag = dvw(I).Item("SearchRobotsID")
            NewTree1.Items.Add(NewTree)
        Next

    End Function
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub


    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim blok As TreeViewItem = CType(sender, TreeViewItem)
        If blok IsNot Nothing Then If Not blok.Tag = Nothing Then ShowToolTip(CType(blok.Tag, Guid))
    End Sub


    ''' <summary>
    ''' A block click records the ID for later edit or delete, then reports it to the host through
    ''' ClickItem.
    ''' </summary>
    Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
    ''' <summary>
    ''' Shows the panel for the chosen layout and hides the others, sets SelectionView, and stores
    ''' the layout number (0, 1 or 2) in options, so the next Load opens the same layout.
    ''' </summary>
    Function setview(ByVal Tp As viewLayout)

        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstSearchRobots.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvSearchRobots.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet
                options.ViewSearchRobots = 0
            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstSearchRobots.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvSearchRobots.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewSearchRobots = 2
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstSearchRobots.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvSearchRobots.Visibility = Windows.Visibility.Visible
                options.ViewSearchRobots = 1
        End Select


    End Function

    ''' <summary>
    ''' In the tree, selecting a robot leaf reports it immediately through ClickItem; selecting a
    ''' group header raises nothing, because it has no Tag.
    ''' </summary>
    Private Sub TrvSearchRobots_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvSearchRobots.SelectedItemChanged
        Dim k As TreeViewItem = CType(TrvSearchRobots.SelectedItem, TreeViewItem)
        If k IsNot Nothing Then If Not k.Tag = Nothing Then RaiseEvent ClickItem(CType(k.Tag, Guid))

    End Sub

    Private Sub imgAlfabet_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()

    End Sub

    Private Sub imgIcon_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()
    End Sub

    Private Sub imgTree_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

    Private Sub RmAddNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub


    Private Sub RmTRAddNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmTRUpdate_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmTRDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRDelete.Click
        deleteItem()
    End Sub


    Private Sub RmICOAddNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOAddNew.Click
        AddNewITem()
    End Sub
   

    Private Sub Rmatagrid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmTRatagrid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmICOatagrid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub
    Private Sub RmIcohid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmICOHid.Click
        setHide()
    End Sub
    Private Sub RmTRhid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmTRHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each time a context menu opens or closes, its hide item's check mark is synced with
    ''' options.HidePanels. This keeps all three menus consistent after setHide changes the setting
    ''' from any one of them.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub


    Private Sub cmTR_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels = True Then
            RmTRHid.IsChecked = True
        Else
            RmTRHid.IsChecked = False
        End If
    End Sub
    Private Sub cmICO_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels = True Then
            RmICOHid.IsChecked = True
        Else
            RmICOHid.IsChecked = False
        End If
    End Sub


    ''' <summary>
    ''' Flips the shared HidePanels option; the menus read the new value the next time they become
    ''' visible.
    ''' </summary>
    Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If

    End Sub

    ''' <summary>
    ''' Clicking the corner image fully reloads the control in its current saved layout.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()

    End Sub

    ''' <summary>
    ''' The numeric values match the numbers stored in options.ViewSearchRobots: Alfabet 0, Tree 1,
    ''' Block 2.
    ''' </summary>
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
End Class
