' Lets the user pick a map record in one of three layouts: an alphabetical list with a search box
' and group filter, a tree grouped by group name, or image tiles. Each layout resolves the chosen
' record to a MapID Guid, which is handed to the host through the ClickItem event. The shared map
' object is used to list records, check ownership and supply the ScrMapDetail add and edit
' dialogs. The chosen layout is stored in options.ViewMap, so the next Load reopens it. The
' _IsLoading flag stops the group combo handler from querying again while the code changes the
' combo itself.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports NorviTia

Public Class CtrlMapSelection
#Region "Enums"
    ''' <summary>
    ''' The numeric values match options.ViewMap, which Load reads and setview writes.
    ''' </summary>
    Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

#End Region
#Region "Variables"
    ''' <summary>
    ''' Current layout; IsItemSelected and GetMapID use it to decide which control holds the
    ''' selection.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object used for listing, for the ownership and delete fetches, and by the
    ''' detail dialog; each Fetch overwrites its current record.
    ''' </summary>
    Public map As New Crm.ClsMap
    ''' <summary>
    ''' True while code fills or resets GrpItems, so GrpItems_SelectionChanged returns without
    ''' querying.
    ''' </summary>
    Dim _IsLoading As Boolean
    Dim dvw As DataView
    ''' <summary>
    ''' Row filter expression joined with " and " to the list, search and group queries; blank means
    ''' no extra filter. The tree and tile layouts do not use it.
    ''' </summary>
    Public ExtraFilter As String = ""
