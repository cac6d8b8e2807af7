' Lets the user find and pick a PsWd record from a list that is filtered by typed text and by
' ExtraFilter, then report the chosen record's Guid through the ClickItem event. The shared pswds
' object supplies the list through GetListPsWds, and it is also passed to the detail dialog and
' used for Fetch and Delete. Add, update and delete run through menu items, images and Ctrl
' shortcuts. After each successful change Load rebinds the list and a row is selected again. Edit
' and close requests are only raised as ClickEdit and ClickClose for the host to handle.
Imports System.Windows
Imports System.Windows.Input
Imports NorviTia
Imports Crm

Partial Public Class CtrlPsWdsSelection
    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared data object: it builds every list view and is handed to the detail dialog. deleteItem
    ''' also loads a record into it before deleting.
    ''' </summary>
    Public pswds As New ClsPsWds
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Current view bound to lstPsWds; each reload or search replaces it rather than changing its
    ''' filter.
    ''' </summary>
    Private dvw As DataView
    Public ExtraFilter As String = "" 'Filter toegevoegd aan bepaalde rules of List items.

    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub itemMouseOver(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Rebinds the list with only ExtraFilter and no sort order, then returns focus to the search
    ''' box.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        loadAlfabet()
        lstPsWds.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = System.Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
    End Sub
    Public Function loadAlfabet()
        dvw = pswds.GetListPsWds(ExtraFilter)
        lstPsWds.DataContext = dvw
    End Function
    Public Sub setFocusText()
        Call SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal PsWdID As System.Guid)
    Public Event ClickEdit()
    Public Event ClickClose()
    Public Function IsItemSelected() As Boolean
        If lstPsWds.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Converts the PsWdID column of the selected DataRowView through ClsGuid.ToGuid; the callers
    ''' shown check the selection before calling.
    ''' </summary>
    Public Function GetPsWdID() As System.Guid
        Dim dRow As DataRowView
        If lstPsWds.SelectedIndex <> -1 Then
            dRow = CType(lstPsWds.SelectedItem, DataRowView)
            Dim nGuid As New System.Guid(ClsGuid.ToGuid(dRow.Item("PsWdID")))
            Return nGuid
        End If
    End Function
    ''' <summary>
    ''' Nothing happens without a selection; otherwise the id is stored in PsWdID before ClickItem
    ''' is raised, and ReturnOk is set afterwards.
    ''' </summary>
    Public Sub OkClick()
        If lstPsWds.SelectedIndex <> -1 Then
            PsWdID = GetPsWdID()
            RaiseEvent ClickItem(PsWdID)
            ReturnOk = True
        End If
    End Sub

    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    Private _ReturnOk As Boolean

    Public Property PsWdID() As System.Guid
        Get
            Return _pswdid
        End Get
        Set(ByVal Value As System.Guid)
            _pswdid = Value
        End Set
    End Property
    Private _pswdid As System.Guid

    ''' <summary>
    ''' Typed text becomes a name filter, with single quotes doubled so the text stays inside the
    ''' quoted literal; for example O'Neil gives PassWordName like '%O''Neil%', followed by " and "
    ''' plus ExtraFilter when that is not empty.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")
        If ExtraFilter <> "" Then
            dvw = pswds.GetListPsWds("PassWordName like '%" + safeTxt + "%' and " + ExtraFilter)
        Else
            dvw = pswds.GetListPsWds("PassWordName like '%" + safeTxt + "%'")
        End If

        ' Unlike Load, search results are ordered by name.
        dvw.Sort = "PassWordName"

        lstPsWds.DataContext = dvw
    End Sub

    ''' <summary>
    ''' Restores the list to the ExtraFilter-only set, ordered by name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Like Load and the typed search, this applies ExtraFilter.
        dvw = pswds.GetListPsWds(ExtraFilter)
        dvw.Sort = "PassWordName"

        lstPsWds.DataContext = dvw
        _IsLoading = False
    End Sub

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

    Private Sub CtrlPsWdsSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()
    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' Opens the detail dialog in add mode, with the default group and the current user preset,
    ''' over this control's window.
    ''' </summary>
    Public Sub AddNewITem()
        Dim d As New ScrPsWdsDetail
        Dim Grp As New ClsGroups
        d.DefaulValues.Add("GroupID", Grp.GetDefaultID)
        d.DefaulValues.Add("UserID", user.UserID)

        d.PsWds = pswds
        d.Owner = Window.GetWindow(Me)
        d.StatusAddNew()
        d.ShowDialog()
        ' The dialog reports a save by setting Tag to "OK"; otherwise the list is left as it was.
        If d.Tag = "OK" Then
            Load()
            ' After the reload the last row of the list is selected.
            lstPsWds.SelectedIndex = lstPsWds.Items.Count - 1
        End If
    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Fetch loads the selected record so its name can appear in the confirmation. If Delete fails
    ''' its ErrorMessage is shown and the list is not reloaded.
    ''' </summary>
    Public Sub deleteItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        pswds.Fetch(GetPsWdID())
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + pswds.PassWordName + "?", "Albatross Clouds", Window.GetWindow(Me)) Then
            If Not pswds.Delete() Then
                MsgBox(pswds.ErrorMessage)
            Else
                Load()
            End If
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    Public Sub UptdateItem()
        If Not IsItemSelected() Then
            Exit Sub
        End If
        Dim i As Integer
        ' The index is kept because Load rebinds the list and clears the selection; it is restored
        ' after a successful save.
        i = lstPsWds.SelectedIndex
        Dim d As New ScrPsWdsDetail
        d.PsWds = pswds
        d.StatusUpdate(GetPsWdID())
        d.Owner = Window.GetWindow(Me)
        d.ShowDialog()
        If d.Tag = "OK" Then
            Load()
            lstPsWds.SelectedIndex = i
        End If
    End Sub

    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+U updates while Ctrl+Shift+U does nothing.
    ''' Ctrl+A adds, Ctrl+D deletes and Ctrl+L raises ClickEdit.
    ''' </summary>
    Private Sub CtrlPsWdsSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown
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
    ''' Enter confirms only when the search leaves exactly one row: that row is selected and sent
    ''' through OkClick.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If lstPsWds.Items.Count = 1 Then
            lstPsWds.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private Sub RmAddNew_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()
    End Sub

    Private Sub RmDelete_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()

    End Sub

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown

        Load()

    End Sub

    ''' <summary>
    ''' A left-button release on the list confirms the current selection right away, so one click is
    ''' enough to pick a record.
    ''' </summary>
    Private Sub LstPsWds_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstPsWds.MouseUp
        If e.ChangedButton = MouseButton.Left Then
            OkClick()
        End If
    End Sub

    Private Sub LstPsWds_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstPsWds.SelectionChanged

    End Sub
End Class
