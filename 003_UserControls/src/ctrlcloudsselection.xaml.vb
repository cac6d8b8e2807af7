' Provides a panel for picking a cloud record in one of three layouts: an alphabetical list with
' search and group filter, a tree grouped by group name, or a grid of image blocks. The chosen
' CloudID goes to the host through ClickItem. Load picks the layout stored in options.ViewClouds,
' and setview writes each newly shown layout back there, so the next Load opens in the same
' layout. One shared Crm.ClsClouds instance supplies the lists and is also used to fetch and
' delete records and to hand records to the ScrCloudsDetail dialog for add and update. The
' _IsLoading flag must be raised around code that changes GrpItems.SelectedIndex, otherwise the
' group handler reloads the list.
Imports System.IO
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports APBasePage
Imports NorviTia
Imports Crm
Partial Public Class CtrlCloudsSelection
    Inherits UserControl
    ''' <summary>
    ''' Layout currently shown. IsItemSelected and GetCloudID read it to decide whether the
    ''' selection comes from the list, the tree or blockGuid, and setview changes it.
    ''' </summary>
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object. It supplies every list, PossibleToDo and deleteItem fetch the selected
    ''' record into it, and it is handed to the detail dialog, so its loaded fields change with each
    ''' of those calls.
    ''' </summary>
    Public clouds As New Crm.ClsClouds
    ''' <summary>
    ''' Values match the numbers Load reads from options.ViewClouds: 0 for the list, 1 for the tree,
    ''' 2 for the blocks.
    ''' </summary>
    Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

#Region "Handling variables for loading"
    ''' <summary>
    ''' True while the group combo is filled or reset in code; GrpItems_SelectionChanged ignores
    ''' changes while it is set.
    ''' </summary>
    Dim _IsLoading As Boolean
    ''' <summary>
    ''' Current view bound to LstClouds in the alphabetical layout; each search or group change
    ''' replaces it.
    ''' </summary>
    Dim dvw As DataView
    ''' <summary>
    ''' Row filter expression joined with 'and' to the alphabetical list queries; the tree and block
    ''' layouts query without it.
    ''' </summary>
    Public ExtraFilter As String = ""
#End Region
#Region "Events declarations"
    ''' <summary>
    ''' ClickItem carries the CloudID chosen in any layout; ClickEdit and ClickClose carry nothing
    ''' and leave the action to the host.
    ''' </summary>
    Shadows Delegate Sub ClickItemEventHandler(ByVal CloudID As Guid)
    Shadows Event ClickItem As ClickItemEventHandler
    Shadows Delegate Sub ClickEditEventHandler()
    Shadows Event ClickEdit As ClickEditEventHandler
    Shadows Delegate Sub ClickCloseEventHandler()
    Shadows Event ClickClose As ClickCloseEventHandler
#End Region
#Region "Declaring variables for messagebox"
    ''' <summary>
    ''' Backing fields for ReturnOk and CloudID, which OkClick sets when a list item is confirmed.
    ''' </summary>
    Dim _ReturnOk As Boolean
    Dim _cloudid As New Guid