#End Region


    ''' <summary>
    ''' Expects a Border whose Tag holds the map Guid; the new Border is replaced at once by the
    ''' sender.
    ''' </summary>
    Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim i As Border = New Border
        i = sender
        ShowToolTip(i.Tag)
    End Sub
    ''' <summary>
    ''' Shows the map's own description when it is not blank. Otherwise it falls back to its group,
    ''' as "GroupName: Description", or just the group name when that description is empty. If the
    ''' map fetch fails, the panel is left unchanged.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        Dim m As New Crm.ClsMap
        If m.Fetch(G) = True Then
            If Trim(m.Description) <> "" Then
                ' Visibility 0 is Visible; 1 is Hidden (keeps its space) and 2 is Collapsed, here
                ' and below.
                stDescription.Visibility = 0
                txtTile.Text = m.Name
                txtDescription.Text = m.Description
            Else
                Dim ds As String = ""
                Dim gn As New Crm.ClsGroups
                If gn.Fetch(m.GroupID) = True Then
                    If gn.Description <> "" Then
                        ds = gn.GroupName & ": " & gn.Description
                    Else
                        ds = gn.GroupName
                    End If
                End If
                stDescription.Visibility = 0
                txtTile.Text = m.Name
                txtDescription.Text = ds
            End If

        End If


    End Sub
    ''' <summary>
    ''' A left-button release on the list confirms the selection at once, without a separate OK
    ''' button.
    ''' </summary>
    Private Sub LstMap_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMap.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then OkClick()
    End Sub
    Private Sub LstMap_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMap.SelectionChanged


    End Sub

    Sub New()
        MyBase.New()
        Me.InitializeComponent()

    End Sub
    ''' <summary>
    ''' Rebuilds the layout saved in options.ViewMap; any value other than 1 or 2 falls back to the
    ''' alphabetical list. Non-administrators get the edit icon and extended-edit strip hidden.
    ''' </summary>
    Sub Load()
        _IsLoading = True
        Select Case options.ViewMap
            Case 0
                loadAlfabet()
            Case 1
                loadTreeview()
            Case 2
                loadBlocks()
            Case Else
                loadAlfabet()
        End Select

        If user.Administrator = False Then
            imgEdit.Visibility = 1
        Else
            imgEdit.Visibility = 0

        End If

        If user.Administrator = False Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = 0
            SptExtendedEditHeader.Visibility = 0
            BrdExtendedEditFooter.Visibility = 0
        End If
        LstMap.IsTabStop = False
        setFocusText()
        ' loadAlfabet restores _IsLoading to the value it saw on entry, so the flag stays set
        ' until here.
        _IsLoading = False
    End Sub
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = 1
        SptExtendedEditHeader.Visibility = 1
        BrdExtendedEditFooter.Visibility = 1
    End Sub
    Function loadAlfabet()
        ' Clears any earlier tile choice so that it cannot count as a selection once the list
        ' layout is shown.
        blockGuid = System.Guid.Empty
        dvw = map.GetListMap(ExtraFilter)

        ' The first load follows Sequence; searches and group filters re-sort by Name.
        dvw.Sort = "Sequence"
        LstMap.DataContext = dvw
        ' Saves the caller's flag, so a call from Load keeps it set and a menu call leaves it
        ' cleared afterwards.
        Dim wasLoading As Boolean = _IsLoading
        _IsLoading = True
        GrpItems.Items.Clear()
        Dim Gr = map.GetGroupName
        ' The group combo is shown only when there are at least two groups. Entry 0 is always
        ' "Everything", which GrpItems_SelectionChanged treats as no group filter.
        If Gr.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For t = 0 To Gr.Count - 1
                GrpItems.Items.Add(Gr(t).Item("GroupName"))
            Next
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = 0
        Else
            ' With one group or none, the combo stays empty (cleared above) and collapsed.
            GrpItems.Visibility = 2
        End If
        _IsLoading = wasLoading
        setview(viewLayout.Alfabet)
    End Function
    ''' <summary>
    ''' Administrators may always edit. Anyone else may edit only a private record they own. The
    ''' fetch also leaves the shared map holding the selected record.
    ''' </summary>
    Function PossibleToDo() As Boolean
        If user.Administrator Then Return True
        map.Fetch(GetMapID)
        If map.UserID = user.UserID And map.PrivateItem = True Then
            Return True
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))
            Return False

        End If
    End Function
    Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal MapID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    ''' <summary>
    ''' Group nodes in the tree carry no Tag, so only leaf items count. When the tree has no usable
    ''' selection, the function falls through and returns False.
    ''' </summary>
    Function IsItemSelected() As Boolean
        Select Case Me.SelectionView
            Case viewLayout.Tree
                Dim t1 As TreeViewItem = TrvMap.SelectedItem
                If t1 IsNot Nothing Then
                    If Not t1.Tag = Nothing Then Return True
                End If
            Case viewLayout.Alfabet
                If LstMap.SelectedIndex = -1 Then
                    Return False
                Else
                    Return True
                End If
            Case viewLayout.Block
                ' A Guid compared with Nothing is compared with Guid.Empty, which loadAlfabet and
                ' loadTreeview reset it to.
                If blockGuid <> Nothing Then
                    Return True
                Else
                    Return False
                End If


        End Select
    End Function
    ''' <summary>
    ''' Returns Guid.Empty when the current layout has no selection, because the function falls
    ''' through with its default value.
    ''' </summary>
    Function GetMapID() As Guid
        Select Case Me.SelectionView
            Case viewLayout.Alfabet
                If LstMap.SelectedIndex <> -1 Then
                    Dim dvr As DataRowView = LstMap.SelectedItem
                    Return New Guid(Crm.ClsGuid.ToGuid(dvr.Item("MapID")))
                End If
            Case viewLayout.Tree
                Dim t1 As TreeViewItem = TrvMap.SelectedItem
                If t1 IsNot Nothing Then
                    If Not t1.Tag = Nothing Then
                        Return t1.Tag
                    End If
                End If
            Case viewLayout.Block
                If blockGuid <> Nothing Then
                    Return blockGuid
                End If

        End Select
    End Function

    ''' <summary>
    ''' Stores the chosen id in MapID and sets ReturnOk, so a hosting window can read the result
    ''' after the ClickItem event.
    ''' </summary>
    Public Sub OkClick()
        If LstMap.SelectedIndex <> -1 Then
            MapID = GetMapID()
            RaiseEvent ClickItem(MapID)
            ReturnOk = True
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _mapid As Guid = New Guid
    Public Property MapID() As Guid
        Get
            Return _mapid
        End Get
        Set(ByVal value As Guid)
            _mapid = value
        End Set
    End Property
    ''' <summary>
    ''' Doubles single quotes so the text stays inside the DataView filter literal, e.g. O'Neil
    ''' becomes "Name like '%O''Neil%'". The group combo choice is not part of this filter.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = map.GetListMap("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = map.GetListMap("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If

        dvw.Sort = "Name"
        LstMap.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Resets the group combo to "Everything" under _IsLoading, so its change handler does not run
    ''' a second query, then lists every record by name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then GrpItems.SelectedIndex = 0
        dvw = map.GetListMap(ExtraFilter)
        dvw.Sort = "Name"
        LstMap.DataContext = dvw

        _IsLoading = False

    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub HpExtendededit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Index 0 is "Everything", so it lists without a group filter. Any other entry filters on its
    ''' group name, quote-escaped, with ExtraFilter appended; e.g. group "Sales" gives " GroupName =
    ''' 'Sales'".
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If _IsLoading = True Then Exit Sub
        If GrpItems.SelectedIndex = 0 Then
            dvw = map.GetListMap(ExtraFilter)
            dvw.Sort = "Name"
            LstMap.DataContext = dvw
        Else

            dvw = map.GetListMap(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
            dvw.Sort = "Name"
            LstMap.DataContext = dvw
        End If
        ' Returns keyboard focus to the search box after the user picks from the combo.
        setFocusText()


    End Sub
    Private Sub CtrlMapSelection_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub
    Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Opens the detail dialog in add mode, with the default group and the shared map object. The
    ''' dialog signals success by setting its Tag to "OK".
    ''' </summary>
    Sub AddNewITem()
        Dim wnd As New ScrMapDetail
        Dim gr As Crm.ClsGroups = New Crm.ClsGroups
        wnd.DefaulValues.Add("GroupID", gr.GetDefaultID)
        wnd.Map = map
        wnd.Owner = Window.GetWindow(Me)
        wnd.StatusAddNew()
        wnd.ShowDialog()
        If wnd.Tag = "OK" Then
            Load()
            ' After the reload, the last row of the list as loaded is selected.
            LstMap.SelectedIndex = LstMap.Items.Count - 1
        End If

    End Sub
    Sub Delete() Handles imgDelete.MouseDown
        deleteItem()

    End Sub
    ''' <summary>
    ''' Checks run in order: a selection, edit rights, then a fetch for the name shown in the
    ''' confirmation. If the delete fails, its error message is shown and the list is not reloaded.
    ''' </summary>
    Sub deleteItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        If Not PossibleToDo() Then Exit Sub
        map.Fetch(GetMapID)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & map.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then
            If Not map.Delete() Then
                MsgBox(map.ErrorMessage)
                Exit Sub
            Else
                Load()
            End If
        End If
    End Sub
    Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' Edits the selected record in the detail dialog. On "OK" it reloads and reselects the list
    ''' position saved before the dialog opened.
    ''' </summary>
    Sub UptdateItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        If Not PossibleToDo() Then Exit Sub

        Dim inx As Integer = LstMap.SelectedIndex
        Dim wnd As New ScrMapDetail
        wnd.Map = map
        wnd.StatusUpdate(GetMapID)
        wnd.Owner = Window.GetWindow(Me)
        wnd.ShowDialog()
        If wnd.Tag = "OK" Then
            Load()
            LstMap.SelectedIndex = inx
        End If

    End Sub
    ''' <summary>
    ''' Runs in the preview (tunnelling) phase, so the shortcuts work while a child control such as
    ''' the search box has focus. The modifier test requires Control alone: Ctrl+U edits, Ctrl+A
    ''' adds, Ctrl+D deletes and Ctrl+L raises ClickEdit.
    ''' </summary>
    Private Sub CtrlMapSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = Input.ModifierKeys.Control And e.Key = Key.L Then
            RaiseEvent ClickEdit()
        End If


    End Sub

    ''' <summary>
    ''' Enter in the search box confirms only when exactly one match remains; with none or several,
    ''' it does nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstMap.Items.Count = 1 Then
            LstMap.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    ''' <summary>
    ''' The list, tree (TR) and tile (ICO) context menus each carry the same layout, edit and hide
    ''' commands, wired to shared methods.
    ''' </summary>
    Private Sub RmLayAlfabet_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmLayTree_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmLayIcon_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayIcon.Click
        loadBlocks()
    End Sub

    Private Sub RmTRLayAlfabet_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmTRLayTree_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmTRLayIcon_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayIcon.Click
        loadBlocks()
    End Sub

    Private Sub RmICOLayAlfabet_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmICOLayICOee_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmICOLayIcon_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayIcon.Click
        loadBlocks()
    End Sub
    ''' <summary>
    ''' Guid of the last clicked tile; Guid.Empty means no tile is chosen.
    ''' </summary>
    Dim blockGuid As Guid
    ''' <summary>
    ''' Builds one tile per record in Sequence order, without ExtraFilter. The image is
    ''' options.Mapicons + MapID + ".jpg", with the folder icon when that file does not exist.
    ''' Clicking a tile records its Guid and raises ClickItem.
    ''' </summary>
    Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)
        Dim smGroupName As String = ""
        Dim objds As DataView = map.GetListMap("")
        Dim smGroup As String = "./Resources/folder.png"
        StpBlocks.Children.Clear()
        objds.Sort = "Sequence"
        For t = 0 To objds.Count - 1
            Dim s = options.Mapicons & objds.Item(t).Item("MapID").ToString & ".jpg"
            If Not File.Exists(s) Then s = smGroup
            Dim bl As New block
            bl.Margin = New Thickness(5)
            bl.Setimage(s)
            bl.setText(objds.Item(t).Item("Name"))
            If Not IsDBNull(objds.Item(t).Item("Description")) Then bl.setTOoltip(objds.Item(t).Item("Description"))
            bl.GuidITem = objds.Item(t).Item("MapID")
            AddHandler bl.ClickOnBlock, AddressOf stpClicl
            AddHandler bl.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(bl)
        Next
    End Function

    ''' <summary>
    ''' Builds one node per group, with a child per record whose Tag is the MapID. Group nodes have
    ''' no Tag, which is how selection code tells them apart.
    ''' </summary>
    Function loadTreeview()
        blockGuid = System.Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)

        Dim smGroupName As String = ""
        Dim objds As DataView = map.GetListMap("")
        ' Sorting by group name keeps each group's rows together, so the loop starts a new group
        ' node only when the name changes.
        objds.Sort = "GroupsGroupName"
        TrvMap.Items.Clear()


        Dim stGroups As TreeViewItem
        Dim smGroup As String = "./Resources/folder.png"
        Dim smGMap As String = "./Resources/folder.png"

        For t = 0 To objds.Count - 1

            objds.Sort = "GroupsGroupName"
            Dim GrName As String = ""
            If Not IsDBNull(objds.Item(t).Item("GroupsGroupName")) Then
                GrName = objds.Item(t).Item("GroupsGroupName")
            Else
                ' Records without a group are gathered under "Unknown".
                GrName = "Unknown"
            End If

            ' And binds tighter than Or, so this means "first row, or the group changed". E.g.
            ' rows Sales, Sales, Unknown give two nodes: Sales with two children and Unknown with
            ' one.
            If t = 0 Or t > 0 And Not smGroupName = GrName Then

                stGroups = New TreeViewItem()

                Dim spGroups As New StackPanel
                spGroups.Orientation = Orientation.Horizontal
                stGroups.Header = TreeviewHelp.getStackPanel(smGMap, GrName)
                TrvMap.Items.Add(stGroups)
                smGroupName = GrName
            End If
            Dim tvGroupItem As New TreeViewItem
            AddHandler tvGroupItem.MouseEnter, AddressOf treeitemMouseEnter
            Dim mapico = options.Mapicons & objds.Item(t).Item("MapID").ToString & ".jpg"

            If Not System.IO.File.Exists(mapico) Then mapico = smGroup
            tvGroupItem.Header = TreeviewHelp.getStackPanel(mapico, objds.Item(t).Item("Name"))
            tvGroupItem.Tag = objds.Item(t).Item("MapID")
            stGroups.Items.Add(tvGroupItem)

        Next

    End Function
    Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub
    Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim iT As TreeViewItem = sender
        If iT IsNot Nothing Then
            If Not iT.Tag = Nothing Then ShowToolTip(iT.Tag)
        End If
    End Sub
    ''' <summary>
    ''' Stores the clicked tile so IsItemSelected and GetMapID can use it, then notifies the host.
    ''' </summary>
    Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
    ''' <summary>
    ''' Shows only the controls of the chosen layout and saves the choice to options.ViewMap, using
    ''' the same numbers that Load reads. In tile mode the list and tree are Hidden rather than
    ''' Collapsed.
    ''' </summary>
    Function setview(ByVal Tp As viewLayout)
        Select Case Tp
            Case Is = viewLayout.Alfabet
                SearchAlfabet.Visibility = 0
                LstMap.Visibility = 0
                PanelGroups.Visibility = 0
                ScrollBlocks.Visibility = 2
                TrvMap.Visibility = 2
                SelectionView = viewLayout.Alfabet
                options.ViewMap = 0
            Case Is = viewLayout.Block
                SearchAlfabet.Visibility = 2
                LstMap.Visibility = 1
                PanelGroups.Visibility = 2
                TrvMap.Visibility = 1
                ScrollBlocks.Visibility = 0
                SelectionView = viewLayout.Block
                options.ViewMap = 2
            Case Is = viewLayout.Tree
                SearchAlfabet.Visibility = 2
                LstMap.Visibility = 1
                PanelGroups.Visibility = 2
                ScrollBlocks.Visibility = 2
                SelectionView = viewLayout.Tree
                TrvMap.Visibility = 0
                options.ViewMap = 1

        End Select

    End Function

    ''' <summary>
    ''' Selecting a leaf notifies the host at once; selecting a group node raises nothing.
    ''' </summary>
    Private Sub TrvMap_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvMap.SelectedItemChanged

        Dim t1 As TreeViewItem = TrvMap.SelectedItem
        If t1 IsNot Nothing Then
            If Not t1.Tag = Nothing Then
                RaiseEvent ClickItem(t1.Tag)
            End If
        End If

    End Sub

    Private Sub imgAlfabet_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()
    End Sub

    Private Sub imgTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

    Private Sub RmAddNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub RmTRAddNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmTRUpdate_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmTRDelete_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRDelete.Click
        deleteItem()
    End Sub

    Private Sub RmICOAddNew_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOAddNew.Click
        AddNewITem()
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmTRatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmICOatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    Private Sub RmIcohid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOHid.Click
        setHide()
    End Sub

    Private Sub RmTRhid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRHid.Click
        setHide()
    End Sub

    ''' <summary>
    ''' Each context menu syncs its hide check mark with options.HidePanels whenever its visibility
    ''' changes, because setHide only flips the option.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub

    Private Sub cmTR_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels = True Then
            RmTRHid.IsChecked = True
        Else
            RmTRHid.IsChecked = False
        End If
    End Sub

    Private Sub cmICO_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels = True Then
            RmICOHid.IsChecked = True
        Else
            RmICOHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the shared hide-panels option; the check marks catch up the next time a menu's
    ''' visibility changes.
    ''' </summary>
    Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If


    End Sub
    ''' <summary>
    ''' Reloads everything in the saved layout, including the administrator-only parts.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

End Class
