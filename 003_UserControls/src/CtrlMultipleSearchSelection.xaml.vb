' Lets the user pick one saved multiple-search record in one of three layouts: an alphabetical
' list with a text search and a group filter, a tree grouped by group name, or a panel of icon
' blocks. Load reads the stored layout from options and calls the matching loader. Each loader
' fills its own control from multiplesearch.GetListMultipleSearch and calls setview, which
' switches visibility, sets SelectionView and writes the layout back to options. The chosen record
' reaches the host through the ClickItem event, and in the list layout also through
' MultipeSearchID and ReturnOk. _IsLoading stops GrpItems_SelectionChanged from re-querying while
' the group combo is being filled or reset.
Imports System.Data
Imports System.Windows.Markup
Imports System.IO.Path
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class CtrlMultipleSearchSelection

#Region "Declarations"
    ''' <summary>
    ''' Active layout; IsItemSelected and GetMultipeSearchID branch on it, and it is written by
    ''' setview, loadBlocks and loadTreeview.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared data source for every query in this control, in all three layouts.
    ''' </summary>
    Public multiplesearch As New Crm.ClsMultipleSearch
    ''' <summary>
    ''' True while lists are being filled or reset; GrpItems_SelectionChanged does nothing while it
    ''' is set.
    ''' </summary>
    Dim _IsLoading As Boolean
    ''' <summary>
    ''' View currently bound to LstMultipleSearch; each search or group change replaces it.
    ''' </summary>
    Dim dvw As DataView
    ''' <summary>
    ''' Alfabetsearch and GrpItems_SelectionChanged append this with " and ", and loadAlfabet passes
    ''' it alone. An expression containing "or" therefore needs its own parentheses. loadBlocks and
    ''' loadTreeview pass "" instead, so it does not affect those layouts.
    ''' </summary>
    Public ExtraFilter As String = "" ' add "(" & ")" if needed

#End Region

#Region "Events"
    ''' <summary>
    ''' Only OkClick writes this, and it only ever sets it to True.
    ''' </summary>
    Public Property ReturnOk As Boolean ' always test this variable
    ' becomes true in the click event if items had been selected
    Public Property MultipeSearchID As Guid
        Get
            Return _multipesearchid
        End Get
        Set(ByVal value As Guid)
            _multipesearchid = value
        End Set
    End Property
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum

    Event ClickItem(ByVal MultipeSearchID As Guid)
    Event ClickEdit()
    Event ClickClose()

#End Region

#Region "_multipesearchid"
    ''' <summary>
    ''' Backing field for MultipeSearchID; it starts as Guid.Empty.
    ''' </summary>
    Private _multipesearchid As New Guid
    ''' <summary>
    ''' Guid of the last clicked block, set by stpClicl. loadAlfabet and loadTreeview reset it to
    ''' Guid.Empty, and Guid.Empty means no block is chosen.
    ''' </summary>
    Private blockGuid As Guid
#End Region