#End Region
    ''' <summary>
    ''' Guid of the block last clicked in the block layout; Guid.Empty means no block is selected.
    ''' loadAlfabet and loadTreeview clear it, but loadBlocks does not.
    ''' </summary>
    Dim blockGuid As Guid
    ''' <summary>
    ''' Expects the sender to be a Border whose Tag holds the CloudID.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As MouseEventArgs)
        Dim br As New Border
        br = sender
        ShowToolTip(br.Tag)
    End Sub

    ''' <summary>
    ''' Fills the description panel for cloud G through its own ClsClouds, so the shared clouds
    ''' object is left untouched. A non-blank cloud description is shown as is. Otherwise the text
    ''' falls back to the group: group Sales with description Leads gives 'Sales: Leads', and a
    ''' group without description gives just 'Sales'. If the cloud cannot be fetched the panel keeps
    ''' its previous content; if the group cannot be fetched the description is empty.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        'ToolTip ontbreekt in Treeview want is radiobutton
        Dim cloudtp As New Crm.ClsClouds
        If cloudtp.Fetch(G) Then
            If Trim(cloudtp.Description) <> "" Then
                Me.stDescription.Visibility = Windows.Visibility.Visible
                Me.txtTile.Text = cloudtp.Name
                Me.txtDescription.Text = cloudtp.Description
            Else
                Dim grp As Crm.ClsGroups
                Dim tekst As String = ""
                grp = New Crm.ClsGroups
                If grp.Fetch(cloudtp.GroupID) Then
                    If grp.Description <> "" Then tekst = grp.GroupName & ": " & grp.Description Else tekst = grp.GroupName
                End If
                Me.stDescription.Visibility = Windows.Visibility.Visible
                Me.txtTile.Text = cloudtp.Name
                Me.txtDescription.Text = tekst
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left-button release on the list confirms the selection at once, so a single click chooses
    ''' the item.
    ''' </summary>
    Private Sub LstClouds_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstClouds.MouseUp
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstClouds_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstClouds.SelectionChanged
    End Sub


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Rebuilds the control in the layout stored in options.ViewClouds and shows the edit controls
    ''' only to administrators. Add, update, delete and the corner image call it too, so each of
    ''' them returns to the stored layout with freshly loaded data.
    ''' </summary>
    Public Sub Load()
        Dim x As Long
        ' Set before loading so that setting SelectedIndex = 0 in loadAlfabet does not reach
        ' GrpItems_SelectionChanged. That handler would reload the list sorted by Name.
        _IsLoading = True
        x = options.ViewClouds
        ' Any value other than 1 or 2 falls back to the alphabetical list.
        Select Case x
            Case 2
                loadBlocks()
            Case 1
                loadTreeview()
            Case 0
                loadAlfabet()
            Case Else
                loadAlfabet()
        End Select
        ' Non-administrators lose the edit image and the extended edit header, footer and
        ' splitter.
        If Not user.Administrator Then
            Me.imgEdit.Visibility = Visibility.Collapsed
        Else
            Me.imgEdit.Visibility = Visibility.Visible
        End If

        If Not user.Administrator Then
            GridEditInvisible()
        Else
            Me.SptExtendedEditFooter.Visibility = Windows.Visibility.Visible
            Me.SptExtendedEditHeader.Visibility = Windows.Visibility.Visible
            Me.BrdExtendedEditFooter.Visibility = Windows.Visibility.Visible
        End If
        ' Keeps Tab from stopping on the list, so keyboard focus stays with the search box.
        Me.LstClouds.IsTabStop = False
        setFocusText()
        ' Cleared only at the end, so the whole reload runs with the group handler suppressed.
        _IsLoading = False
    End Sub
    Public Sub GridEditInvisible()
        Me.SptExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
        Me.SptExtendedEditHeader.Visibility = Windows.Visibility.Collapsed
        Me.BrdExtendedEditFooter.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Binds all clouds matching ExtraFilter, in Sequence order, to the list and refills the group
    ''' combo with 'Everything' at index 0 followed by each group name. The combo is shown only when
    ''' there is more than one group. The previous _IsLoading value is restored rather than cleared,
    ''' so a call from Load keeps suppression until Load ends.
    ''' </summary>
    Public Function loadAlfabet()

        blockGuid = Guid.Empty
        dvw = clouds.GetListClouds(ExtraFilter)

        dvw.Sort = "Sequence"
        LstClouds.DataContext = dvw

        Dim dvvGroup As DataView
        Dim wasLoading As Boolean = _IsLoading
        _IsLoading = True
        Me.GrpItems.Items.Clear()
        dvvGroup = clouds.GetGroupName
        If dvvGroup.Count > 1 Then
            GrpItems.Items.Clear()
            GrpItems.Items.Add("Everything")
            For i = 0 To dvvGroup.Count - 1
                Me.GrpItems.Items.Add(dvvGroup.Item(i).Item("GroupName"))
            Next
            ' Selecting index 0 would trigger GrpItems_SelectionChanged; the raised _IsLoading
            ' flag keeps it from replacing the Sequence-sorted view with a Name-sorted one.
            GrpItems.SelectedIndex = 0
            GrpItems.Visibility = Windows.Visibility.Visible
        Else
            GrpItems.Visibility = Windows.Visibility.Hidden
        End If
        _IsLoading = wasLoading
        setview(viewLayout.Alfabet)
    End Function

    ''' <summary>
    ''' For a non-administrator this loads the selected record into the shared clouds object. It
    ''' accepts only a private item owned by the current user and shows a message in every other
    ''' case.
    ''' </summary>
    Function PossibleToDo() As Boolean
        'If the user is an administrator return true
        'If user is not administrator, then items can be updated or deleted if itm is created by the user and flag PrivateItem is set
        'If items is created by the system, no changes can be done.

        If user.Administrator Then Return True
        clouds.Fetch(Me.GetCloudID)
        If clouds.UserID = user.UserID And clouds.PrivateItem = True Then
            Return True
        Else
            clsMessageBox.MessageBoxOK("You don't have the user rights to edit or delete this record", "Albatross Clouds", Window.GetWindow(Me))
            Return False
        End If
    End Function

    Sub setFocusText()
        Me.SearchAlfabet.Focus()
        Me.SearchAlfabet.setFocusText()
    End Sub
    ''' <summary>
    ''' Checks for a selection in the active layout: a list row, a tree node with a Tag (group
    ''' headers have none), or a non-empty blockGuid. A path that reaches no Return yields False by
    ''' default.
    ''' </summary>
    Function IsItemSelected() As Boolean
        Dim TProwview As TreeViewItem
        Select Case SelectionView
            Case viewLayout.Tree
                TProwview = TrvClouds.SelectedItem
                If TProwview IsNot Nothing Then
                    If Not TProwview.Tag = Nothing Then
                        Return True
                    End If
                End If
            Case viewLayout.Alfabet
                If LstClouds.SelectedIndex <> -1 Then Return True Else Return False
            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return True
                Else
                    Return False
                End If
        End Select
    End Function

    ''' <summary>
    ''' Uses the same tests as IsItemSelected. With nothing selected the function ends without
    ''' Return and yields Guid.Empty.
    ''' </summary>
    Function GetCloudID() As Guid
        Dim drvw As DataRowView
        Dim TProwview As TreeViewItem
        Select Case SelectionView
            Case viewLayout.Alfabet
                If LstClouds.SelectedIndex <> -1 Then
                    drvw = LstClouds.SelectedItem
                    ' The column value goes through ClsGuid.ToGuid before the Guid is built.
                    Return New Guid(ClsGuid.ToGuid(drvw.Item("CloudID")))
                End If
            Case viewLayout.Tree
                TProwview = TrvClouds.SelectedItem
                If TProwview IsNot Nothing Then
                    If Not TProwview.Tag = Nothing Then
                        Return TProwview.Tag
                    End If
                End If

            Case viewLayout.Block
                If blockGuid <> Guid.Empty Then
                    Return blockGuid
                End If
        End Select
    End Function
    ''' <summary>
    ''' Requires a selected row in LstClouds. It then stores the id from GetCloudID, raises
    ''' ClickItem and sets ReturnOk.
    ''' </summary>
    Sub OkClick()
        If LstClouds.SelectedIndex <> -1 Then
            Me.CloudID = Me.GetCloudID
            RaiseEvent ClickItem(Me.CloudID)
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
    Public Property CloudID() As Guid
        Get
            Return _cloudid
        End Get
        Set(ByVal value As Guid)
            _cloudid = value
        End Set
    End Property

    ''' <summary>
    ''' Reloads the list with clouds whose Name contains the typed text. Quotes are doubled so the
    ''' text stays one literal, so typing O'Neil gives the filter Name like '%O''Neil%'. ExtraFilter
    ''' is appended with 'and' when set, and the result is sorted by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = clouds.GetListClouds("Name like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = clouds.GetListClouds("Name like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Name"
        LstClouds.DataContext = dvw
    End Sub
    ''' <summary>
    ''' Resets the group combo to 'Everything' under _IsLoading so its handler does not reload as
    ''' well, then shows all clouds matching ExtraFilter sorted by Name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        If Me.GrpItems.Items.Count > 0 Then Me.GrpItems.SelectedIndex = 0
        dvw = clouds.GetListClouds(ExtraFilter)
        dvw.Sort = "Name"
        Me.LstClouds.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub
    Private Sub HpExtendededit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Uses the preview event, so the click reaches this handler before child elements of the
    ''' footer handle it.
    ''' </summary>
    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Index 0 is the 'Everything' entry added by loadAlfabet and loads all clouds; any other entry
    ''' filters by its group name. For group Sales and ExtraFilter Active = 1 the filter becomes
    ''' GroupName = 'Sales' and Active = 1. Focus then returns to the search box.
    ''' </summary>
    Private Sub GrpItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles GrpItems.SelectionChanged
        If Not _IsLoading Then
            If GrpItems.SelectedIndex = 0 Then
                dvw = clouds.GetListClouds(ExtraFilter)
                dvw.Sort = "Name"
                LstClouds.DataContext = dvw
            Else
                dvw = clouds.GetListClouds(" GroupName = '" & Replace(Convert.ToString(GrpItems.SelectedItem), "'", "''") & "'" & If(ExtraFilter <> "", " and " & ExtraFilter, ""))
                dvw.Sort = "Name"
                LstClouds.DataContext = dvw
            End If
            setFocusText()
        End If
    End Sub
    Private Sub CtrlCloudsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub

    ''' <summary>
    ''' Opens the detail dialog in add mode with the default group preselected and the shared clouds
    ''' object. A Tag of 'OK' means the record was saved; the control then reloads and selects the
    ''' last list row.
    ''' </summary>
    Public Sub AddNewITem()
        Dim cds As New ScrCloudsDetail

        Dim grp As New Crm.ClsGroups

        cds.DefaulValues.Add("GroupID", grp.GetDefaultID)
        cds.Clouds = clouds
        cds.Owner = Window.GetWindow(Me)
        cds.StatusAddNew()
        cds.ShowDialog()
        If cds.Tag = "OK" Then
            Me.Load()
            Me.LstClouds.SelectedIndex = Me.LstClouds.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Needs a selection and edit rights, then loads the record into clouds so its name can be
    ''' shown in the confirmation. A failed delete shows clouds.ErrorMessage and skips the reload.
    ''' </summary>
    Public Sub deleteItem()

        'If no item is selected exit
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub

        clouds.Fetch(GetCloudID)

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & clouds.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) Then

            If Not clouds.Delete() Then

                MsgBox(clouds.ErrorMessage)
                Exit Sub
            End If
            Me.Load()
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub

    ''' <summary>
    ''' The list index is taken before the dialog opens and reapplied after Load, so the same row
    ''' position is selected again. It is -1 when the list had no selection.
    ''' </summary>
    Public Sub UptdateItem()
        If Not IsItemSelected() Then Exit Sub
        If Not PossibleToDo() Then Exit Sub
        Dim scr As ScrCloudsDetail

        Dim idx As Integer
        idx = Me.LstClouds.SelectedIndex
        scr = New ScrCloudsDetail
        scr.Clouds = clouds
        scr.StatusUpdate(Me.GetCloudID)


        scr.Owner = Window.GetWindow(Me)
        scr.ShowDialog()
        If scr.Tag = "OK" Then
            Me.Load()
            Me.LstClouds.SelectedIndex = idx
        End If
    End Sub

    ''' <summary>
    ''' Modifiers must equal Control alone, so Ctrl+Shift+U and similar combinations do nothing.
    ''' Ctrl+U updates, Ctrl+A adds, Ctrl+D deletes and Ctrl+L raises ClickEdit. The event is not
    ''' marked handled, so child controls still receive the keys.
    ''' </summary>
    Private Sub CtrlCloudsSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then UptdateItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then AddNewITem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then deleteItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then RaiseEvent ClickEdit()

    End Sub


    ''' <summary>
    ''' Enter in the search box confirms only when the search left exactly one row. The row is
    ''' selected first so that OkClick sees a selection.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstClouds.Items.Count = 1 Then
            LstClouds.SelectedIndex = 0
            OkClick()
        End If

    End Sub

    ''' <summary>
    ''' The list, tree and icon context menus each offer the same layout switches, and all of them
    ''' lead to the three load methods.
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
    ''' Fills StpBlocks with one block per cloud in Sequence order. It ignores ExtraFilter and uses
    ''' a local view rather than the dvw field. Each block shows the image options.Mapicons +
    ''' CloudID + '.jpg', or the default cloud picture when that file is missing. Its click goes to
    ''' stpClicl and its hover to BlockMouseEnter.
    ''' </summary>
    Public Function loadBlocks()
        SelectionView = viewLayout.Block
        setview(viewLayout.Block)

        Dim StrCaption As String = ""
        Dim imgpath As String
        Dim dfltpath As String
        Dim dvw As DataView
        dvw = clouds.GetListClouds("")

        dfltpath = "./Resources/clouds.png"

        StpBlocks.Children.Clear()
        dvw.Sort = "Sequence"

        'invullen blocks uit de current Dataview 
        Dim blck As block
        For i = 0 To dvw.Count - 1
            imgpath = options.Mapicons & dvw.Item(i).Item("CloudID").ToString & ".jpg"
            If Not File.Exists(imgpath) Then imgpath = dfltpath
            blck = New block
            blck.Margin = New Thickness(5)
            blck.Setimage(imgpath)
            blck.setText(dvw.Item(i).Item("Name"))
            'release 1.5.0 : check if description field contains datatype DBNull
            If Not IsDBNull(dvw.Item(i).Item("Description")) Then
                blck.setTOoltip(dvw.Item(i).Item("Description"))
            End If
            blck.GuidITem = dvw.Item(i).Item("CloudID")
            AddHandler blck.ClickOnBlock, AddressOf stpClicl
            AddHandler blck.Mousenter, AddressOf BlockMouseEnter
            StpBlocks.Children.Add(blck)
        Next
    End Function
    ''' <summary>
    ''' Builds a two-level tree of all clouds, ignoring ExtraFilter. Rows are sorted by group name,
    ''' and a new group node starts whenever the name differs from the previous row; a DBNull group
    ''' is shown as 'Unknown'. Rows in groups A, A, B give node A with two children and node B with
    ''' one. Only cloud nodes get a Tag with the CloudID, which is how the selection and hover code
    ''' tell them from group headers.
    ''' </summary>
    Public Function loadTreeview()
        blockGuid = Guid.Empty
        SelectionView = viewLayout.Tree
        SelectionView = viewLayout.Tree
        setview(viewLayout.Tree)

        Dim dfltpath As String
        Dim dvwClouds As DataView
        dvwClouds = clouds.GetListClouds("")
        dvwClouds.Sort = "GroupsGroupName"
        'invullen blocks uit de current Dataview 
        TrvClouds.Items.Clear()
        Dim dirTvi As String
        dirTvi = "./Resources/clouds.png"
        dfltpath = "./Resources/clouds.png"
        Dim stckpnl As StackPanel
        Dim tvi As TreeViewItem
        Dim tvi2 As TreeViewItem
        Dim vak As String
        Dim fname As String
        Dim catname As String = ""
        For i = 0 To dvwClouds.Count - 1
            dvwClouds.Sort = "GroupsGroupName"
            vak = ""
            If Not IsDBNull(dvwClouds.Item(i).Item("GroupsGroupName")) Then
                vak = dvwClouds.Item(i).Item("GroupsGroupName")
            Else
                vak = "Unknown"
            End If
            ' Row 0 always opens a group node, so tvi2 is set before the first child is added.
            If i = 0 Or (i > 0 And Not catname = vak) Then
                tvi2 = New TreeViewItem
                stckpnl = New StackPanel
                stckpnl.Orientation = Orientation.Horizontal
                tvi2.Header = TreeviewHelp.getStackPanel(dfltpath, vak)

                TrvClouds.Items.Add(tvi2)
                catname = vak
            End If


            tvi = New TreeViewItem

            AddHandler tvi.MouseEnter, AddressOf treeitemMouseEnter
            ' Same icon rule as the blocks: the per-cloud jpg in options.Mapicons, or the default
            ' picture when that file is missing.
            fname = options.Mapicons & dvwClouds.Item(i).Item("CloudID").ToString & ".jpg"
            If Not File.Exists(fname) Then fname = dirTvi
            tvi.Header = TreeviewHelp.getStackPanel(fname, dvwClouds.Item(i).Item("Name"))
            tvi.Tag = dvwClouds.Item(i).Item("CloudID")
            tvi2.Items.Add(tvi)

        Next
    End Function
    Public Sub BlockMouseEnter(ByVal Gd As Guid)

        ShowToolTip(Gd)
    End Sub

    ''' <summary>
    ''' Group header nodes have no Tag and are skipped.
    ''' </summary>
    Public Sub treeitemMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/dnwpf/html/wpftreeview.asp

        Dim br As TreeViewItem
        br = sender
        If Not br Is Nothing Then
            If Not br.Tag = Nothing Then
                ShowToolTip(br.Tag)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Records the clicked block so that IsItemSelected and GetCloudID see it in the block layout,
    ''' then reports it to the host.
    ''' </summary>
    Public Sub stpClicl(ByVal T As Guid)

        blockGuid = T
        RaiseEvent ClickItem(T)

    End Sub
    ''' <summary>
    ''' Shows the controls of the chosen layout and hides the others, sets SelectionView, and writes
    ''' the layout to options.ViewClouds so the next Load opens in it.
    ''' </summary>
    Public Function setview(ByVal Tp As viewLayout)
        Select Case Tp
            Case viewLayout.Alfabet
                Me.SearchAlfabet.Visibility = Windows.Visibility.Visible
                Me.LstClouds.Visibility = Windows.Visibility.Visible
                Me.PanelGroups.Visibility = Windows.Visibility.Visible
                Me.ScrollBlocks.Visibility = Windows.Visibility.Hidden
                Me.TrvClouds.Visibility = Windows.Visibility.Hidden
                SelectionView = viewLayout.Alfabet
                options.ViewClouds = viewLayout.Alfabet
                Exit Function
            Case viewLayout.Block
                Me.SearchAlfabet.Visibility = Windows.Visibility.Hidden
                Me.LstClouds.Visibility = Windows.Visibility.Collapsed
                Me.PanelGroups.Visibility = Windows.Visibility.Hidden
                Me.TrvClouds.Visibility = Windows.Visibility.Collapsed
                Me.ScrollBlocks.Visibility = Windows.Visibility.Visible
                SelectionView = viewLayout.Block
                options.ViewClouds = viewLayout.Block
                Exit Function
            Case viewLayout.Tree
                Me.SearchAlfabet.Visibility = Windows.Visibility.Hidden
                Me.LstClouds.Visibility = Windows.Visibility.Collapsed
                Me.PanelGroups.Visibility = Windows.Visibility.Hidden
                Me.ScrollBlocks.Visibility = Windows.Visibility.Hidden
                SelectionView = viewLayout.Tree
                Me.TrvClouds.Visibility = Windows.Visibility.Visible
                options.ViewClouds = viewLayout.Tree
                Exit Function

        End Select
    End Function

    ''' <summary>
    ''' Selecting a cloud node reports it to the host straight away; selecting a group header does
    ''' nothing.
    ''' </summary>
    Private Sub TrvClouds_SelectedItemChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles TrvClouds.SelectedItemChanged
        Dim TProwview As TreeViewItem
        TProwview = TrvClouds.SelectedItem
        If TProwview IsNot Nothing Then
            If Not TProwview.Tag = Nothing Then
                RaiseEvent ClickItem(TProwview.Tag)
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

    ''' <summary>
    ''' The add, update and delete entries of the context menus use the same methods as the toolbar
    ''' images and shortcut keys.
    ''' </summary>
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
    ''' <summary>
    ''' These menu entries leave editing to the host through ClickEdit.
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
    ''' Each context menu syncs its hide item's check mark with options.HidePanels when its
    ''' visibility changes, because setHide changes the option without touching the menus.
    ''' </summary>
    Private Sub cm_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cm.IsVisibleChanged
        If options.HidePanels Then Me.RmHid.IsChecked = True Else Me.RmHid.IsChecked = False
    End Sub
    Private Sub cmTR_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmTR.IsVisibleChanged
        If options.HidePanels Then Me.RmTRHid.IsChecked = True Else Me.RmTRHid.IsChecked = False
    End Sub
    Private Sub cmICO_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles cmICO.IsVisibleChanged
        If options.HidePanels Then Me.RmICOHid.IsChecked = True Else Me.RmICOHid.IsChecked = False
    End Sub
    ''' <summary>
    ''' Toggles options.HidePanels, which the menus read the next time they change visibility.
    ''' </summary>
    Sub setHide()
        If options.HidePanels Then options.HidePanels = False Else options.HidePanels = True
    End Sub


    ''' <summary>
    ''' Clicking the corner image reloads the whole control through Load.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Me.Load()
    End Sub
End Class
