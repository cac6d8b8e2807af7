' Lets the user pick a favorite from one of three interchangeable layouts: a searchable list with
' a group filter, a tree grouped by group name, or a panel of clickable blocks. Load chooses the
' layout from options.ViewFavorites, and each load method calls setview, which swaps panel
' visibility, records SelectionView and writes the layout back to options so the next Load opens
' the same one. The chosen favorite is read back through GetFavoriteID, which branches on
' SelectionView, and is reported to the host through ClickItem; ClickEdit and ClickClose only
' forward toolbar, menu and key gestures. Add, update and delete open a detail dialog or a confirm
' box and then rerun Load to refresh. The _IsLoading flag makes the group filter handler ignore
' index changes made while lists are being rebuilt.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports NorviTia

Partial Public Class CtrlFavoritesSelection
     Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Current layout, set by setview and the load methods; IsItemSelected and GetFavoriteID branch
    ''' on it to know where the selection lives.
    ''' </summary>
    Public SelectionView As viewLayout

    ''' <summary>
    ''' Shared data object used for list queries, passed to the detail dialog, and used as the Fetch
    ''' target by PossibleToDo and deleteItem, so a fetch replaces whatever record it held before.
    ''' </summary>
    Public favorites As New Crm.ClsFavorites
    ''' <summary>
    ''' True while lists or the group combo are rebuilt, so GrpItems_SelectionChanged ignores index
    ''' changes made in code.
    ''' </summary>
    Private _IsLoading As Boolean

    Public Event ClickItem(ByVal FavoriteID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()

    Private _ReturnOk As Boolean
    Private _favoriteid As New Guid
    ''' <summary>
    ''' Id of the last clicked block, the only selection state the Block layout has; loadAlfabet and
    ''' loadTreeview reset it to Guid.Empty.
    ''' </summary>
    Private blockGuid As Guid

    ''' <summary>
    ''' The sender must be a Border whose Tag holds a favorite Guid, otherwise the CType conversion
    ''' throws.
    ''' </summary>
    Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Dim brd As New Border
        brd = CType(sender, Border)
        ShowToolTip(brd.Tag)
    End Sub

    ''' <summary>
    ''' Uses its own ClsFavorites instance, so hovering does not change the record held in the
    ''' shared favorites field. When the favorite's description is blank after trimming, the group
    ''' text is shown instead, e.g. group "News" with description "Daily" gives "News: Daily". If
    ''' the group fetch fails, the description is blank; if the favorite fetch fails, the panel
    ''' keeps its previous text.
    ''' </summary>
    Public Sub ShowToolTip(ByVal G As Guid)
        Dim fav As New Crm.ClsFavorites
        If fav.Fetch(G) Then
            If Trim(fav.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = fav.Name
                txtDescription.Text = fav.Description
            Else
                Dim grp As Crm.ClsGroups
                Dim txt As String = ""
                grp = New Crm.ClsGroups
                If grp.Fetch(fav.GroupID) Then
                    If grp.Description <> "" Then
                        txt = grp.GroupName & ": " & grp.Description
                    Else
                        txt = grp.GroupName
                    End If
                End If
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = fav.Name
                txtDescription.Text = txt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a left-button release confirms the choice, so a right click can open the context menu
    ''' without selecting a favorite.
    ''' </summary>
    Private Sub LstFavorites_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstFavorites.MouseUp


        If e.ChangedButton = Input.MouseButton.Left Then OkClick()
    End Sub

    Private Sub LstFavorites_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstFavorites.SelectionChanged
    End Sub


    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Option value 1 gives the tree, 2 the blocks, and 0 or any other value the list. _IsLoading
    ''' stays true for the whole call, because loadAlfabet restores the value it found rather than
    ''' clearing it.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        Select Case options.ViewFavorites
            Case 0
                loadAlfabet()
            Case 2
                loadBlocks()
            Case 1
                loadTreeview()

            Case Else
                loadAlfabet()

               

        End Select
        ' Hidden rather than Collapsed keeps the edit image's space in the layout for
        ' non-administrators.
        If user.Administrator = False Then
            imgEdit.Visibility = Windows.Visibility.Hidden
        Else
            imgEdit.Visibility = Windows.Visibility.Visible
        End If
        If Not user.Administrator Then
            GridEditInvisible()
        Else
            SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            SptExtendedEditHeader.Visibility = Windows.Visibility.Visible
            BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible

        End If
        ' The list is taken out of the tab order, and setFocusText then puts focus in the search
        ' box.
        LstFavorites.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Loads the list through ExtraFilter in Sequence order and rebuilds the group combo. Saving
    ''' and restoring _IsLoading lets this run inside Load without ending Load's flag early, while a
    ''' direct menu call still suppresses the combo handler during the rebuild.
    ''' </summary>
    Public Function loadAlfabet()
        blockGuid = Guid.Empty
        Dim wasLoading As Boolean = _IsLoading
        _IsLoading = True

        dvw = favorites.GetListFavorites(ExtraFilter)


        dvw.Sort = "Sequence"
        LstFavorites.DataContext = dvw
        Me.GrpItems.Items.Clear()
        Dim dvwgrp As System.Data.DataView = favorites.GetGroupName()
        ' The combo is only shown with two or more groups; three groups give four entries,
        ' "Everything" plus one per group.
        If dvwgrp.Count > 1 Then
            Me.GrpItems.Items.Clear()
            Me.GrpItems.Items.Add("Everything")
            For i As Integer = 0 To dvwgrp.Count - 1
                Me.GrpItems.Items.Add(dvwgrp(i).Item("GroupName"))
            Next
            ' Setting index 0 raises SelectionChanged, but _IsLoading is true, so the handler
            ' exits and the Sequence order stays.
            Me.GrpItems.SelectedIndex = 0
            Me.GrpItems.Visibility = Windows.Visibility.Visible
        Else
            Me.GrpItems.Visibility = Windows.Visibility.Collapsed
        End If

        setview(viewLayout.Alfabet)
        _IsLoading = wasLoading
    End Function
    ''' <summary>
    ''' Administrators always pass. Other users pass only when they own the selected favorite and it
    ''' is marked private; otherwise a message is shown. The check loads the selected record into
    ''' the shared favorites field as a side effect.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then
            Return True
        Else
            favorites.Fetch(GetFavoriteID)
            If favorites.UserID = user.UserID And favorites.PrivateItem = True Then
                Return True
            Else
                clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Focuses the search control first, then calls its own focus method so the caret lands in its
    ''' text box.
    ''' </summary>
    Public Sub setFocusText()

        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()

    End Sub

    ''' <summary>
    ''' In the tree, group nodes have no Tag, so selecting a group counts as no selection. When no
    ''' branch returns a value, the Boolean default False is returned.
    ''' </summary>
    Public Function IsItemSelected() As Boolean

        Select Case SelectionView
            Case viewLayout.Tree
                Dim o As TreeViewItem = CType(TrvFavorites.SelectedItem, TreeViewItem)

                If Not o Is Nothing Then
                    If Not o.Tag = Nothing Then
                        Return True
                    End If

                End If
            Case viewLayout.Alfabet
                If LstFavorites.SelectedIndex <> -1 Then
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
    ''' The list reads the FavoriteID column of the selected DataRowView, the tree reads the node
    ''' Tag, and the blocks read blockGuid. When nothing is selected, the Guid default, Guid.Empty,
    ''' is returned.
    ''' </summary>
    Function GetFavoriteID() As Guid
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstFavorites.SelectedIndex <> -1 Then
                    Dim drv As System.Data.DataRowView = LstFavorites.SelectedItem
                    Dim G As New Guid(Crm.ClsGuid.ToGuid(drv.Item("FavoriteID")))

                    Return G
                End If

            Case viewLayout.Tree
                Dim vwti As TreeViewItem = TrvFavorites.SelectedItem
                If Not vwti Is Nothing Then
                    If Not vwti.Tag = Nothing Then
                        Dim g As Guid = vwti.Tag

                        Return g
                    End If

                End If
            Case viewLayout.Block
                If Not blockGuid = Guid.Empty Then
                    Return blockGuid

                End If
        End Select
     
    End Function
    ''' <summary>
    ''' Acts only when the list has a selection. It stores the id in FavoriteID, raises ClickItem,
    ''' and sets ReturnOk so the host can check afterwards that a choice was made.
    ''' </summary>
    Sub OkClick()
        If LstFavorites.SelectedIndex <> -1 Then
            FavoriteID = GetFavoriteID()
            RaiseEvent ClickItem(FavoriteID)
            ReturnOk = True

        End If

    End Sub
    Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Property FavoriteID() As Guid
        Get
            Return _favoriteid
        End Get
        Set(ByVal value As Guid)
            _favoriteid = value
        End Set
    End Property


    ''' <summary>
    ''' Extra DataView filter expression joined with "and" to each list and group query; an empty
    ''' string adds no restriction.
    ''' </summary>
    Public ExtraFilter As String = ""
    ''' <summary>
    ''' The view currently bound to the list; each search, group change or reload replaces it.
    ''' </summary>
    Dim dvw As System.Data.DataView
    ''' <summary>
    ''' Doubling single quotes keeps a typed apostrophe inside the filter's string literal, e.g.
    ''' O'Neil becomes Name like '%O''Neil%'. Results are sorted by Name, unlike the Sequence order
    ''' of loadAlfabet.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If Not ExtraFilter = "" Then
            dvw = favorites.GetListFavorites("Name like '%" & safeTxt & "%' and " & ExtraFilter)


        Else
            dvw = favorites.GetListFavorites("Name like '%" & safeTxt & "%'")
        End If
        dvw.Sort = "Name"
        LstFavorites.DataContext = dvw
    End Sub
    ''' <summary>
    ''' The combo is reset to "Everything" with _IsLoading set, so its handler does not query a
    ''' second time; the full list is then loaded once, sorted by Name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If

        dvw = favorites.GetListFavorites(ExtraFilter)
        Me.dvw.Sort = "Name"
        LstFavorites.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub HpExtendededit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' The tunnelling preview event catches the click even when a child element of the footer would
    ''' handle it.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub


    Private Sub imgUpdateExt2_MouseLeftButtonDown2(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Index 0 is "Everything" and loads the list with only ExtraFilter. Any other entry filters on
    ''' GroupName with quotes doubled, e.g. "Work" with ExtraFilter "Active = 1" gives " GroupName =
    ''' 'Work' and Active = 1". Focus then returns to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If _IsLoading = True Then Exit Sub

        If GrpItems.SelectedIndex = 0 Then
            dvw = favorites.GetListFavorites(ExtraFilter)

            Me.dvw.Sort = "Name"
            LstFavorites.DataContext = dvw

        Else
            dvw = favorites.GetListFavorites(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter = "", "", " and " & ExtraFilter))
            Me.dvw.Sort = "Name"
            LstFavorites.DataContext = dvw
        End If

        

        setFocusText()

       

    End Sub

    Private Sub CtrlFavoritesSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Opens the detail dialog in add mode with GroupID set to the default group and the shared
    ''' favorites object attached. The dialog signals success through Tag "OK"; the control then
    ''' reloads and selects the last row of the list.
    ''' </summary>
    Public Sub AddNewITem()
        Dim scr As New ScrFavoritesDetail
        Dim grp As New Crm.ClsGroups
        scr.DefaulValues.Add("GroupID", grp.GetDefaultID)
        scr.Favorites = favorites
        scr.Owner = Window.GetWindow(Me)
        scr.StatusAddNew()
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            Load()
            LstFavorites.SelectedIndex = LstFavorites.Items.Count - 1
        End If


       

    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Runs in this order: selection check, rights check, then a fetch so the confirmation can show
    ''' the record's name. A failed delete shows the object's ErrorMessage; a successful one reloads
    ''' the control.
    ''' </summary>
    Public Sub deleteItem()
        If Not IsItemSelected() Then Exit Sub
        If PossibleToDo() = False Then Exit Sub
        favorites.Fetch(GetFavoriteID)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & favorites.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) Then
            If Not favorites.Delete() Then
                MsgBox(favorites.ErrorMessage)
            Else
                Load()

            End If

        End If

    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' The list index is saved before the dialog opens, because Load rebinds the list; the same
    ''' index is selected again after a successful edit.
    ''' </summary>
    Public Sub UptdateItem()
        If IsItemSelected() = False Then Exit Sub
        If Not PossibleToDo() Then Exit Sub

        Dim ind As Integer = LstFavorites.SelectedIndex

        Dim scr As New ScrFavoritesDetail
        scr.Favorites = favorites
        scr.StatusUpdate(GetFavoriteID)
        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            Load()
            LstFavorites.SelectedIndex = ind

        End If

    End Sub
   

    ''' <summary>
    ''' Handled in the preview phase so the shortcuts still work while the search box has focus.
    ''' Comparing Modifiers with = matches Control alone, so Ctrl+Shift+U does not trigger.
    ''' </summary>
    Private Sub CtrlFavoritesSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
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
    ''' Enter in the search box chooses automatically only when exactly one match is left.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstFavorites.Items.Count = 1 Then
            LstFavorites.SelectedIndex = 0
            OkClick()
        End If

    End Sub
    ''' <summary>
    ''' The list, tree (RmTR) and icon (RmICO) context menus each offer the same three layout
    ''' switches.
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
    ''' Ignores ExtraFilter and builds one block per favorite in Sequence order. The icon is taken
    ''' from a jpg named after the FavoriteID in options.Mapicons, else from GetPictureFromUrlTag
    ''' for the Url, else from the bundled link image.
    ''' </summary>
    Public Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)

        Dim dvwGroups As String = ""

        Dim dvw As System.Data.DataView = favorites.GetListFavorites("")

        Dim file_world As String = "./Resources/link.png"

        ' Clearing first stops blocks from stacking up when the layout is chosen again.
        StpBlocks.Children.Clear()
        dvw.Sort = "Sequence"
        For i As Integer = 0 To dvw.Count - 1
            Dim pad = options.Mapicons & dvw(i).Item("FavoriteID").ToString & ".jpg"
            If System.IO.File.Exists(pad) = False Then
                pad = GetPictureFromUrlTag(dvw(i).Item("Url").ToString)
                If pad = "" Then

                    pad = file_world
                End If

            End If


            Dim blk As New block
            blk.Margin = New Thickness(5)
            blk.Setimage(pad)

            blk.setText(dvw(i).Item("Name"))
            ' A DBNull description leaves the block without a tooltip instead of failing the
            ' conversion.
            If Not IsDBNull(dvw(i).Item("Description")) Then

                blk.setTOoltip(dvw(i).Item("Description"))
            End If

            blk.GuidITem = dvw(i).Item("FavoriteID")

            ' A block click records the id through stpClicl, and mouse enter shows the description
            ' panel.
            AddHandler blk.ClickOnBlock, AddressOf Me.stpClicl
            AddHandler blk.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(blk)
        Next


    End Function
    ''' <summary>
    ''' Sorting by GroupsGroupName puts rows of one group next to each other, so a group node is
    ''' added each time the name differs from the row before. For example, rows A, A, B give node A
    ''' with two children and node B with one. A DBNull group is labelled "Unknown".
    ''' </summary>
    Public Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)

        Dim dvwGroups As String = ""

        Dim dvw As System.Data.DataView = favorites.GetListFavorites("")

        dvw.Sort = "GroupsGroupName"
        TrvFavorites.Items.Clear()
        Dim file_world As String = "./Resources/link.png"
        Dim file_folder As String = "./Resources/link.png"

        Dim lasgroup As String = ""
        Dim vwtp As TreeViewItem

        For i As Integer = 0 To dvw.Count - 1


            dvw.Sort = "GroupsGroupName"


            Dim groupname As String = ""
            If Not IsDBNull(dvw(i).Item("GroupsGroupName")) Then
                groupname = dvw(i).Item("GroupsGroupName")

            Else
                groupname = "Unknown"

            End If
            ' Row 0 always creates a node, so vwtp is set before the first child is added to it.
            If i = 0 Or (i > 0 And lasgroup <> groupname) Then
                vwtp = New TreeViewItem
                Dim stp As New StackPanel
                stp.Orientation = Orientation.Horizontal

              
                vwtp.Header = TreeviewHelp.getStackPanel(file_folder, groupname)

                TrvFavorites.Items.Add(vwtp)
                lasgroup = groupname

            End If
            Dim vwtp2 As New TreeViewItem

            AddHandler vwtp2.MouseEnter, AddressOf treeitemMouseEnter

            Dim pad = options.Mapicons & dvw(i).Item("FavoriteID").ToString & ".jpg"
            If System.IO.File.Exists(pad) = False Then
                pad = GetPictureFromUrlTag(dvw(i).Item("Url").ToString)
                If pad = "" Then

                    pad = file_world
                End If

            End If

            vwtp2.Header = TreeviewHelp.getStackPanel(pad, dvw(i).Item("Name"))
            ' Only child nodes get a Tag, which is how selection and hover tell favorites apart
            ' from group headers.
            vwtp2.Tag = dvw(i).Item("FavoriteID")
            vwtp.Items.Add(vwtp2)
        Next

    End Function
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub

    ''' <summary>
    ''' Group headers have no Tag and are skipped, so hovering them leaves the description panel
    ''' unchanged.
    ''' </summary>
    Public Sub treeitemMouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        Dim str As TreeViewItem = CType(sender, TreeViewItem)

        If Not str Is Nothing Then
            If Not str.Tag = Nothing Then

                ShowToolTip(str.Tag)

            End If

        End If

    End Sub


    ''' <summary>
    ''' Records the block id so IsItemSelected, GetFavoriteID, update and delete work in the Block
    ''' layout, then reports the choice to the host.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)

    End Sub
    ''' <summary>
    ''' Values match the integers stored in options.ViewFavorites and tested in Load: 0 list, 1
    ''' tree, 2 blocks.
    ''' </summary>
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
    ''' <summary>
    ''' Shows one layout's panels and hides the others, then sets SelectionView and saves the choice
    ''' to options. The list layout collapses the tree and blocks, while the other layouts hide the
    ''' list with Hidden, which keeps its space reserved.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstFavorites.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvFavorites.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet

                options.ViewFavorites = viewLayout.Alfabet

            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstFavorites.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvFavorites.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block

                options.ViewFavorites = viewLayout.Block
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstFavorites.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree

                TrvFavorites.Visibility = Windows.Visibility.Visible
                options.ViewFavorites = viewLayout.Tree


        End Select

    End Function

    ''' <summary>
    ''' Choosing a favorite node raises ClickItem at once, unlike the list, which waits for the
    ''' mouse button release.
    ''' </summary>
    Private Sub TrvFavorites_SelectedItemChanged(sender As System.Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles TrvFavorites.SelectedItemChanged
        Dim o As TreeViewItem = CType(TrvFavorites.SelectedItem, TreeViewItem)

        If Not o Is Nothing Then
            If Not o.Tag = Nothing Then
                RaiseEvent ClickItem(o.Tag)

            End If

        End If

    End Sub

    Private Sub imgAlfabet_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgAlfabet.MouseDown
        loadAlfabet()
    End Sub

    Private Sub imgIcon_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgIcon.MouseDown
        loadBlocks()
    End Sub

    Private Sub imgTree_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgTree.MouseDown
        loadTreeview()
    End Sub

    Private Sub RmAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub RmTRAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmTRAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmTRUpdate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmTRUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmTRDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmTRDelete.Click
        deleteItem()
    End Sub

    Private Sub RmICOAddNew_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmICOAddNew.Click
        AddNewITem()
    End Sub

    Private Sub Rmatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmTRatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmICOatagrid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub RmHid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmHid.Click
        setHide()
    End Sub

    Private Sub RmIcohid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmICOHid.Click
        setHide()
    End Sub

    Private Sub RmTRhid_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles RmTRHid.Click

        setHide()
    End Sub

    ''' <summary>
    ''' Each context menu syncs its hide item's check mark with options.HidePanels when its
    ''' visibility changes, because setHide only flips the option.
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
    ''' Only flips the stored option; nothing in this control reads it back apart from the menu
    ''' check marks.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub

    ''' <summary>
    ''' Reloads the control in the layout stored in options.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

End Class
