' Lets the user browse RSS feed records in one of three layouts (an alphabetical list, a tree
' grouped by group name, or a panel of icon blocks), pick one, and add, edit or delete records.
' Load reads the stored layout from options.ViewRssFeed and calls loadAlfabet, loadTreeview or
' loadBlocks. Each of these calls setview, which shows the matching controls, sets SelectionView
' and writes the layout back to options. IsItemSelected and GetRssFeedID then read the current
' selection from whichever control SelectionView names. The selection reaches the host through the
' ClickItem event, and ClickEdit and ClickClose pass other requests on.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports NorviTia
Imports Crm
Imports DataAccess

Partial Public Class CtrlRssFeedSelection

    ''' <summary>
    ''' Names the layout that is showing. IsItemSelected and GetRssFeedID branch on it, and setview
    ''' keeps it in step with the visible controls.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object. PossibleToDo and deleteItem fetch the selected feed into it, it runs
    ''' the list queries, and it is passed to the detail dialog for add and update.
    ''' </summary>
    Public rssfeed As New Crm.ClsRssFeed
    ''' <summary>
    ''' While True, GrpItems_SelectionChanged does nothing, so setting the group combo from code
    ''' does not re-query and re-sort the list.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The DataView currently bound to LstRssFeed. Each filter or search replaces it with a fresh
    ''' query result.
    ''' </summary>
    Private dvw As DataView
    ''' <summary>
    ''' Row filter joined with " and " to the list-layout queries. An empty string means no extra
    ''' condition. loadBlocks and loadTreeview query with an empty filter and do not use it.
    ''' </summary>
    Public ExtraFilter As String = ""

    ''' <summary>
    ''' Hover handler for Border items whose Tag holds the feed Guid. The cast fails if the sender
    ''' is not a Border or its Tag is not a Guid.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim BrdItem As New Border
        BrdItem = DirectCast(sender, Border)
        ShowToolTip(CType(BrdItem.Tag, Guid))
    End Sub

    ''' <summary>
    ''' Fills the description panel for the feed with the given id. If the feed has a non-blank
    ''' description, that is shown. Otherwise the text falls back to its group as "GroupName:
    ''' Description", to the group name alone when the group has no description, or to an empty
    ''' string when the group cannot be fetched. If the feed itself cannot be fetched, the panel is
    ''' left unchanged.
    ''' </summary>
    Public Overloads Sub ShowToolTip(ByVal G As Guid)

        ' A local instance, so hovering does not overwrite the record held in the shared rssfeed
        ' field.
        Dim rssfeed As New Crm.ClsRssFeed
        If rssfeed.Fetch(G) Then

            If Trim(rssfeed.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = rssfeed.Name
                txtDescription.Text = rssfeed.Description
            Else
                Dim GroupDescription As String = ""
                Dim grp As New Crm.ClsGroups
                If grp.Fetch(rssfeed.GroupID) Then
                    If grp.Description <> "" Then
                        GroupDescription = grp.GroupName & ": " & grp.Description
                    Else
                        GroupDescription = grp.GroupName
                    End If
                End If

                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = rssfeed.Name
                txtDescription.Text = GroupDescription
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left-button release on the list confirms the selection through OkClick. A single click
    ''' therefore both selects a row and raises ClickItem.
    ''' </summary>
    Private Sub LstRssFeed_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstRssFeed.MouseUp
        If e.ChangedButton = Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstRssFeed_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstRssFeed.SelectionChanged

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Rebuilds the current layout from the stored option and sets the edit controls by the user's
    ''' Administrator flag. _IsLoading is raised for the whole run so the group combo reset inside
    ''' loadAlfabet keeps the list in Sequence order.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        ' The stored value is numeric: setview writes 0, 1 or 2, which match the enum order
        ' Alfabet, Tree, Block. Any other value falls back to the alphabetical list.
        Select Case options.ViewRssFeed
            Case viewLayout.Alfabet
                loadAlfabet()
            Case viewLayout.Block
                loadBlocks()
            Case viewLayout.Tree
                loadTreeview()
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
        ' Keyboard focus skips the list and goes to the search box through setFocusText.
        LstRssFeed.IsTabStop = False
        setFocusText()
        _IsLoading = False

    End Sub

    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Binds every feed that passes ExtraFilter to the list in Sequence order, then builds the
    ''' group combo. The combo is shown only when more than one group exists. Item 0, "Everything",
    ''' means no group filter, and each later item is a group name. Called outside Load, setting the
    ''' combo to index 0 can raise GrpItems_SelectionChanged, which re-queries the list and sorts it
    ''' by Name.
    ''' </summary>
    Public Function loadAlfabet()
        ' Clears any block picked earlier so it does not count as a selection in this layout.
        blockGuid = Guid.Empty
        dvw = rssfeed.GetListRssFeed(ExtraFilter)
        dvw.Sort = "Sequence"
        LstRssFeed.DataContext = dvw

        GrpItems.Items.Clear()
        Dim dvGroups As DataView = rssfeed.GetGroupName
        If dvGroups.Count > 1 Then
            ' Cleared again before filling; the earlier Clear already empties it for both
            ' branches.
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For f As Integer = 0 To dvGroups.Count - 1
                GrpItems.Items.Add(dvGroups(f)!GroupName)
            Next
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = Windows.Visibility.Visible
        Else
            GrpItems.Visibility = Windows.Visibility.Collapsed
        End If
        setview(CtrlRssFeedSelection.viewLayout.Alfabet)

    End Function

    ''' <summary>
    ''' Admins may always edit or delete. Anyone else may do so only for a private record whose
    ''' UserID is their own, and gets a message box when refused. As a side effect, the selected
    ''' feed is loaded into the shared rssfeed field.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then Return True

        rssfeed.Fetch(GetRssFeedID)
        If (rssfeed.UserID = user.UserID And rssfeed.PrivateItem = True) Then
            Return True
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))
            Return False
        End If

    End Function

    ''' <summary>
    ''' Gives keyboard focus to the search control and lets it place the caret in its text box.
    ''' </summary>
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal RssFeedID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()


    ''' <summary>
    ''' Reports whether the active layout has a feed selected. In Tree layout, group header nodes
    ''' carry no Tag, so only feed nodes count. A tree with no feed node selected falls out of the
    ''' Select and returns the Boolean default, False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        Select Case SelectionView
            Case viewLayout.Tree
                Dim tv As TreeViewItem = CType(TrvRssFeed.SelectedItem, TreeViewItem)
                If tv IsNot Nothing Then
                    If Not tv.Tag = Nothing Then
                        Return True
                    End If
                End If
            Case viewLayout.Alfabet

                If LstRssFeed.SelectedIndex <> -1 Then
                    Return True
                End If
                Return False
            Case viewLayout.Block
                ' Read as (blockGuid = Guid.Empty) = False, which is true once a block has been
                ' clicked.
                If blockGuid = Guid.Empty = False Then
                    Return True
                End If

                Return False
        End Select

    End Function

    ''' <summary>
    ''' Returns the selected feed's id for the active layout. When nothing is selected, the function
    ''' ends without a Return and yields the Guid default, Guid.Empty.
    ''' </summary>
    Public Function GetRssFeedID() As Guid
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstRssFeed.SelectedIndex <> -1 Then
                    Dim drv As DataRowView = CType(LstRssFeed.SelectedItem, DataRowView)
                    ' The RssFeedID column of the selected DataRowView is passed through
                    ' ClsGuid.ToGuid and then wrapped in a new Guid.
                    Return New Guid(Crm.ClsGuid.ToGuid(CType(drv!RssFeedID, Guid)))
                End If
            Case viewLayout.Tree
                Dim tv As TreeViewItem = CType(TrvRssFeed.SelectedItem, TreeViewItem)
                If tv IsNot Nothing Then
                    If Not tv.Tag = Nothing Then
                        Return CType(tv.Tag, Guid)
                    End If
                End If
            Case viewLayout.Block
                If blockGuid = Guid.Empty = False Then
                    Return blockGuid
                End If
        End Select
    End Function

    ''' <summary>
    ''' The guard checks only the list control. In Tree and Block layouts, selection is reported by
    ''' TrvRssFeed_SelectedItemChanged and stpClicl instead.
    ''' </summary>
    Public Sub OkClick()
        If LstRssFeed.SelectedIndex <> -1 Then
            RssFeedID = GetRssFeedID()
            RaiseEvent ClickItem(RssFeedID)
            ' Lets a host hosting the control in a dialog check afterwards whether a feed was
            ' chosen.
            ReturnOk = True
        End If
    End Sub

    Public Property ReturnOk As Boolean
    Private _rssfeedid As Guid = Nothing
    Public Property RssFeedID As Guid
        Get
            Return _rssfeedid
        End Get
        Set(ByVal value As Guid)
            _rssfeedid = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on each change of the search text. Single quotes are doubled so the text stays inside
    ''' the filter literal; "Joe's" becomes Name like '%Joe''s%'. With an ExtraFilter F, the filter
    ''' becomes that clause followed by " and F". Results are sorted by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = rssfeed.GetListRssFeed("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = rssfeed.GetListRssFeed("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If

        dvw.Sort = "Name"
        LstRssFeed.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Resets the list to all feeds passing ExtraFilter, sorted by Name. _IsLoading stops the combo
    ''' reset to "Everything" from running the same query twice.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If
        dvw = rssfeed.GetListRssFeed(ExtraFilter)
        dvw.Sort = "Name"
        LstRssFeed.DataContext = dvw
        _IsLoading = False

    End Sub

    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub


    Private Sub HpExtendededit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Runs only when the user changes the group, not during loads. Index 0, "Everything", uses
    ''' ExtraFilter alone. Any other index filters on the group name, with quotes doubled, so
    ''' "Kid's" gives GroupName = 'Kid''s', joined with " and " to ExtraFilter when one is set.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        ' Parsed as (_IsLoading = True) = False, meaning "not loading".
        If _IsLoading = True = False Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = rssfeed.GetListRssFeed(ExtraFilter)
                dvw.Sort = "Name"
                LstRssFeed.DataContext = dvw
            Else
                Dim grpFilter As String = " GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'"
                If ExtraFilter <> "" Then grpFilter = grpFilter & " and " & ExtraFilter
                dvw = rssfeed.GetListRssFeed(grpFilter)
                dvw.Sort = "Name"
                LstRssFeed.DataContext = dvw
            End If
            setFocusText()
        End If
    End Sub

    Private Sub CtrlRssFeedSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()

    End Sub

    ''' <summary>
    ''' Opens the detail dialog in add mode with the default group preset. A dialog Tag of "OK"
    ''' means it was saved; the layout is then reloaded and the last list row is selected.
    ''' </summary>
    Public Sub AddNewITem()


        Dim RssFeedDetail As New ScrRssFeedDetail
        Dim grp As New Crm.ClsGroups
        RssFeedDetail.DefaulValues.Add("GroupID", grp.GetDefaultID)
        RssFeedDetail.RssFeed = rssfeed

        RssFeedDetail.Owner = Window.GetWindow(Me)
        RssFeedDetail.StatusAddNew()
        RssFeedDetail.ShowDialog()
        If RssFeedDetail.Tag = "OK" Then
            Load()
            LstRssFeed.SelectedIndex = LstRssFeed.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()

    End Sub

    ''' <summary>
    ''' Needs a selection and edit rights. It then asks for confirmation by name, deletes, and
    ''' reloads on success or shows the record's error message on failure.
    ''' </summary>
    Public Sub deleteItem()
        If IsItemSelected() = False Then Exit Sub
        If PossibleToDo() = False Then Exit Sub

        rssfeed.Fetch(GetRssFeedID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & rssfeed.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then
            If rssfeed.Delete = False Then
                MsgBox(rssfeed.ErrorMessage)
            Else
                Load()
            End If
        End If

    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub


    ''' <summary>
    ''' Edits the selected feed in the detail dialog. The list index is saved first so the same row
    ''' position can be reselected after the reload that follows an "OK" close.
    ''' </summary>
    Public Sub UptdateItem()
        If IsItemSelected() = False Then Exit Sub
        If PossibleToDo() = False Then Exit Sub

        Dim CurrentIndex As Integer = LstRssFeed.SelectedIndex

        Dim RssFeedDetail As New ScrRssFeedDetail
        RssFeedDetail.RssFeed = rssfeed
        RssFeedDetail.StatusUpdate(GetRssFeedID)
        RssFeedDetail.Owner = Window.GetWindow(Me)
        RssFeedDetail.ShowDialog()
        If RssFeedDetail.Tag = "OK" Then
            Load()
            LstRssFeed.SelectedIndex = CurrentIndex
        End If

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts: Ctrl+U updates, Ctrl+A adds, Ctrl+D deletes, and Ctrl+L raises
    ''' ClickEdit. The check is for equality with Control, so a chord with another modifier held,
    ''' such as Ctrl+Shift+U, is ignored.
    ''' </summary>
    Private Sub CtrlRssFeedSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then
            deleteItem()
        End If

        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then
            RaiseEvent ClickEdit()
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter in the search box picks the result only when the search has narrowed the list
    ''' to exactly one row.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstRssFeed.Items.Count = 1 Then
            LstRssFeed.SelectedIndex = 0
            OkClick()
        End If
    End Sub

#Region "contextmenu"
    ''' <summary>
    ''' The context menus of the three layouts each have their own set of layout items (the plain,
    ''' TR and ICO names). All of them lead to the same three loaders.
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

#End Region

    ''' <summary>
    ''' The member order matters: the numeric values 0, 1 and 2 are what setview stores in
    ''' options.ViewRssFeed and what Load compares against.
    ''' </summary>
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum

    ''' <summary>
    ''' The feed id of the last block clicked. Blocks hold no selection of their own, so this stands
    ''' in for the selection in Block layout. loadAlfabet and loadTreeview reset it to Guid.Empty.
    ''' </summary>
    Dim blockGuid As Guid

#Region "icons"
    ''' <summary>
    ''' Rebuilds the block panel with one block per feed, in Sequence order, from an unfiltered
    ''' query. Each block's image is &lt;Mapicons&gt;&lt;RssFeedID&gt;.jpg when that file exists,
    ''' otherwise the bundled news.png. Clicks and hovers are routed to stpClicl and
    ''' BlockMouseEnter.
    ''' </summary>
    Public Function loadBlocks()

        SelectionView = CtrlRssFeedSelection.viewLayout.Block
        setview(viewLayout.Block)
        Dim dv As DataView
        Dim imagelocation As String
        Dim GuidTodo = ""
        dv = rssfeed.GetListRssFeed("")
        imagelocation = "./Resources/news.png"

        StpBlocks.Children.Clear()
        dv.Sort = "Sequence"
        For f = 0 To dv.Count - 1
            Dim imgl As String
            imgl = options.Mapicons & dv.Item(f)!RssFeedID.ToString & ".jpg"
            If IO.File.Exists(imgl) = False Then
                imgl = imagelocation
            End If

            Dim blck As New block
            blck.Margin = New Thickness(5)
            blck.Setimage(imgl)
            blck.setText(CStr(dv.Item(f)!Name))

            ' A feed with a null Description gets no tooltip text.
            If IsDBNull(dv.Item(f)!Description) = False Then
                blck.setTOoltip(CStr(dv.Item(f)!Description))
            End If

            blck.GuidITem = CType(dv.Item(f)!RssFeedID, Guid)

            AddHandler blck.ClickOnBlock, AddressOf stpClicl
            AddHandler blck.Mousenter, AddressOf BlockMouseEnter

            StpBlocks.Children.Add(blck)
        Next

    End Function

    ''' <summary>
    ''' Builds a two-level tree. Rows are sorted by GroupsGroupName, and a new group node is started
    ''' whenever the name differs from the previous row's. For example, rows in groups A, A, B give
    ''' node A with two feeds and node B with one. A null group name is shown as "Unknown".
    ''' </summary>
    Public Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = CtrlRssFeedSelection.viewLayout.Tree
        setview(viewLayout.Tree)
        Dim dv As DataView
        Dim imagegroup As String
        Dim imagerssfeedlocation As String
        Dim GroupsGroupName = ""
        dv = rssfeed.GetListRssFeed("")
        dv.Sort = "GroupsGroupName"

        TrvRssFeed.Items.Clear()

        imagerssfeedlocation = "./Resources/news.png"
        imagegroup = "./Resources/news.png"
        Dim Tvitemgrp As TreeViewItem
        For f = 0 To dv.Count - 1

            dv.Sort = "GroupsGroupName"
            Dim GrpName As String = ""
            If IsDBNull(dv.Item(f)!GroupsGroupName) = False Then
                GrpName = CStr(dv.Item(f)!GroupsGroupName)
            Else
                GrpName = "Unknown"
            End If

            ' Row 0 always opens a group, so Tvitemgrp is set before any feed node is added to it.
            If f = 0 Or (f > 0 And GroupsGroupName <> GrpName) Then

                Tvitemgrp = New TreeViewItem
                Dim sppnl2 As New StackPanel
                sppnl2.Orientation = Orientation.Horizontal
                Tvitemgrp.Header = TreeviewHelp.getStackPanel(imagegroup, GrpName)
                TrvRssFeed.Items.Add(Tvitemgrp)

                GroupsGroupName = GrpName
            End If

            Dim imgl As String
            Dim Tvitem1 As New TreeViewItem

            AddHandler Tvitem1.MouseEnter, AddressOf treeitemMouseEnter
            imgl = options.Mapicons & dv.Item(f)!RssFeedID.ToString & ".jpg"
            If IO.File.Exists(imgl) = False Then
                imgl = imagerssfeedlocation
            End If

            Tvitem1.Header = TreeviewHelp.getStackPanel(imgl, CStr(dv.Item(f)!Name))
            ' Feed nodes carry their id in Tag while group nodes leave it empty; selection and
            ' hover code use this to tell them apart.
            Tvitem1.Tag = dv.Item(f)!RssFeedID
            Tvitemgrp.Items.Add(Tvitem1)
        Next
    End Function

    ''' <summary>
    ''' Hover callback from a block, which passes its feed id directly.
    ''' </summary>
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)
    End Sub
    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim tv As TreeViewItem = CType(sender, TreeViewItem)
        If tv IsNot Nothing Then
            If Not tv.Tag = Nothing Then
                ShowToolTip(CType(tv.Tag, Guid))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the clicked block as the Block-layout selection and reports it to the host at once.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)
        blockGuid = T
        RaiseEvent ClickItem(T)
    End Sub

    ''' <summary>
    ''' Switches the visible controls to the given layout, updates SelectionView, and stores the
    ''' choice in options.ViewRssFeed so the next Load reopens the same layout. The search box and
    ''' group panel are shown only in list layout.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)

        Select Case Tp
            Case viewLayout.Alfabet
                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstRssFeed.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvRssFeed.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Alfabet
                options.ViewRssFeed = 0
            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstRssFeed.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvRssFeed.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewRssFeed = 2
            Case viewLayout.Tree
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstRssFeed.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                SelectionView = viewLayout.Tree
                TrvRssFeed.Visibility = Windows.Visibility.Visible
                options.ViewRssFeed = 1
        End Select

    End Function

    ''' <summary>
    ''' In tree layout, selecting a feed node reports it straight away. Selecting a group node has
    ''' no Tag and is ignored.
    ''' </summary>
    Private Sub TrvRssFeed_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvRssFeed.SelectedItemChanged
        Dim tv As TreeViewItem = CType(TrvRssFeed.SelectedItem, TreeViewItem)
        If tv IsNot Nothing Then
            If Not tv.Tag = Nothing Then
                RaiseEvent ClickItem(CType(tv.Tag, Guid))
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
#End Region

#Region "ContextMenu"
    Private Sub RmAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub RmTRAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmTRUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmTRDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmTRDelete.Click
        deleteItem()
    End Sub

    Private Sub RmICOAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmICOAddNew.Click
        AddNewITem()
    End Sub


    Private Sub Rmatagrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmTRatagrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RmTRatagrid.Click
        RaiseEvent ClickEdit()
    End Sub
    Private Sub RmICOatagrid_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles RmICOatagrid.Click
        RaiseEvent ClickEdit()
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
    ''' Each context menu's hide item is checked from options.HidePanels when the menu opens or
    ''' closes, so the check mark matches the current setting.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels = True Then
            RmHid.IsChecked = True
        Else
            RmHid.IsChecked = False
        End If
    End Sub

    Private Sub cmTR_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels = True Then
            RmTRHid.IsChecked = True
        Else
            RmTRHid.IsChecked = False
        End If
    End Sub

    Private Sub cmICO_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels = True Then
            RmICOHid.IsChecked = True
        Else
            RmICOHid.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Toggles the shared HidePanels option. The menus show the new value the next time they change
    ''' visibility.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False
        Else
            options.HidePanels = True
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Clicking the corner image reloads the current layout from the data.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
