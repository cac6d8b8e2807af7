' A WPF user control for picking a mix in one of three layouts: an alphabetical list with a search
' box and group filter, a tree grouped by group name, or a panel of clickable blocks. Load picks
' the layout from options.ViewMix, and each load method ends in or calls setview, which shows that
' layout's controls, sets SelectionView and writes the choice back to options.ViewMix so the next
' Load reopens it. A chosen mix leaves the control through the ClickItem event; in the list this
' goes through OkClick, which also stores MixID and sets ReturnOk. The list's rows live in dvw and
' are replaced by the search box, the group combo and the alphabet click, each through
' mix.GetListMix with its own filter plus ExtraFilter.
Imports Crm
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Public Class CtrlMixSelection
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
    ''' <summary>
    ''' Current layout; IsItemSelected and GetMixID branch on it to decide which control holds the
    ''' selection, and setview is where it changes.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Data source for every query in this control: the list, tree and block rows and the group
    ''' names.
    ''' </summary>
    Public mix As New ClsMix
    ''' <summary>
    ''' True while the control changes GrpItems itself (Load, alphabet click), so
    ''' GrpItems_SelectionChanged skips its reload.
    ''' </summary>
    Dim _IsLoading As Boolean
    Dim dvw As DataView
    ''' <summary>
    ''' Row filter expression joined with " and " to every list-view query; empty means no extra
    ''' condition. The tree and block layouts query with an empty filter and do not use it.
    ''' </summary>
    Public ExtraFilter As String = ""
    Public Event ClickItem(ByVal MixID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    Dim _ReturnOk As Boolean

    Dim _mixid As New Guid
    ''' <summary>
    ''' Guid.Empty means no block chosen; only stpClicl sets it, and loadAlfabet and loadTreeview
    ''' clear it.
    ''' </summary>
    Dim blockGuid As Guid 'blok van de dubbelgeelckte menuitem
    ''' <summary>
    ''' Expects the sender to be a Border whose Tag holds a mix Guid; ShowToolTip does the rest.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim i As New Border

        i = sender
        ShowToolTip(i.Tag)
    End Sub
    ''' <summary>
    ''' Fills the description panel for the given mix. When the mix's description is blank after
    ''' trimming, the group's text is used instead: group "Sales" with description "North" gives
    ''' "Sales: North", a group with no description gives just "Sales", and a group that cannot be
    ''' fetched gives an empty text. If the mix itself cannot be fetched the panel keeps its
    ''' previous contents.
    ''' </summary>
    Public Sub ShowToolTip(ByVal G As Guid)
        Dim c As New ClsMix
        If c.Fetch(G) Then
            If Trim(c.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = c.Name
                txtDescription.Text = c.Description
            Else
                Dim omsch As String = ""
                Dim grp As New ClsGroups
                If grp.Fetch(c.GroupID) Then
                    If grp.Description <> "" Then
                        omsch = grp.GroupName + ": " + grp.Description
                    Else
                        omsch = grp.GroupName
                    End If
                End If
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = c.Name
                txtDescription.Text = omsch

            End If
        End If

    End Sub

    ''' <summary>
    ''' A left-button release on the list confirms the current row; OkClick ignores it when no row
    ''' is selected.
    ''' </summary>
    Private Sub LstMix_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMix.MouseUp
        If e.ChangedButton = MouseButton.Left Then
            OkClick()
        End If

    End Sub
    Private Sub LstMix_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMix.SelectionChanged
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' ViewMix 0 is alphabetical, 1 tree, 2 blocks, and any other stored value falls back to
    ''' alphabetical. _IsLoading must be set before loadAlfabet, which sets GrpItems.SelectedIndex
    ''' and would otherwise trigger a sorted reload.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        Select Case options.ViewMix
            Case 0 To 2
                Select Case options.ViewMix
                    Case 0
                        loadAlfabet()
                    Case 2
                        loadBlocks()
                    Case 1
                        loadTreeview()
                End Select
            Case Else
                loadAlfabet()
        End Select
        LstMix.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    ''' <summary>
    ''' Binds the list to all rows matching ExtraFilter and rebuilds the group combo. The combo is
    ''' shown only when GetGroupName returns two or more groups; index 0, "Everything", means no
    ''' group filter, so later code relies on group names starting at index 1.
    ''' </summary>
    Public Function loadAlfabet()
        blockGuid = Guid.Empty
        dvw = mix.GetListMix(ExtraFilter)
        LstMix.DataContext = dvw
        GrpItems.Items.Clear()
        'groupitems
        Dim dvg As DataView = mix.GetGroupName
        If dvg.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i As Integer = 0 To dvg.Count - 1
                GrpItems.Items.Add(dvg(i)("GroupName"))
            Next i
            ' Outside Load this raises GrpItems_SelectionChanged. That handler reloads the list
            ' with ExtraFilter, sorted by name, in place of the view loaded above.
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = Windows.Visibility.Visible
        Else
            GrpItems.Visibility = Windows.Visibility.Collapsed
        End If
        setview(viewLayout.Alfabet)
    End Function
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()

    End Sub

    ''' <summary>
    ''' Tree items count only when their Tag is set, which is true for mix nodes and not for group
    ''' headers. The block layout counts a selection once a block has been clicked.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
                Dim row As TreeViewItem = TrvMix.SelectedItem
                If row IsNot Nothing Then
                    If Not row.Tag = Nothing Then
                        Return True
                    End If
                End If
                Return False
            Case viewLayout.Alfabet
                If LstMix.SelectedIndex <> -1 Then
                    Return True
                End If
                Return False

            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function
    ''' <summary>
    ''' Returns Guid.Empty when the current layout has no selection, because gd keeps its default
    ''' value.
    ''' </summary>
    Function GetMixID() As Guid
        Dim gd As Guid
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstMix.SelectedIndex <> -1 Then
                    Dim rs As DataRowView = LstMix.SelectedItem
                    Dim mixguid As New Guid(ClsGuid.ToGuid(rs.Item("MixID")))
                    Return mixguid


                End If
            Case viewLayout.Tree
                Dim row As TreeViewItem = TrvMix.SelectedItem
                If row IsNot Nothing Then
                    If Not row.Tag = Nothing Then
                        gd = row.Tag
                    End If
                End If
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    gd = blockGuid
                End If
        End Select
        Return gd
    End Function
    ''' <summary>
    ''' Stores the id in MixID before raising ClickItem, so handlers can read MixID, and sets
    ''' ReturnOk only after the event. The check uses the list's SelectedIndex whatever the current
    ''' layout is.
    ''' </summary>
    Sub OkClick()
        If LstMix.SelectedIndex <> -1 Then
            MixID = GetMixID()
            RaiseEvent ClickItem(MixID)
            ReturnOk = True
        End If

    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property MixID() As Guid
        Get
            Return _mixid

        End Get
        Set(ByVal value As Guid)
            _mixid = value
        End Set
    End Property

    ''' <summary>
    ''' Doubling single quotes keeps the text inside the LIKE literal: O'Neil becomes Name like
    ''' '%O''Neil%'. The search is combined with ExtraFilter but not with the group chosen in
    ''' GrpItems.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        txt = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = mix.GetListMix("Name like '%" & txt & "%' and " & ExtraFilter)
        Else
            dvw = mix.GetListMix("Name like '%" & txt & "%'")
        End If

        dvw.Sort = "Name"

        LstMix.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Resets the group combo to "Everything" under _IsLoading so its handler does not reload, then
    ''' reloads the list itself: all ExtraFilter rows, sorted by name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        dvw = mix.GetListMix(ExtraFilter)
        dvw.Sort = "Name"
        LstMix.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' Index 0 ("Everything") applies only ExtraFilter. Any other index filters on the group's name
    ''' with quotes doubled: group Bob's gives GroupName = 'Bob''s', then " and " plus ExtraFilter
    ''' when one is set. Focus returns to the search box after each change.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If Not _IsLoading Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = mix.GetListMix(ExtraFilter)
                dvw.Sort = "Name"
                LstMix.DataContext = dvw
            Else
                dvw = mix.GetListMix(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"
                LstMix.DataContext = dvw
            End If
            setFocusText()
        End If

    End Sub
    Private Sub CtrlMixSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()

    End Sub

    ''' <summary>
    ''' Enter confirms only when the search has narrowed the list to exactly one row: that row is
    ''' selected and passed to OkClick. With zero or several rows Enter does nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstMix.Items.Count = 1 Then
            LstMix.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    ''' <summary>
    ''' The three context menus (list, tree, icons) each offer the same three layout switches, so
    ''' every handler below maps onto loadAlfabet, loadTreeview or loadBlocks.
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
    Private Sub RmTRLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmTRLayTree_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmTRLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRLayIcon.Click
        loadBlocks()
    End Sub
    Private Sub RmICOLayAlfabet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayAlfabet.Click
        loadAlfabet()
    End Sub

    Private Sub RmICOLayICOee_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayTree.Click
        loadTreeview()
    End Sub

    Private Sub RmICOLayIcon_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOLayIcon.Click
        loadBlocks()
    End Sub
    ''' <summary>
    ''' Builds one block per mix from the unfiltered list. The icon is options.Mapicons plus the
    ''' MixID plus ".jpg" when that file exists, otherwise the type icon for the row's TypeLink.
    ''' blockGuid is not cleared here, so an earlier block click still counts as the selection.
    ''' </summary>
    Public Function loadBlocks()
        SelectionView = viewLayout.Block
        'loadblocks
        setview(viewLayout.Block)

        Dim ds As DataView
        Dim img As String
        Dim group As String = ""
        ds = mix.GetListMix("")

        img = "./Resources/Orgchart.png"
        StpBlocks.Children.Clear()
        Dim counter As Integer
        For counter = 0 To ds.Count - 1
            Dim im As String
            im = options.Mapicons & ds(counter)("MixID").ToString & ".jpg"
            If Not System.IO.File.Exists(im) Then

                im = TreeviewHelp.GetMixicon(CInt(ds(counter)("TypeLink")))


            End If
            Dim bl As New block
            bl.Margin = New Thickness(5)
            bl.Setimage(im)
            bl.setText(CStr(ds(counter)("Name")))
            ' Description may be DBNull; CStr on it would fail, so the tooltip is set only for
            ' real values.
            If Not IsDBNull(ds(counter)("Description")) Then
                bl.setTOoltip(CStr(ds(counter)("Description")))
            End If
            bl.GuidITem = ds(counter)("MixID")
            ' A click selects the mix at once through stpClicl; hovering shows its description
            ' through BlockMouseEnter.
            AddHandler bl.ClickOnBlock, AddressOf stpClicl
            AddHandler bl.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(bl)

        Next
    End Function

    ''' <summary>
    ''' Groups rows under one node per group name. Sorting on GroupsGroupName makes rows of the same
    ''' group adjacent, so a new group node is needed only when the name differs from the previous
    ''' row's: rows in groups A, A, B give two group nodes with two and one items.
    ''' </summary>
    Public Function loadTreeview()

        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)

        Dim group As String = ""
        Dim ds As DataView = mix.GetListMix("")
        ds.Sort = "GroupsGroupName"
        TrvMix.Items.Clear()
        Dim img As String
        Dim imgtree As String
        img = "./Resources/Orgchart.png"
        imgtree = "./Resources/Orgchart.png"


        Dim counter As Integer

        Dim tritem As TreeViewItem
        Dim trvgroup As TreeViewItem
        For counter = 0 To ds.Count - 1
            ds.Sort = "GroupsGroupName"
            Dim groupname As String = ""
            If Not IsDBNull(ds.Item(counter)("GroupsGroupName")) Then
                groupname = ds.Item(counter)("GroupsGroupName")
            Else
                ' Rows without a group are shown under a node named "Unknown".
                groupname = "Unknown"

            End If

            ' The counter = 0 test makes the first row always open a group, so trvgroup is
            ' assigned before any item is added to it.
            If counter = 0 Or (counter > 0 And Not (group = groupname)) Then
                trvgroup = New TreeViewItem
                Dim stp As New StackPanel
                stp.Orientation = Orientation.Horizontal
                trvgroup.Header = TreeviewHelp.getStackPanel(imgtree, groupname)
                TrvMix.Items.Add(trvgroup)
                group = groupname
            End If
            tritem = New TreeViewItem
            AddHandler tritem.MouseEnter, AddressOf treeitemMouseEnter
            Dim im As String
            ' Same icon lookup as in loadBlocks: a per-mix .jpg if present, else the icon for
            ' TypeLink.
            im = options.Mapicons & ds.Item(counter)("MixID").ToString & ".jpg"
            If Not System.IO.File.Exists(im) Then
                im = TreeviewHelp.GetMixicon(CInt(ds(counter)("TypeLink")))


            End If
            tritem.Header = TreeviewHelp.getStackPanel(im, CStr(ds.Item(counter)("Name")))
            ' Only mix items get a Tag; the tree handlers, IsItemSelected and GetMixID use a set
            ' Tag to tell items from group headers.
            tritem.Tag = ds.Item(counter)("MixID")
            trvgroup.Items.Add(tritem)

        Next

    End Function
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub
    ''' <summary>
    ''' Group headers have no Tag and so show no description.
    ''' </summary>
    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim tr As TreeViewItem = sender
        If tr IsNot Nothing Then
            If Not tr.Tag = Nothing Then
                ShowToolTip(tr.Tag)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Raises ClickItem directly and does not go through OkClick, so MixID and ReturnOk are left
    ''' unchanged.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    ''' <summary>
    ''' Shows only the chosen layout's controls. Tree and block views hide the list with Hidden
    ''' rather than Collapsed. The choice is saved to options.ViewMix for the next Load.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)

        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstMix.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvMix.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet
                options.ViewMix = viewLayout.Alfabet
            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMix.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvMix.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block

                options.ViewMix = viewLayout.Block
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMix.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvMix.Visibility = Windows.Visibility.Visible
                options.ViewMix = viewLayout.Tree
        End Select
    End Function

    ''' <summary>
    ''' Selecting a mix node raises ClickItem straight away; selecting a group header does nothing.
    ''' </summary>
    Private Sub TrvMix_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles TrvMix.SelectedItemChanged
        Dim tr As TreeViewItem = TrvMix.SelectedItem
        If tr IsNot Nothing Then
            If Not tr.Tag = Nothing Then
                RaiseEvent ClickItem(tr.Tag)
            End If
        End If
    End Sub
    Private Sub imgAlfabet_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()

    End Sub

    Private Sub imgTree_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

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
    ''' Each time the menu is shown or hidden its hide item is re-checked from options.HidePanels,
    ''' so all three menus agree after setHide changes the setting.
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
    ''' Toggles the shared options.HidePanels setting; the three context menus read it back when
    ''' they are next shown.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If

    End Sub

    ''' <summary>
    ''' Reloads the control in the layout last saved in options.ViewMix.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
