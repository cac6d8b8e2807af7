' A WPF user control for picking a windows program record in one of three layouts: a searchable
' list with a group filter, a tree grouped by group name, or a panel of icon blocks. Load reads
' the saved layout code from options.ViewWindowsProgram and then shows or hides the admin-only
' edit controls. Each load routine calls setview, which swaps the visible panels, records
' SelectionView and writes the layout back to options. SelectionView then decides where
' IsItemSelected and GetWindowProgramID read the choice: the list's selected row, the tree item's
' Tag, or blockGuid. Add, update and delete work through the shared windowsprogram object and call
' Load again after success.
Imports System.Data.SqlClient
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports NorviTia

Public Class CtrlWindowsProgramSelection


    ''' <summary>
    ''' Current layout, set by setview and loadBlocks/loadTreeview; IsItemSelected and
    ''' GetWindowProgramID branch on it to find the chosen record.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' One object is reused for list queries, permission checks, deletes and the detail dialog;
    ''' each Fetch overwrites its fields, so after PossibleToDo or deleteItem it holds the selected
    ''' record.
    ''' </summary>
    Public windowsprogram As New Crm.clsWindowsProgram
    ''' <summary>
    ''' While True, GrpItems_SelectionChanged ignores changes, so setting the group combo from code
    ''' does not trigger a second requery.
    ''' </summary>
    Private _IsLoading As Boolean
    ''' <summary>
    ''' The view currently bound to LstWindowsProgram, replaced on every search, group change or
    ''' reload.
    ''' </summary>
    Private dvw As DataView
    ''' <summary>
    ''' Row filter joined with " and " to the list, search and group queries; empty means no extra
    ''' narrowing. The tree and block layouts query with an empty filter, so it does not reach them.
    ''' </summary>
    Public ExtraFilter As String = ""

    ''' <summary>
    ''' Expects a Border whose Tag holds the record's Guid and passes that Tag to ShowToolTip.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim bd As New Border
        bd = sender
        ShowToolTip(bd.Tag)
    End Sub

    ''' <summary>
    ''' Looks up the record by id and does nothing if Fetch fails. Otherwise it shows the record's
    ''' own description, or falls back to its group: group "Sales" with description "Orders" shows
    ''' "Sales: Orders", and a group with no description shows just "Sales". If the group fetch
    ''' fails, the title is still set and the text is left blank.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)

        Dim wp As New Crm.clsWindowsProgram

        If wp.Fetch(G) Then
            ' Trim makes a description of only spaces count as empty, so the group text is shown
            ' instead.
            If Trim(wp.Description) <> "" Then

                stDescription.Visibility = Windows.Visibility.Visible

                txtTile.Text = wp.Name
                txtDescription.Text = wp.Description
            Else
                Dim desc As String = ""
                Dim gr As New Crm.clsGroups
                If gr.Fetch(wp.GroupID) Then
                    If gr.Description <> "" Then
                        desc = gr.GroupName & ": " & gr.Description
                    Else
                        desc = gr.GroupName
                    End If
                End If

                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = wp.Name
                txtDescription.Text = desc
            End If
        End If
    End Sub


    ''' <summary>
    ''' A left-button release on the list confirms the choice at once through OkClick; other buttons
    ''' do nothing here.
    ''' </summary>
    Private Sub LstWindowsProgram_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstWindowsProgram.MouseUp


        If e.ChangedButton = Windows.Input.MouseButton.Left Then
            OkClick()
        End If

    End Sub

    Private Sub LstWindowsProgram_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstWindowsProgram.SelectionChanged
    End Sub


    ''' <summary>
    ''' Rebuilds the layout saved in options (0 list, 1 tree, 2 blocks, any other value falls back
    ''' to the list). _IsLoading is held True throughout so the group combo reset inside loadAlfabet
    ''' does not start its own requery.
    ''' </summary>
    Public Sub Load()

        _IsLoading = True



        Select Case options.ViewWindowsProgram
            Case 0
                loadAlfabet()
            Case 1
                loadTreeview()
            Case 2
                loadBlocks()
            Case Else
                loadAlfabet()
        End Select

        ' Non-administrators lose the edit icon; Hidden keeps its layout space, unlike Collapsed.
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


        ' Keeping the list out of the tab order leaves keyboard focus with the search box, which
        ' setFocusText focuses next.
        LstWindowsProgram.IsTabStop = False
        setFocusText()


        _IsLoading = False


    End Sub

    ''' <summary>
    ''' Hides the extended-edit splitters and footer; Hidden keeps their space in the layout.
    ''' </summary>
    Public Sub GridEditInvisible()

        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden

        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden

    End Sub
    ''' <summary>
    ''' Clears blockGuid so an earlier block click is not reported as the selection, then binds the
    ''' full list sorted by Sequence. The group combo is filled only when there is more than one
    ''' group. "Everything" sits at index 0, so combo index n maps to group row n-1.
    ''' </summary>
    Public Function loadAlfabet()

        blockGuid = Guid.Empty

        dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
        dvw.Sort = "Sequence"

        LstWindowsProgram.DataContext = dvw

        GrpItems.Items.Clear()
        Dim dv As DataView = windowsprogram.GetGroupName

        ' With zero or one group, filtering adds nothing, so the combo is collapsed.
        If dv.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i As Integer = 0 To dv.Count - 1
                GrpItems.Items.Add(dv(i).Item("GroupName"))
            Next i
            ' Outside Load, _IsLoading is False here, so this raises GrpItems_SelectionChanged,
            ' which replaces the list just bound with one sorted by Name and not narrowed to a group.
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = Windows.Visibility.Visible
        Else

            GrpItems.Visibility = Windows.Visibility.Collapsed
        End If

        setview(viewLayout.Alfabet)

    End Function
    ''' <summary>
    ''' Administrators pass without a fetch. Other users pass only when the selected record is both
    ''' theirs (matching UserID) and marked PrivateItem; otherwise they see a message and get False.
    ''' For non-administrators this leaves windowsprogram loaded with the selected record.
    ''' </summary>
    Public Function PossibleToDo() As Boolean
        If user.Administrator = True Then Return True
        windowsprogram.Fetch(GetWindowProgramID)

        If windowsprogram.UserID = user.UserID And windowsprogram.PrivateItem = True Then Return True

        clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))

        Return False

    End Function

    ''' <summary>
    ''' Focuses the search control itself, then asks it to focus its inner text box.
    ''' </summary>
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    ''' <summary>
    ''' ClickItem carries the chosen record id; ClickEdit and ClickClose carry nothing, and the host
    ''' decides how to respond.
    ''' </summary>
    Public Event ClickItem(ByVal WindowProgramID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()

    ''' <summary>
    ''' Tree view needs a selected item with a Tag, so a group header, which has none, does not
    ''' count. List view needs a selected index. Block view needs blockGuid set by a block click. A
    ''' tree with nothing selected falls through to the default False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean

        Select Case SelectionView

            Case viewLayout.Tree
                Dim tp As TreeViewItem = TrvWindowsProgram.SelectedItem
                If tp IsNot Nothing Then
                    If Not tp.Tag = Nothing Then
                        Return True
                    End If

                End If


            Case viewLayout.Alfabet

                If LstWindowsProgram.SelectedIndex <> -1 Then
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
    ''' Id of the last clicked block, set only by stpClicl and reset to Guid.Empty by loadAlfabet
    ''' and loadTreeview; Guid.Empty means no block chosen.
    ''' </summary>
    Private blockGuid As Guid

    ''' <summary>
    ''' Returns the id for the current layout. When nothing is selected no Return is reached, so the
    ''' function yields Guid's default value, Guid.Empty.
    ''' </summary>
    Public Function GetWindowProgramID() As Guid


        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstWindowsProgram.SelectedIndex <> -1 Then

                    Dim dr As DataRowView = LstWindowsProgram.SelectedItem


                    ' The row's WindowProgramID value goes through Crm.clsGuid.ToGuid before being
                    ' built into a Guid.
                    Return New Guid(Crm.clsGuid.ToGuid(dr.Item("WindowProgramID")))

                End If


            Case viewLayout.Tree
                Dim tp As TreeViewItem = TrvWindowsProgram.SelectedItem
                If tp IsNot Nothing Then
                    If Not tp.Tag = Nothing Then

                        Return tp.Tag
                    End If

                End If

            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then

                    Return blockGuid
                End If


        End Select

    End Function

    ''' <summary>
    ''' Acts only when the list has a selected index, whichever layout is active. It stores the id,
    ''' raises ClickItem and sets ReturnOk so the host can tell that a choice was made.
    ''' </summary>
    Public Sub OkClick()


        If LstWindowsProgram.SelectedIndex <> -1 Then
            WindowProgramID = GetWindowProgramID()

            RaiseEvent ClickItem(WindowProgramID)
            ReturnOk = True

        End If

    End Sub
    ''' <summary>
    ''' Both are set by OkClick for the host to read afterwards.
    ''' </summary>
    Public Property ReturnOk As Boolean
    Public Property WindowProgramID As Guid


    ''' <summary>
    ''' Builds a LIKE filter on Name with single quotes doubled: typing O'Neil gives Name like
    ''' '%O''Neil%', then " and " plus ExtraFilter when one is set. The group combo is left as it
    ''' is, but the new list covers all groups and is sorted by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged

        If ExtraFilter <> "" Then
            dvw = windowsprogram.GetListWindowsProgram("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)

        Else
            dvw = windowsprogram.GetListWindowsProgram("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If


        dvw.Sort = "Name"
        LstWindowsProgram.DataContext = dvw

    End Sub
    ''' <summary>
    ''' Resets the combo to "Everything" with _IsLoading set, so the selection handler stays quiet.
    ''' It then rebinds the full list sorted by Name directly.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If GrpItems.Items.Count > 0 Then
            GrpItems.SelectedIndex = 0
        End If

        dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
        dvw.Sort = "Name"
        LstWindowsProgram.DataContext = dvw
        _IsLoading = False
    End Sub
    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown

        RaiseEvent ClickClose()

    End Sub


    Private Sub HpExtendededit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click

        RaiseEvent ClickEdit()

    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Skipped while _IsLoading is set. Index 0 ("Everything") reloads everything. Any other index
    ''' filters on the group name with quotes doubled, e.g. group R&amp;D with ExtraFilter "Active =
    ''' 1" becomes " GroupName = 'R&amp;D' and Active = 1". Focus then returns to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged

        If Not _IsLoading Then

            If GrpItems.SelectedIndex = 0 Then
                dvw = windowsprogram.GetListWindowsProgram(ExtraFilter)
                dvw.Sort = "Name"
                LstWindowsProgram.DataContext = dvw
            Else

                dvw = windowsprogram.GetListWindowsProgram(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"

                LstWindowsProgram.DataContext = dvw


            End If

            setFocusText()

        End If

    End Sub

    ''' <summary>
    ''' Gives the search box focus when the control is first shown.
    ''' </summary>
    Private Sub CtrlWindowsProgramSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()


    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()

    End Sub

    ''' <summary>
    ''' Opens the detail dialog in add mode, seeded with the default GroupID from
    ''' clsGroups.GetDefaultID and sharing windowsprogram. Setting Owner makes the modal dialog
    ''' belong to this window. The dialog reports success by setting Tag to "OK"; the control then
    ''' reloads and selects the list's last row.
    ''' </summary>
    Public Sub AddNewITem()

        Dim frm As New ScrWindowsProgramDetail
        Dim gp As New Crm.clsGroups
        frm.DefaulValues.Add("GroupID", gp.GetDefaultID)


        frm.WindowsProgram = windowsprogram


        frm.Owner = Window.GetWindow(Me)
        frm.StatusAddNew()
        frm.ShowDialog()


        If frm.Tag = "OK" Then
            Load()
            LstWindowsProgram.SelectedIndex = LstWindowsProgram.Items.Count - 1

        End If

    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()

    End Sub
    ''' <summary>
    ''' Needs a selection and edit rights first. If Delete fails, its ErrorMessage is shown and the
    ''' view is left unchanged; on success Load rebuilds the current layout.
    ''' </summary>
    Public Sub deleteItem()


        If IsItemSelected() = False Then Exit Sub

        If PossibleToDo() = False Then Exit Sub
        ' Required because administrators leave PossibleToDo before any Fetch; without it the name
        ' in the prompt and the Delete call could refer to a different record.
        windowsprogram.Fetch(GetWindowProgramID)


        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & windowsprogram.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then

            If Not windowsprogram.Delete Then
                MsgBox(windowsprogram.ErrorMessage)
                Exit Sub
            Else
                Load()


            End If


        End If

    End Sub


    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()

    End Sub
    ''' <summary>
    ''' Remembers the list index before the dialog because Load rebuilds the list, then restores
    ''' that index afterwards. In tree or block view the index is -1, and restoring it clears the
    ''' list selection.
    ''' </summary>
    Public Sub UptdateItem()


        If IsItemSelected() = False Then Exit Sub

        If PossibleToDo() = False Then Exit Sub

        Dim i As Integer = LstWindowsProgram.SelectedIndex

        Dim frm As New ScrWindowsProgramDetail

        frm.WindowsProgram = windowsprogram
        ' Loads the record chosen in the current layout into the dialog for editing.
        frm.StatusUpdate(GetWindowProgramID)
        frm.Owner = Window.GetWindow(Me)
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            Load()

            LstWindowsProgram.SelectedIndex = i

        End If

    End Sub


    ''' <summary>
    ''' Ctrl+U updates, Ctrl+A adds, Ctrl+D deletes and Ctrl+L raises ClickEdit. Modifiers is
    ''' compared with =, so Ctrl+Shift+U does not match. These run on the preview pass before child
    ''' controls, and the key is not marked handled, so the search box still receives it.
    ''' </summary>
    Private Sub CtrlWindowsProgramSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.U Then
            UptdateItem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.A Then
            AddNewITem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.D Then
            deleteItem()
        End If
        If e.KeyboardDevice.Modifiers = Windows.Input.ModifierKeys.Control And e.Key = Windows.Input.Key.L Then
            RaiseEvent ClickEdit()
        End If


    End Sub

    ''' <summary>
    ''' Enter in the search box confirms only when exactly one row remains; with none or several,
    ''' nothing happens.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick

        If LstWindowsProgram.Items.Count = 1 Then
            LstWindowsProgram.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    ''' <summary>
    ''' The list, tree and icon context menus each offer the same three layout switches, handled
    ''' alike below.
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
    ''' Clears old blocks so reloading does not stack duplicates or their handlers, then adds one
    ''' block per record sorted by Sequence. A click goes to stpClicl and hovering goes to
    ''' BlockMouseEnter. The tooltip is set only when Description is not DBNull.
    ''' </summary>
    Public Function loadBlocks()

        SelectionView = viewLayout.Block

        setview(viewLayout.Block)


        Dim dv As DataView
        Dim FileIcon As String


        Dim FileGuid As String = ""

        dv = windowsprogram.GetListWindowsProgram("")


        FileIcon = "./Resources/window.png"

        StpBlocks.Children.Clear()

        dv.Sort = "Sequence"

        For i As Integer = 0 To dv.Count - 1

            Dim filename As String
            ' The path is options.Mapicons + id + ".jpg" with no separator added, so Mapicons must
            ' end with one; a missing file falls back to the bundled window.png.
            filename = options.Mapicons & dv.Item(i).Item("WindowProgramID").ToString & ".jpg"


            If Not File.Exists(filename) Then
                filename = FileIcon
            End If

            Dim bck As New block
            With bck
                .Margin = New System.Windows.Thickness(5)
                .Setimage(filename)
                .setText(dv.Item(i).Item("Name"))
                If Not (IsDBNull(dv.Item(i).Item("Description"))) Then

                    .setTOoltip(dv.Item(i).Item("Description"))
                End If

                .GuidITem = dv.Item(i).Item("WindowProgramID")


            End With
            AddHandler bck.ClickOnBlock, AddressOf stpClicl
            AddHandler bck.Mousenter, AddressOf BlockMouseEnter

            StpBlocks.Children.Add(bck)
        Next




    End Function
    ''' <summary>
    ''' Builds one top-level node per group with the group's programs as children. Sorting by
    ''' GroupsGroupName keeps each group's rows together, and FileGuID holds the previous group
    ''' name. For rows A, A, B the result is node A with two children and node B with one. A null
    ''' group name is shown as "Unknown".
    ''' </summary>
    Public Function loadTreeview()

        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree

        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)


        Dim dv As DataView
        Dim FileIcon, FileIcon21 As String


        Dim FileGuID As String = ""

        dv = windowsprogram.GetListWindowsProgram("")

        dv.Sort = "GroupsGroupName"


        TrvWindowsProgram.Items.Clear()


        FileIcon = "./Resources/window.png"
        FileIcon21 = "./Resources/window.png"

        Dim tp As TreeViewItem
        For i As Integer = 0 To dv.Count - 1

            dv.Sort = "GroupsGroupName"
            Dim group As String = ""

            If Not (IsDBNull(dv.Item(i).Item("GroupsGroupName"))) Then
                group = dv.Item(i).Item("GroupsGroupName")


            Else
                group = "Unknown"
            End If


            ' A new group node starts at the first row or whenever the name changes; the i = 0
            ' test ensures tp exists before the first child is added.
            If i = 0 Or (i > 0 And FileGuID <> group) Then
                tp = New TreeViewItem
                Dim stp As New StackPanel
                stp.Orientation = Windows.Controls.Orientation.Horizontal

                tp.Header = TreeviewHelp.getStackPanel(FileIcon21, group)


                TrvWindowsProgram.Items.Add(tp)
                FileGuID = group
            End If

            Dim tp2 As New TreeViewItem
            AddHandler tp2.MouseEnter, AddressOf treeitemMouseEnter

            Dim filename As String
            filename = options.Mapicons & dv.Item(i).Item("WindowProgramID").ToString & ".jpg"


            If Not File.Exists(filename) Then
                filename = FileIcon
            End If
            tp2.Header = TreeviewHelp.getStackPanel(filename, dv.Item(i).Item("Name"))

            ' Only program leaves get a Tag; group nodes have none. That is how IsItemSelected,
            ' GetWindowProgramID and the hover and selection handlers tell leaves from groups.
            tp2.Tag = dv.Item(i).Item("WindowProgramID")

            tp.Items.Add(tp2)


        Next


    End Function

    ''' <summary>
    ''' Hovering over a block shows its description panel.
    ''' </summary>
    Public Sub BlockMouseEnter(ByVal Gd As Guid)
        ShowToolTip(Gd)

    End Sub

    ''' <summary>
    ''' Group nodes have no Tag and are skipped, so only program leaves update the description
    ''' panel.
    ''' </summary>
    Public Sub treeitemMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim tp As TreeViewItem = sender

        If Not tp Is Nothing Then
            If Not tp.Tag = Nothing Then

                ShowToolTip(tp.Tag)
            End If

        End If

    End Sub
    ''' <summary>
    ''' Records the block as the selection and raises ClickItem at once; block view has no separate
    ''' confirm step.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)

        blockGuid = T
        RaiseEvent ClickItem(T)

    End Sub
    ''' <summary>
    ''' Shows only the chosen layout's controls and sets SelectionView. It also saves the layout
    ''' code (0 list, 1 tree, 2 blocks, matching viewLayout) to options, so the next Load reopens
    ''' it.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)


        Select Case Tp

            Case viewLayout.Alfabet

                SearchAlfabet.Visibility = Windows.Visibility.Visible
                LstWindowsProgram.Visibility = Windows.Visibility.Visible
                PanelGroups.Visibility = Windows.Visibility.Visible
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed
                TrvWindowsProgram.Visibility = Windows.Visibility.Collapsed

                SelectionView = viewLayout.Alfabet
                options.ViewWindowsProgram = 0


            Case viewLayout.Block
                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstWindowsProgram.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                TrvWindowsProgram.Visibility = Windows.Visibility.Hidden
                ScrollBlocks.Visibility = Windows.Visibility.Visible

                SelectionView = viewLayout.Block


                options.ViewWindowsProgram = 2


            Case viewLayout.Tree

                SearchAlfabet.Visibility = Windows.Visibility.Collapsed
                LstWindowsProgram.Visibility = Windows.Visibility.Hidden
                PanelGroups.Visibility = Windows.Visibility.Collapsed
                ScrollBlocks.Visibility = Windows.Visibility.Collapsed

                SelectionView = viewLayout.Tree

                TrvWindowsProgram.Visibility = Windows.Visibility.Visible


                options.ViewWindowsProgram = 1


        End Select

    End Function


    ''' <summary>
    ''' Selecting a program leaf raises ClickItem at once; selecting a group node raises nothing.
    ''' </summary>
    Private Sub TrvWindowsProgram_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvWindowsProgram.SelectedItemChanged

        Dim tp As TreeViewItem = TrvWindowsProgram.SelectedItem
        If Not tp Is Nothing Then
            If Not tp.Tag = Nothing Then
                RaiseEvent ClickItem(tp.Tag)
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
    ''' IsVisibleChanged fires when the menu opens and when it closes, so the Hide check mark is
    ''' synced with options.HidePanels before it is seen; the other two menus below do the same.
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
    ''' Flips options.HidePanels; the menus' check marks pick up the new value the next time a
    ''' menu's visibility changes.
    ''' </summary>
    Public Sub setHide()
        If options.HidePanels = True Then
            options.HidePanels = False

        Else
            options.HidePanels = True

        End If

    End Sub

    ''' <summary>
    ''' Reloads the whole control in the saved layout.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub

    ''' <summary>
    ''' The values equal the layout codes stored in options.ViewWindowsProgram and read back by
    ''' Load.
    ''' </summary>
    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
End Class
