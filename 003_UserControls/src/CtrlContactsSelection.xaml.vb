' Presents a contact list in one of three layouts: an alphabetical list bound to a DataView with
' search and group filtering, a tree grouped by group name, or a panel of picture blocks. Each
' layout loader fills its own control and calls setview, which shows that control, hides the
' others and saves the layout in options.ViewContacts so that Load reopens it next time. Choosing
' a contact raises ClickItem with its Guid, and the edit and close controls raise ClickEdit and
' ClickClose for the host. The _IsLoading flag must be set while the group combo is refilled or
' reset, so that its SelectionChanged handler does not query again.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports Crm.LibSharedWPF
Imports System.Windows.Controls
Imports APLayout
Imports NorviTia
Imports ControlLibrary
Class CtrlContactsSelection

    Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    ''' <summary>
    ''' Which layout is active; IsItemSelected and GetContactID read it to decide which control
    ''' holds the selection, and setview keeps it current.
    ''' </summary>
    Public Shadows SelectionView As viewLayout
    ''' <summary>
    ''' Data source for every view: GetListContacts takes a row filter expression and returns a
    ''' DataView, and GetGroupName returns the group names.
    ''' </summary>
    Public Shadows contacts As New Crm.ClsContacts
    ''' <summary>
    ''' When True, GrpItems_SelectionChanged returns at once, so a programmatic refill or reset of
    ''' the group combo does not query the contacts again.
    ''' </summary>
    Dim _IsLoading As Boolean
    ''' <summary>
    ''' DataView currently bound to LstContacts, replaced by each search, group change or
    ''' alphabetical load.
    ''' </summary>
    Dim dvw As DataView
    ''' <summary>
    ''' Extra row filter expression joined with " and " onto the search and group filters; an empty
    ''' string adds no condition. The block and tree loaders do not use it.
    ''' </summary>
    Public ExtraFilter As String = ""
    Event ClickItem(ByVal ContactID As Guid)
    Event ClickEdit()
    Event ClickClose()
    ''' <summary>
    ''' Set to True only by OkClick, once a list selection has been confirmed.
    ''' </summary>
    Dim _ReturnOk As Boolean

    ''' <summary>
    ''' Contact confirmed by OkClick; tree and block clicks raise ClickItem without changing it.
    ''' </summary>
    Dim _contactid As Guid = Nothing
    ''' <summary>
    ''' Guid of the last clicked block. loadAlfabet and loadTreeview reset it to Guid.Empty, but
    ''' loadBlocks does not, so an earlier block choice is still reported after the blocks are
    ''' rebuilt.
    ''' </summary>
    Dim blockGuid As Guid

    ''' <summary>
    ''' Expects sender to be a Border whose Tag holds a contact Guid.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim bd As New Border
        bd = sender
        ShowToolTip(bd.Tag)
    End Sub
    ''' <summary>
    ''' Shows the description panel with the contact's name and description. If Fetch finds no
    ''' contact the panel is left as it was. A blank or whitespace-only description is shown as
    ''' empty text.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        Dim ctac As New Crm.ClsContacts
        If ctac.Fetch(G) Then
            If Trim(ctac.Description) <> "" Then
                stDescription.Visibility = Visibility.Visible
                txtTile.Text = ctac.Name
                txtDescription.Text = ctac.Description
            Else
                Dim str As String = ""
                stDescription.Visibility = Visibility.Visible
                txtTile.Text = ctac.Name
                txtDescription.Text = str
            End If
        End If
    End Sub


    ''' <summary>
    ''' A left button release confirms the clicked row at once through OkClick; other buttons only
    ''' change the selection.
    ''' </summary>
    Private Sub LstContacts_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstContacts.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstContacts_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstContacts.SelectionChanged

    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Opens the layout saved in options.ViewContacts, and any unrecognised value falls back to
    ''' alphabetical. _IsLoading stays True for the whole load, so loadAlfabet's combo refill cannot
    ''' trigger a group query.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        Select Case options.ViewContacts
            Case viewLayout.Alfabet
                loadAlfabet()
            Case viewLayout.Block
                loadBlocks()
            Case viewLayout.Tree
                loadTreeview()
            Case Else
                loadAlfabet()
        End Select
        ' Keeps the list out of the Tab order, so keyboard focus stays with the search box that
        ' setFocusText focuses.
        LstContacts.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Binds the full list, narrowed only by ExtraFilter and sorted by Sequence rather than by Name
    ''' as the searches are, then rebuilds the group combo. The caller's _IsLoading value is saved
    ''' and restored, so a call from Load leaves the flag True while a menu click leaves it False.
    ''' </summary>
    Public Function loadAlfabet()
        Dim groups As DataView
        blockGuid = Guid.Empty
        dvw = contacts.GetListContacts(ExtraFilter)
        dvw.Sort = "Sequence"
        LstContacts.DataContext = dvw
        Dim wasLoading As Boolean = _IsLoading
        _IsLoading = True
        GrpItems.Items.Clear()
        groups = contacts.GetGroupName
        ' The combo appears only when there is a real choice. Three groups give four items,
        ' "Everything" plus the three names, with index 0 selected. One group or none leaves the
        ' combo collapsed and empty.
        If groups.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i As Integer = 0 To groups.Count - 1
                GrpItems.Items.Add(groups(i)("GroupName"))
            Next
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = Windows.Visibility.Visible
        Else
            GrpItems.Visibility = Windows.Visibility.Collapsed
        End If
        _IsLoading = wasLoading
        setview(viewLayout.Alfabet)
    End Function
    Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    ''' <summary>
    ''' Returns False when nothing usable is selected. In tree view a group node has no Tag, so
    ''' selecting a group header falls through to the default False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        IsItemSelected = Nothing
        Select Case SelectionView
            Case viewLayout.Tree
                Dim oTreeViewItem As TreeViewItem = TrvContacts.SelectedItem
                If oTreeViewItem IsNot Nothing Then
                    If Not oTreeViewItem.Tag = Nothing Then
                        Return True
                    End If
                End If
            Case viewLayout.Alfabet
                If Not LstContacts.SelectedIndex = -1 Then
                    Return True
                Else
                    Return False
                End If
            Case viewLayout.Block
                If Not blockGuid = Nothing Then
                    Return (True)
                Else
                    Return (False)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Returns Guid.Empty when the active view has no contact selected. In list view the ContactID
    ''' column of the selected DataRowView is converted through Crm.ClsGuid.ToGuid; tree nodes and
    ''' blocks already carry the Guid.
    ''' </summary>
    Function GetContactID() As Guid
        GetContactID = Nothing
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstContacts.SelectedIndex <> -1 Then
                    Dim drv As DataRowView = LstContacts.SelectedItem
                    Dim gdId As New Guid(Crm.ClsGuid.ToGuid(drv.Item(("ContactID"))))
                    Return (gdId)
                End If
            Case viewLayout.Tree
                Dim oTreeViewItem As TreeViewItem = TrvContacts.SelectedItem
                If oTreeViewItem IsNot Nothing Then
                    If Not oTreeViewItem.Tag = Nothing Then
                        Return (oTreeViewItem.Tag)
                    End If
                End If

            Case viewLayout.Block
                If Not blockGuid = Nothing Then
                    Return (blockGuid)
                End If
        End Select
    End Function
    ''' <summary>
    ''' Acts only on a list selection: it stores the id, raises ClickItem and marks ReturnOk. It is
    ''' reached from the list's mouse-up and from Enter in the search box.
    ''' </summary>
    Sub OkClick()
        If LstContacts.SelectedIndex <> -1 Then
            ContactID = GetContactID()
            RaiseEvent ClickItem(ContactID)
            ReturnOk = True
        End If
    End Sub
    Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Property ContactID() As Guid
        Get
            Return _contactid
        End Get
        Set(ByVal value As Guid)
            _contactid = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on each change of the search text. Single quotes are doubled so the filter expression
    ''' stays valid: text "a'b" gives "Name like '%a''b%'", with " and " plus ExtraFilter appended
    ''' when that is set. The group combo's choice is not applied.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = contacts.GetListContacts("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = contacts.GetListContacts("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"
        LstContacts.DataContext = dvw
    End Sub
    ''' <summary>
    ''' Setting the combo back to "Everything" under _IsLoading stops GrpItems_SelectionChanged from
    ''' running a second query over the one below.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        ' Lists every contact that ExtraFilter lets through; the group choice does not apply
        ' here.
        dvw = contacts.GetListContacts(ExtraFilter)
        dvw.Sort = "Name"
        LstContacts.DataContext = dvw
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Clicking the close image asks the host to close through ClickClose.
    ''' </summary>
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    ''' <summary>
    ''' The extended-edit link, the footer splitter and the table-update image all raise the same
    ''' ClickEdit event, so the host handles editing in one place.
    ''' </summary>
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
    ''' Index 0 is "Everything" and lists all contacts that ExtraFilter allows. Any other item
    ''' filters on that group name with quotes doubled: group Sales with ExtraFilter "Active = 1"
    ''' gives " GroupName = 'Sales' and Active = 1". Focus then returns to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If _IsLoading Then Exit Sub
        If GrpItems.SelectedIndex = 0 Then
            dvw = contacts.GetListContacts(ExtraFilter)
            dvw.Sort = "Name"
            LstContacts.DataContext = dvw
        Else
            dvw = contacts.GetListContacts(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
            dvw.Sort = "Name"
            LstContacts.DataContext = dvw
        End If
        setFocusText()
    End Sub

    ''' <summary>
    ''' Focus goes to the search box when the control is shown, so typing starts a search at once.
    ''' </summary>
    Private Sub CtrlContactsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub
    ''' <summary>
    ''' Enter confirms only when the search leaves exactly one row; with zero or several rows
    ''' nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstContacts.Items.Count = 1 Then
            LstContacts.SelectedIndex = 0
            OkClick()
        End If
    End Sub
#Region "load methods"

#Region "alphabet"
    ''' <summary>
    ''' Layout switches from the list view's context menu; the tree and block menus below repeat the
    ''' same three choices.
    ''' </summary>
    Private Sub RmLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayTree.Click
        loadTreeview()
    End Sub
    Private Sub RmLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmLayIcon.Click
        loadBlocks()
    End Sub
#End Region
#Region "treeeview"
    Private Sub RmTRLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmTRLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayTree.Click
        loadTreeview()
    End Sub
    Private Sub RmTRLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayIcon.Click
        loadBlocks()
    End Sub
#End Region

#Region "block"
    Private Sub RmICOLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmICOLayICOee_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayTree.Click
        loadTreeview()
    End Sub
    Private Sub RmICOLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayIcon.Click
        loadBlocks()
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the block panel from all contacts sorted by Sequence, ignoring ExtraFilter.
    ''' Clearing StpBlocks first means a reload does not add duplicate blocks. Clicking a block goes
    ''' to stpClicl and hovering goes to BlockMouseEnter.
    ''' </summary>
    Public Function loadBlocks()
        Dim dv As DataView
        Dim picPath As String
        Dim defaultpic As String
        Dim strFilter As String = ""
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)
        dv = contacts.GetListContacts("")
        defaultpic = "./Resources/usergroup.png"
        StpBlocks.Children.Clear()
        dv.Sort = "Sequence"
        For i As Integer = 0 To dv.Count - 1
            ' The path is Mapicons followed directly by the ContactID text and ".jpg", with no
            ' separator added, so Mapicons must already end with one. A missing file uses the
            ' default group picture.
            picPath = options.Mapicons & dv(i).Item(("ContactID")).ToString() & ".jpg"
            If File.Exists(picPath) = False Then
                picPath = defaultpic
            End If
            Dim block As New block
            block.Margin = New Thickness(5)
            block.Setimage(picPath)
            block.setText(dv(i)("Name"))
            ' Rows with a null description get no tooltip.
            If Not IsDBNull(dv(i)("Description")) Then
                block.setTOoltip(dv(i)("Description"))
            End If
            block.GuidITem = dv(i).Item(("ContactID"))
            AddHandler block.ClickOnBlock, AddressOf stpClicl
            AddHandler block.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(block)
        Next
    End Function
    ''' <summary>
    ''' Builds one node per group with its contacts as children, using all contacts sorted by group
    ''' name and ignoring ExtraFilter. Group nodes carry no Tag and contact nodes carry the
    ''' ContactID, which is how selection, tooltip and IsItemSelected tell them apart.
    ''' </summary>
    Public Function loadTreeview()
        ' This local view hides the field of the same name, so the list's binding in dvw is left
        ' untouched.
        Dim dvw As DataView
        Dim picPath As String
        Dim picGroupe As String
        Dim defaultpic As String
        Dim strFilter As String = ""
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)
        dvw = contacts.GetListContacts("")
        dvw.Sort = "GroupsGroupName"
        Dim treeitem As TreeViewItem
        Dim treeGroup As TreeViewItem
        TrvContacts.Items.Clear()
        defaultpic = "./Resources/usergroup.png"
        picGroupe = "./Resources/usergroup.png"
        For i As Integer = 0 To dvw.Count - 1
            dvw.Sort = "GroupsGroupName"
            Dim grpTemp As String = ""
            ' Contacts with no group are listed under "Unknown".
            If Not IsDBNull(dvw(i)("GroupsGroupName")) Then
                grpTemp = dvw(i)("GroupsGroupName")
            Else
                grpTemp = "Unknown"
            End If
            ' Because rows are sorted by group, a new node is needed only when the name differs
            ' from the previous row's: groups g1, g1, g2 give node g1 with two children and node
            ' g2 with one.
            If i = 0 Or (i > 0 And Not strFilter = grpTemp) Then
                treeGroup = New TreeViewItem
                Dim spGroup As New StackPanel
                spGroup.Orientation = Windows.Controls.Orientation.Horizontal
                treeGroup.Header = TreeviewHelp.getStackPanel(picGroupe, grpTemp)
                TrvContacts.Items.Add(treeGroup)
                strFilter = grpTemp
            End If
            treeitem = New TreeViewItem
            AddHandler treeitem.MouseEnter, AddressOf treeitemMouseEnter
            picPath = options.Mapicons & dvw(i).Item(("ContactID")).ToString() & ".jpg"
            If File.Exists(picPath) = False Then
                picPath = defaultpic
            End If
            treeitem.Header = TreeviewHelp.getStackPanel(picPath, dvw(i)("Name"))
            treeitem.Tag = dvw(i).Item(("ContactID"))
            treeGroup.Items.Add(treeitem)
        Next
    End Function

    ''' <summary>
    ''' Block hover shows the same description panel as list and tree hovers.
    ''' </summary>
    Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub
    ''' <summary>
    ''' Group nodes have no Tag, so hovering over one leaves the description panel unchanged.
    ''' </summary>
    Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim tvi As TreeViewItem = sender
        If tvi IsNot Nothing Then
            If Not (tvi.Tag = Nothing) Then
                ShowToolTip(tvi.Tag)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Remembers the block so IsItemSelected and GetContactID can report it in block view, then
    ''' raises ClickItem; ContactID and ReturnOk are not changed.
    ''' </summary>
    Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
#End Region
    ''' <summary>
    ''' Shows only the controls of the chosen layout and saves the layout in options.ViewContacts.
    ''' Hidden keeps a control's layout space while Collapsed gives it up, so the block and tree
    ''' views differ in which of the other controls still take space.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstContacts.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvContacts.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet
                options.ViewContacts = viewLayout.Alfabet
            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstContacts.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvContacts.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewContacts = viewLayout.Block
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstContacts.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvContacts.Visibility = Windows.Visibility.Visible
                options.ViewContacts = viewLayout.Tree
        End Select
    End Function
    ''' <summary>
    ''' Selecting a contact node raises ClickItem at once; selecting a group node raises nothing.
    ''' </summary>
    Private Sub TrvContacts_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvContacts.SelectedItemChanged
        Dim oTreeViewItem As TreeViewItem = TrvContacts.SelectedItem
        If oTreeViewItem IsNot Nothing Then
            If Not oTreeViewItem.Tag = Nothing Then
                RaiseEvent ClickItem(oTreeViewItem.Tag)
            End If
        End If
    End Sub

#Region "editMEnu"
    ''' <summary>
    ''' Image buttons on the edit strip switch layout in the same way as the context menus.
    ''' </summary>
    Private Sub imgAlfabet_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()
    End Sub
    Private Sub imgIcon_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()
    End Sub
    Private Sub imgTree_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

    ''' <summary>
    ''' The edit item in each of the three context menus raises ClickEdit.
    ''' </summary>
    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmTRatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmICOatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    ''' <summary>
    ''' The hide item in each of the three menus flips the same options.HidePanels setting.
    ''' </summary>
    Private Sub RmHid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    Private Sub RmIcohid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOHid.Click
        setHide()
    End Sub
    Private Sub RmTRhid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRHid.Click
        setHide()
    End Sub
    ''' <summary>
    ''' Each time a menu is shown or hidden, its check mark is synced with options.HidePanels, which
    ''' any of the three menus may have changed.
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
        If options.HidePanels = True Then RmICOHid.IsChecked = True Else RmICOHid.IsChecked = False
    End Sub

    ''' <summary>
    ''' Flips options.HidePanels; the three menus read it only to set their check marks.
    ''' </summary>
    Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reloads the contacts in the current layout, because setview has already saved it as
    ''' options.ViewContacts.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