#Region "Methods"

    ''' <summary>
    ''' Expects sender to be a Border whose Tag holds a Guid. The new Border created on the first
    ''' line is replaced at once by sender.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim img As New Border
        img = sender
        ShowToolTip(img.Tag)
    End Sub

    ''' <summary>
    ''' Fills the description panel for a record. If the record has a non-blank description, that
    ''' description is shown under its name. Otherwise the panel shows the group name, with ": " and
    ''' the group description when that is not empty; group "Sales" with description "Leads" gives
    ''' "Sales: Leads". If the record fetch fails, the panel is left as it was. If only the group
    ''' fetch fails, the text becomes empty.
    ''' </summary>
    Public Sub ShowToolTip(ByVal G As Guid)
        Dim temp As New Crm.ClsMultipleSearch
        If temp.Fetch(G) Then
            ' Trim makes a description of only spaces count as empty, so it falls through to the
            ' group text.
            If Trim(temp.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = temp.Name
                txtDescription.Text = temp.Description
            Else
                Dim empty As String = ""
                Dim clsgrp As New Crm.ClsGroups
                If clsgrp.Fetch(temp.GroupID) Then
                    If clsgrp.Description <> "" Then
                        empty = clsgrp.GroupName & ": " & clsgrp.Description
                    Else
                        empty = clsgrp.GroupName
                    End If
                End If
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = temp.Name
                txtDescription.Text = empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a left-button release commits the selection; releases of other buttons are ignored.
    ''' </summary>
    Private Sub LstMultipleSearch_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleSearch.MouseUp
        If e.ChangedButton = Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstMultipleSearch_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleSearch.SelectionChanged
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Keeps _IsLoading True for the whole load so that filling the group combo cannot start a
    ''' query. A stored layout value outside the enum falls back to the alphabetical list. The edit
    ''' image is shown only to administrators.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True

        Select Case options.ViewMultipleSearch
            Case viewLayout.Alfabet
                loadAlfabet()
            Case viewLayout.Tree
                loadTreeview()
            Case viewLayout.Block
                loadBlocks()
            Case Else
                loadAlfabet()
        End Select
        
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Hidden
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        LstMultipleSearch.IsTabStop = False

        setFocusText()

        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Hides the extended-edit header and footer; nothing in this class calls it, so only a host
    ''' can.
    ''' </summary>
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub


    ''' <summary>
    ''' Binds the list sorted by Sequence, while later searches and group changes sort by Name. The
    ''' group combo is rebuilt with "Everything" at index 0, so the real groups start at index 1.
    ''' _IsLoading is saved and restored rather than set to False, which keeps it True until Load
    ''' finishes when Load is the caller.
    ''' </summary>
    Function loadAlfabet()
        blockGuid = Guid.Empty
        dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)
        dvw.Sort = "Sequence"
        LstMultipleSearch.DataContext = dvw
        Dim wasLoading As Boolean = _IsLoading
        _IsLoading = True
        GrpItems.Items.Clear()

        Dim DtvGroups As DataView = multiplesearch.GetGroupName()
        ' The combo is shown only with two or more groups; three groups give four entries
        ' including "Everything". With zero or one group it is collapsed.
        If DtvGroups.Count > 1 Then

            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For H As Integer = 0 To DtvGroups.Count - 1
                GrpItems.Items.Add(DtvGroups(H)("GroupName"))
            Next

            ' Setting index 0 raises SelectionChanged, but _IsLoading is True here, so the handler
            ' skips it and the Sequence sort stays.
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
#End Region

#Region "event"

    ''' <summary>
    ''' In the tree only leaf nodes carry a Tag, so a selected group node counts as no selection. A
    ''' case that falls through returns the default False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
                Dim item As TreeViewItem = CType(TrvMultipleSearch.SelectedItem, TreeViewItem)
                If Not item Is Nothing Then
                    If Not item.Tag = Nothing Then
                        Return True
                    End If
                End If

            Case viewLayout.Alfabet
                If LstMultipleSearch.SelectedIndex <> -1 Then
                    Return True
                Else
                    Return False
                End If
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function

    ''' <summary>
    ''' In the list layout the Guid is read from the MultipeSearchID column of the selected
    ''' DataRowView. Any case that finds no selection falls out of the Select and returns
    ''' Guid.Empty, the default value for Guid.
    ''' </summary>
    Public Function GetMultipeSearchID() As Guid
        Select Case SelectionView

            Case viewLayout.Alfabet
                If LstMultipleSearch.SelectedIndex <> -1 Then ' select one
                    Dim drv As DataRowView = LstMultipleSearch.SelectedItem
                    Dim ID As New Guid(Crm.ClsGuid.ToGuid(drv("MultipeSearchID")))
                    Return ID
                End If

            Case viewLayout.Tree
                Dim item As TreeViewItem = CType(TrvMultipleSearch.SelectedItem, TreeViewItem)
                If Not item Is Nothing Then
                    If Not item.Tag = Nothing Then
                        Return item.Tag
                    End If
                End If

            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return blockGuid
                End If

        End Select
    End Function

    ''' <summary>
    ''' Tests the list's SelectedIndex whatever SelectionView is. MultipeSearchID is set before
    ''' ClickItem is raised so handlers can read it, and ReturnOk becomes True only after the
    ''' handlers return.
    ''' </summary>
    Sub OkClick()
        If LstMultipleSearch.SelectedIndex <> -1 Then ' select one
            MultipeSearchID = GetMultipeSearchID()
            RaiseEvent ClickItem(MultipeSearchID)
            ReturnOk = True
        End If

    End Sub
#End Region

#Region "Alfabet Search"

    ''' <summary>
    ''' Re-queries on each search change with a Name LIKE '%text%' filter. Single quotes are doubled
    ''' so the text stays one string literal; O'Brien becomes 'O''Brien'. This replaces any group
    ''' filter chosen in GrpItems without resetting the combo.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = multiplesearch.GetListMultipleSearch("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = multiplesearch.GetListMultipleSearch("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"
        LstMultipleSearch.DataContext = dvw


    End Sub

    ''' <summary>
    ''' Resets the list to every record sorted by Name. _IsLoading is set so that moving the combo
    ''' back to index 0 does not run a second query.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)
        dvw.Sort = "Name"
        LstMultipleSearch.DataContext = dvw
        _IsLoading = False
    End Sub
#End Region

#Region "control events button "

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown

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
    ''' Index 0 ("Everything") loads all rows, and any other index filters on GroupName with quotes
    ''' doubled. For example, "Sales" with ExtraFilter "(Active = 1)" gives " GroupName = 'Sales'
    ''' and (Active = 1)". Focus then goes back to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If Not _IsLoading Then

            If GrpItems.SelectedIndex = 0 Then ' everything
                dvw = multiplesearch.GetListMultipleSearch(ExtraFilter)
                dvw.Sort = "Name"
                LstMultipleSearch.DataContext = dvw
            Else
                dvw = multiplesearch.GetListMultipleSearch(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"
                LstMultipleSearch.DataContext = dvw
            End If

            setFocusText()
        End If
    End Sub

#End Region

#Region "event "
    Private Sub CtrlMultipleSearchSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

#End Region

#Region "Enter Click select one in list"
    ''' <summary>
    ''' Enter commits only when exactly one row is listed; with zero or several rows nothing
    ''' happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstMultipleSearch.Items.Count = 1 Then
            LstMultipleSearch.SelectedIndex = 0
            OkClick()
        End If
    End Sub
#End Region

#Region "view "

#Region "context menus "

    ''' <summary>
    ''' The list, tree and icon context menus each have the same three layout entries, and each
    ''' entry calls the matching loader.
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
#End Region

#Region "Blocks"

    ''' <summary>
    ''' Lists every record sorted by Sequence, ignoring ExtraFilter. It clears the panel first so a
    ''' reload does not duplicate blocks. Each block's ClickOnBlock goes to stpClicl and its
    ''' Mousenter goes to BlockMouseEnter. Unlike the other loaders, it leaves blockGuid unchanged.
    ''' </summary>
    Function loadBlocks()

        SelectionView = viewLayout.Block
        setview(viewLayout.Block)
        Dim dt As DataView = multiplesearch.GetListMultipleSearch("")
        Dim defaulticon = "./Resources/searchplus.png"
        Dim temppath As String
        StpBlocks.Children.Clear()

        dt.Sort = "Sequence"
        For H As Integer = 0 To dt.Count - 1
            ' options.Mapicons is joined directly to "<guid>.jpg" with no separator, so it must
            ' end in one. If the file is missing, the bundled default icon is used.
            temppath = options.Mapicons & dt(H)("MultipeSearchID").ToString & ".jpg"
            If Not File.Exists(temppath) Then
                temppath = defaulticon
            End If

            Dim obj As New block
            obj.Margin = New Thickness(5)
            obj.Setimage(temppath)
            obj.setText(dt(H)("Name"))
            If Not IsDBNull(dt(H)("Description")) Then
                obj.setTOoltip(dt(H)("Description"))
            End If
            obj.GuidITem = dt(H)("MultipeSearchID")
            AddHandler obj.ClickOnBlock, AddressOf stpClicl
            AddHandler obj.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(obj)

        Next
    End Function

#End Region

    ''' <summary>
    ''' Rows are sorted by GroupsGroupName so each group's rows are adjacent. A group node is made
    ''' whenever a row's group differs from the previous row's, tracked in cat. Group nodes get no
    ''' Tag, while each leaf's Tag holds its Guid; IsItemSelected, GetMultipeSearchID and the
    ''' selection and hover handlers rely on that difference.
    ''' </summary>
    Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)
        Dim dt As DataView = multiplesearch.GetListMultipleSearch("")
        Dim temp As String
        Dim groupname As String
        ' sort by category

        dt.Sort = "GroupsGroupName"

        TrvMultipleSearch.Items.Clear()
        Dim defaulticon = "./Resources/searchplus.png"
        Dim defaulticongroup = "./Resources/searchplus.png"
        Dim itm2 As TreeViewItem
        Dim itm As TreeViewItem
        Dim cat As String = ""
        For H As Integer = 0 To dt.Count - 1
            dt.Sort = "GroupsGroupName"
            groupname = ""


            ' A null group name is shown under "Unknown".
            If Not IsDBNull(dt(H)("GroupsGroupName")) Then
                groupname = dt(H)("GroupsGroupName")
            Else
                groupname = "Unknown"
            End If


            ' H = 0 makes sure itm2 exists before the first leaf is added. Groups A, A, B produce
            ' two group nodes, with A holding two leaves.
            If H = 0 Or (H > 0 And Not cat = groupname) Then

                itm2 = New TreeViewItem

                itm2.Header = TreeviewHelp.getStackPanel(defaulticongroup, groupname)
                TrvMultipleSearch.Items.Add(itm2)
                cat = groupname
            End If

            itm = New TreeViewItem
            AddHandler itm.MouseEnter, AddressOf treeitemMouseEnter
            ' Same icon lookup as in loadBlocks: Mapicons, then the Guid, then ".jpg", with the
            ' default icon when the file is missing.
            temp = options.Mapicons & dt(H)("MultipeSearchID").ToString & ".jpg"

            If Not File.Exists(temp) Then
                temp = defaulticon
            End If
            itm.Header = TreeviewHelp.getStackPanel(temp, dt(H)("Name"))
            itm.Tag = dt(H)("MultipeSearchID")
            itm2.Items.Add(itm)
        Next

    End Function

    ''' <summary>
    ''' Blocks pass their Guid directly, so no sender cast is needed, unlike itemMouseOver.
    ''' </summary>
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub

    ''' <summary>
    ''' Attached only to leaf nodes in loadTreeview, and the Tag check skips any node without a
    ''' Guid.
    ''' </summary>
    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As MouseEventArgs)
        Dim item As TreeViewItem = CType(sender, TreeViewItem)
        If Not item Is Nothing Then
            If Not item.Tag = Nothing Then
                ShowToolTip(item.Tag)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the block so IsItemSelected and GetMultipeSearchID can report it, then raises
    ''' ClickItem at once. A block click commits without OkClick, so MultipeSearchID and ReturnOk
    ''' are not set.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

#Region "set view   "
    ''' <summary>
    ''' The alphabetical layout collapses the blocks and the tree. The block and tree layouts hide
    ''' the list with Hidden, so it keeps its layout space, and collapse the search box and group
    ''' panel. Each case writes its layout to options.ViewMultipleSearch, which is what the next
    ''' Load opens.
    ''' </summary>
    Function setview(ByVal Tp As viewLayout)

        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstMultipleSearch.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvMultipleSearch.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet

                options.ViewMultipleSearch = viewLayout.Alfabet

            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMultipleSearch.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvMultipleSearch.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewMultipleSearch = viewLayout.Block

            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstMultipleSearch.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvMultipleSearch.Visibility = Windows.Visibility.Visible

                options.ViewMultipleSearch = viewLayout.Tree

        End Select

    End Function
#End Region

    ''' <summary>
    ''' Selecting a leaf commits it immediately through ClickItem; selecting a group node raises
    ''' nothing.
    ''' </summary>
    Private Sub TrvMultipleSearch_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvMultipleSearch.SelectedItemChanged
        Dim item As TreeViewItem = CType(TrvMultipleSearch.SelectedItem, TreeViewItem)
        If Not item Is Nothing Then
            If Not item.Tag = Nothing Then
                RaiseEvent ClickItem(item.Tag)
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
    ''' Each time the menu's visibility changes, the hide item's check mark is set from
    ''' options.HidePanels, so it matches a change made from one of the other menus.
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
    ''' Toggles options.HidePanels. In this class the flag is read only for the menu check marks.
    ''' </summary>
    Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
       
    End Sub

    ''' <summary>
    ''' Reloads in the stored layout, which setview last wrote, so this re-runs the query for the
    ''' layout on screen.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
#End Region

End Class
