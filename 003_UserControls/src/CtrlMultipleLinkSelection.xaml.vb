' Lets the user pick one multiple-link record in one of three layouts: an alphabetical list with a
' search box and group filter, a tree grouped by group name, or a grid of image blocks. Load picks
' the layout from options.ViewMultipleLink, and each load method fills its own panel and calls
' setview, which shows that panel, hides the others, sets SelectionView and writes the choice back
' to options for the next Load. A choice leaves the control through ClickItem, and in the list
' also through MutipleLinkID and ReturnOk set by OkClick. The _IsLoading flag mutes the group
' filter handler while code changes the group combo box, and hovering an item shows its
' description in a side panel.
Imports CRM
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class CtrlMultipleLinkSelection
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Current layout; IsItemSelected and GetMutipleLinkID branch on it, and setview keeps it in
    ''' step with the visible panel.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Data source for every list query; GetListMultipleLink takes a filter expression, and an
    ''' empty string returns all rows.
    ''' </summary>
    Public multiplelink As New ClsMultipleLink
    ''' <summary>
    ''' True while code fills controls, so GrpItems_SelectionChanged does not reload the list in
    ''' response to its own changes.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' View currently bound to the list; search, alphabet click and group filter each replace it.
    ''' </summary>
    Dim dvw As DataView
    ''' <summary>
    ''' ANDed onto the search and group filters in the list layout; empty means no extra condition.
    ''' The tree and block layouts query with an empty filter, so they do not apply it.
    ''' </summary>
    Public ExtraFilter As String = ""
    ''' <summary>
    ''' The sender must be a Border whose Tag holds the record Guid, since that Tag is passed to
    ''' ShowToolTip.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim b As New Border
        b = sender
        ShowToolTip(b.Tag)
    End Sub
    ''' <summary>
    ''' Fills the description panel for one record. If the fetch fails the panel is left as it was;
    ''' a blank description falls back to the group, e.g. "Sales: Customer records", or just "Sales"
    ''' when the group has no description, and to an empty text if the group cannot be fetched.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        Dim M As New ClsMultipleLink
        If M.Fetch(G) Then
            If Trim(M.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = M.Name
                txtDescription.Text = M.Description
            Else
                Dim gd As New ClsGroups
                Dim Desc As String = ""
                If gd.Fetch(M.GroupID) Then
                    If gd.Description <> "" Then
                        Desc = gd.GroupName & ": " & gd.Description
                    Else
                        Desc = gd.GroupName
                    End If
                End If
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = M.Name
                txtDescription.Text = Desc
            End If
        End If
    End Sub
    ''' <summary>
    ''' Releasing the left button confirms the current list selection; other buttons do nothing.
    ''' </summary>
    Private Sub LstMultipleLink_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleLink.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstMultipleLink_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleLink.SelectionChanged
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Stored values 0, 1 and 2 map to list, tree and blocks; any other value falls back to the
    ''' list. The flag stays true for the whole call so the group combo reset inside loadAlfabet
    ''' does not trigger a reload.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        Select Case options.ViewMultipleLink
            Case 0
                loadAlfabet()
            Case 2
                loadBlocks()
            Case 1
                loadTreeview()
            Case Else
                loadAlfabet()
        End Select
        ' Hidden rather than Collapsed, so the edit image keeps its space in the layout for
        ' non-administrators.
        If Not user.Administrator Then
            imgEdit.Visibility = Windows.Visibility.Hidden
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        ' Keeps Tab from stopping on the list, leaving keyboard entry with the search box.
        LstMultipleLink.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' Clears the block choice so a block clicked earlier no longer counts as selected. The first
    ''' fill sorts by Sequence, while later searches and group filters sort by Name.
    ''' </summary>
    Public Function loadAlfabet()
        blockGuid = Guid.Empty
        dvw = multiplelink.GetListMultipleLink(ExtraFilter)
        dvw.Sort = "Sequence"
        LstMultipleLink.DataContext = dvw


        GrpItems.Items.Clear()
        Dim vw As DataView = multiplelink.GetGroupName
        ' The group combo only appears when there are at least two groups; with groups "A" and "B"
        ' it holds "Everything", "A", "B", and index 0 means no group filter.
        If vw.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i = 0 To vw.Count - 1
                GrpItems.Items.Add(vw(i)("GroupName"))
            Next
            ' Saves and restores the flag instead of clearing it, because Load calls this with the
            ' flag already set and needs it to stay set until Load ends.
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
    ''' Puts keyboard focus into the search box so typing starts filtering right away.
    ''' </summary>
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    ''' <summary>
    ''' Raised by OkClick, by a block click and by a tree selection change, always with the chosen
    ''' record's Guid.
    ''' </summary>
    Public Event ClickItem(ByVal MutipleLinkID As Guid)
    Public Event ClickEdit()
    Event ClickClose()

    ''' <summary>
    ''' Group nodes in the tree carry no Tag and so do not count. The block layout counts the last
    ''' clicked block, and a tree with nothing valid selected falls through to the default False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
                Dim item As TreeViewItem
                item = TrvMultipleLink.SelectedItem
                If Not IsNothing(item) Then
                    If Not item.Tag = Nothing Then
                        Return True
                    End If
                End If
            Case viewLayout.Alfabet
                If LstMultipleLink.SelectedIndex <> -1 Then return True
                return False
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then return True
                return False
        End Select

    End Function
    ''' <summary>
    ''' Returns Guid.Empty, the default value, when the current layout has no usable selection.
    ''' </summary>
    Public Function GetMutipleLinkID() As Guid
        Select Case SelectionView

            Case viewLayout.Alfabet
                If LstMultipleLink.SelectedIndex <> -1 Then
                    Dim row As DataRowView = LstMultipleLink.SelectedItem
                    ' The row's MutipleLinkID value is converted through ClsGuid.ToGuid before it
                    ' becomes a Guid.
                    Dim g As New Guid(ClsGuid.ToGuid(row("MutipleLinkID")))
                    Return g
                End If
            Case viewLayout.Tree
                Dim item As TreeViewItem
                item = TrvMultipleLink.SelectedItem
                If Not IsNothing(item) Then
                    If Not item.Tag = Nothing Then
                        Return item.Tag
                    End If
                End If
            Case viewLayout.Block
                If BlockGuid <> Guid.Empty Then
                    Return BlockGuid
                End If
        End Select

    End Function
    ''' <summary>
    ''' Acts only when the alphabetical list has a selection: stores the id, raises ClickItem, then
    ''' sets ReturnOk for the host to read.
    ''' </summary>
    Public Sub OkClick()

        If LstMultipleLink.SelectedIndex <> -1 Then
            MutipleLinkID = GetMutipleLinkID()
            RaiseEvent ClickItem(MutipleLinkID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk As Boolean
    ''' <summary>
    ''' Nothing for a Guid is Guid.Empty, so the property starts empty until OkClick sets it.
    ''' </summary>
    Private _mutiplelinkid As Guid = Nothing

    Public Property MutipleLinkID As Guid
        Get
            Return _mutiplelinkid
        End Get
        Set(ByVal Value As Guid)
            _mutiplelinkid = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a LIKE filter on Name; single quotes are doubled so the text stays inside the
    ''' literal. Typing "ab" with an ExtraFilter gives "Name like '%ab%' and " followed by the
    ''' ExtraFilter. The selected group is not part of this filter.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = multiplelink.GetListMultipleLink("Name like '%" & safeTxt & "%' and " & ExtraFilter)
        Else
            dvw = multiplelink.GetListMultipleLink("Name like '%" & safeTxt & "%'")
        End If

        dvw.Sort = "Name"
        LstMultipleLink.DataContext = dvw
    End Sub

    ''' <summary>
    ''' Resets the combo to "Everything" under the flag so its handler does not reload too, then
    ''' reloads the full list sorted by Name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        dvw = multiplelink.GetListMultipleLink(ExtraFilter)
        dvw.Sort = "Name"
        LstMultipleLink.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub HpExtendededit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Uses the preview event so the edit request fires even if a child element handles the click.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Ignored while code fills controls. Index 0 uses only ExtraFilter; otherwise the group name
    ''' is matched exactly with quotes doubled, e.g. group "Sales" with an ExtraFilter gives "
    ''' GroupName = 'Sales' and " followed by the ExtraFilter.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If _IsLoading = False Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = multiplelink.GetListMultipleLink(ExtraFilter)
                dvw.Sort = "Name"
                LstMultipleLink.DataContext = dvw
            Else
                Dim grpFilter As String = " GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'"
                If ExtraFilter <> "" Then
                    grpFilter = grpFilter & " and " & ExtraFilter
                End If
                dvw = multiplelink.GetListMultipleLink(grpFilter)
                dvw.Sort = "Name"
                LstMultipleLink.DataContext = dvw
            End If
            setFocusText()
        End If
    End Sub

    Private Sub CtrlMultipleLinkSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

    ''' <summary>
    ''' Enter in the search box confirms only when exactly one match is left; with zero or several
    ''' matches nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstMultipleLink.Items.Count = 1 Then
            LstMultipleLink.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    ''' <summary>
    ''' Each layout's context menu (the Rm, RmTR and RmICO items) offers the same three layout
    ''' switches, all routed to the same load methods.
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
    ''' The numbers match what setview stores in options.ViewMultipleLink and Load reads back.
    ''' </summary>
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

    ''' <summary>
    ''' Makes one block per record in Sequence order. Its image is the Mapicons path plus the record
    ''' Guid plus ".jpg", or group.png when that file does not exist. A block click stores blockGuid
    ''' and raises ClickItem; hovering shows the description.
    ''' </summary>
    Public Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)
        Dim vw As DataView
        Dim group As String = ""
        vw = multiplelink.GetListMultipleLink("")

        Dim i As String = "./Resources/group.png"
        StpBlocks.Children.Clear()
        vw.Sort = "Sequence"
        For index = 0 To vw.Count - 1
            Dim file As String = options.Mapicons & vw(index)("MutipleLinkID").ToString & ".jpg"
            If Not IO.File.Exists(file) Then
                file = i
            End If
            Dim bl As New block
            bl.Margin = New Thickness(5)
            bl.Setimage(file)
            bl.setText(vw(index)("Name"))
            ' Description may be DBNull, so the tooltip is only set when a value is present.
            If Not IsDBNull(vw(index)("Description")) Then
                bl.setTOoltip(vw(index)("Description"))
            End If
            bl.GuidITem = vw(index)("MutipleLinkID")
            AddHandler bl.ClickOnBlock, AddressOf stpClicl
            AddHandler bl.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(bl)
        Next
    End Function


    ''' <summary>
    ''' Starts a new top-level node whenever the group name differs from the previous row's, which
    ''' relies on the sort by GroupsGroupName. Rows sorted A, A, B give two group nodes with two and
    ''' one children. A null group is shown as "Unknown".
    ''' </summary>
    Public Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)
        Dim vw As DataView

        Dim group As String = ""
        vw = multiplelink.GetListMultipleLink("")
        vw.Sort = "GroupsGroupName"
        TrvMultipleLink.Items.Clear()
        Dim i As String = "./Resources/group.png"
        Dim groupico As String = "./Resources/group.png"
        Dim parent As TreeViewItem = Nothing
        For index = 0 To vw.Count - 1
            vw.Sort = "GroupsGroupName"
            Dim ParentGroup As String = ""
            If Not IsDBNull(vw(index)("GroupsGroupName")) Then
                ParentGroup = vw(index)("GroupsGroupName")
            Else
                ParentGroup = "Unknown"
            End If

            If index = 0 Or (index > 0 And Not group = ParentGroup) Then
                parent = New TreeViewItem
                Dim h As New StackPanel
                h.Orientation = Orientation.Horizontal
                parent.Header = TreeviewHelp.getStackPanel(groupico, ParentGroup)
                TrvMultipleLink.Items.Add(parent)
                group = ParentGroup
            End If
            Dim parentitem As New TreeViewItem
            AddHandler parentitem.MouseEnter, AddressOf treeitemMouseEnter
            Dim file As String = options.Mapicons & vw(index)("MutipleLinkID").ToString & ".jpg"
            If Not IO.File.Exists(file) Then
                file = i
            End If
            parentitem.Header = TreeviewHelp.getStackPanel(file, vw(index)("Name"))
            ' Only leaf nodes get a Tag; IsItemSelected, GetMutipleLinkID and the selection
            ' handler use that to skip group nodes.
            parentitem.Tag = vw(index)("MutipleLinkID")
            parent.Items.Add(parentitem)
        Next

    End Function
    ''' <summary>
    ''' Last clicked block, Guid.Empty meaning none; loadAlfabet and loadTreeview clear it,
    ''' loadBlocks does not.
    ''' </summary>
    Private blockGuid As Guid
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub

    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim item As TreeViewItem = sender
        If Not IsNothing(item) Then
            If Not item.Tag = Nothing Then
                ShowToolTip(item.Tag)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Called by a block with its Guid; remembers it for IsItemSelected and GetMutipleLinkID, then
    ''' passes it on.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub
    ''' <summary>
    ''' Hidden keeps the list's and tree's layout space, while Collapsed frees it. Writing
    ''' options.ViewMultipleLink makes the next Load reopen this layout.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)

        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstMultipleLink.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvMultipleLink.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet
                options.ViewMultipleLink = 0
            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMultipleLink.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvMultipleLink.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewMultipleLink = 2
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMultipleLink.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvMultipleLink.Visibility = Windows.Visibility.Visible
                options.ViewMultipleLink = 1
        End Select

    End Function

    ''' <summary>
    ''' Unlike the list, which waits for a mouse-up or Enter, the tree raises ClickItem as soon as a
    ''' leaf becomes selected.
    ''' </summary>
    Private Sub TrvMultipleLink_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvMultipleLink.SelectedItemChanged
        Dim item As TreeViewItem
        item = TrvMultipleLink.SelectedItem

        If Not IsNothing(item) Then
            If Not item.Tag = Nothing Then
                RaiseEvent ClickItem(item.Tag)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toolbar images switch layouts the same way as the context menu items.
    ''' </summary>
    Private Sub imgAlfabet_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()
    End Sub

    Private Sub imgTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

    ''' <summary>
    ''' Each layout's context menu has its own edit item; all three only raise ClickEdit for the
    ''' host to handle.
    ''' </summary>
    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmTRatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmICOatagrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Each layout's hide item toggles the shared options.HidePanels setting.
    ''' </summary>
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
    ''' Syncs the check mark with options.HidePanels each time the menu's visibility changes, since
    ''' another menu may have toggled it.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub

    Private Sub cmTR_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels Then
            RmTRHid.IsChecked = True
        Else
            RmTRHid.IsChecked = False
        End If
    End Sub

    Private Sub cmICO_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels Then
            RmICOHid.IsChecked = True
        Else
            RmICOHid.IsChecked = False
        End If
    End Sub
    ''' <summary>
    ''' Flips the stored setting; the check marks pick it up the next time a menu opens.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

    ''' <summary>
    ''' Reloads through Load, returning to the stored layout and refreshing its data.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Me.Load()
    End Sub
End Class
