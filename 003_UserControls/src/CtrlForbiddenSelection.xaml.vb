' A WPF user control that lists forbidden records and lets the host pick one, reporting the choice
' through ClickItem and the ForBiddenID property. Each list query goes through the shared
' forbidden object, and ExtraFilter is combined into it. Whenever a query runs, a new DataView is
' bound to LstForbidden.DataContext. Add, update and delete are reached from mouse clicks, menu
' items or Ctrl shortcuts, and all of them go to the same three methods. Those methods open
' ScrForbiddenDetail as a modal dialog and call Load again only when the dialog's Tag is "OK".
Imports System.Windows
Imports System.Windows.Input
Imports NorviTia

Partial Public Class CtrlForbiddenSelection
    Inherits System.Windows.Controls.UserControl

    Public SelectionView As viewLayout
    ''' <summary>
    ''' Business object used for every list query; it is also handed to the detail dialog, and
    ''' deleteItem fetches the selected record into it.
    ''' </summary>
    Public forbidden As New Crm.ClsForbidden
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Replaced on every query rather than filtered in place, so each refresh gives the list a new
    ''' DataContext.
    ''' </summary>
    Private dvw As DataView
    Public Enum viewLayout
        Alfabet
        Tree
        Block

    End Enum

    ''' <summary>
    ''' Row filter expression that is added with " and " to the name search, so it must be valid
    ''' filter syntax on its own; an empty string means no extra restriction.
    ''' </summary>
    Public ExtraFilter As String = ""
    Public Event ClickItem(ByVal ForBiddenID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()

    Public Sub itemMouseOver(sender As Object, e As System.Windows.Input.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Releasing the left button on the list confirms the selected row, just as OkClick does; other
    ''' buttons only change the selection.
    ''' </summary>
    Private Sub LstForbidden_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbidden.MouseUp
        If e.ChangedButton = Input.MouseButton.Left Then
            OkClick()
        End If


    End Sub
    Private Sub LstForbidden_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbidden.SelectionChanged

    End Sub
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
    ''' <summary>
    ''' Rebuilds the list from ExtraFilter alone, which drops any search text, and then moves focus
    ''' back to the search box; it runs after each successful add, update or delete.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        loadAlfabet()
        LstForbidden.IsTabStop = False

        setFocusText()


        _IsLoading = False

    End Sub
    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden


    End Sub
    ''' <summary>
    ''' Binds the rows in the order GetListForbidden returns them, with no Sort set.
    ''' </summary>
    Public Function loadAlfabet()
        dvw = forbidden.GetListForbidden(ExtraFilter)

        LstForbidden.DataContext = dvw
    End Function

    Public Sub setFocusText()

        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub

    ''' <summary>
    ''' With no selection the function ends without a Return, so it yields Boolean's default of
    ''' False.
    ''' </summary>
    Public Function IsItemSelected() As Boolean
        If LstForbidden.SelectedIndex <> -1 Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reads the ForBiddenID column of the selected DataRowView and converts it through
    ''' Crm.ClsGuid.ToGuid; with no selection it returns Guid's default value.
    ''' </summary>
    Public Function GetForBiddenID() As Guid

        If LstForbidden.SelectedIndex <> -1 Then
            Dim drw As DataRowView
            drw = LstForbidden.SelectedItem

            Return New Guid(Crm.ClsGuid.ToGuid(drw("ForBiddenID")))
        End If


    End Function
    ''' <summary>
    ''' ForBiddenID is set before ClickItem is raised, so handlers can read either one; ReturnOk is
    ''' set only after the handlers return.
    ''' </summary>
    Public Sub OkClick()
        If LstForbidden.SelectedIndex <> -1 Then
            ForBiddenID = GetForBiddenID()
            RaiseEvent ClickItem(ForBiddenID)
            ReturnOk = True


        End If

    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set

    End Property


    Private _forbiddenid As New Guid()
    Public Property ForBiddenID As Guid
        Get
            Return _forbiddenid
        End Get
        Set(value As Guid)
            _forbiddenid = value

        End Set
    End Property
    ''' <summary>
    ''' Single quotes are doubled to keep the text inside the LIKE literal; for example, typing
    ''' O'Neil with ExtraFilter empty gives the filter Name like '%O''Neil%'.
    ''' </summary>
    Private Sub Alfabetsearch(txt As String) Handles SearchAlfabet.searchChanged

        If ExtraFilter <> "" Then
            dvw = forbidden.GetListForbidden("Name like '%" + Replace(txt, "'", "''") + "%' and " + Me.ExtraFilter)
        Else
            dvw = forbidden.GetListForbidden("Name like '%" + Replace(txt, "'", "''") + "%'")
        End If

        dvw.Sort = "Name"

        LstForbidden.DataContext = dvw

    End Sub

    ''' <summary>
    ''' Restores the full list, limited only by ExtraFilter and sorted by Name.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        dvw = forbidden.GetListForbidden(ExtraFilter)
        dvw.Sort = "Name"

        LstForbidden.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()

    End Sub


    Private Sub HpExtendededit_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()

    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlForbiddenSelection_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()

    End Sub
    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' The dialog is given a default GroupID; after OK the list is reloaded and its last row is
    ''' selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim scrForbidden As New ScrForbiddenDetail
        Dim grp As New Crm.ClsGroups
        scrForbidden.DefaulValues.Add("GroupID", grp.GetDefaultID)

        scrForbidden.Forbidden = forbidden
        scrForbidden.Owner = Window.GetWindow(Me)


        scrForbidden.StatusAddNew()

        scrForbidden.ShowDialog()

        If scrForbidden.Tag = "OK" Then
            Load()
            LstForbidden.SelectedIndex = LstForbidden.Items.Count - 1



        End If

    End Sub
    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' The record is fetched first so the confirmation can show its Name; if Delete fails, its
    ''' ErrorMessage is shown and the list is not reloaded.
    ''' </summary>
    Public Sub deleteItem()
        If Not IsItemSelected() Then Return

        forbidden.Fetch(GetForBiddenID)


        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + forbidden.Name + "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then
            If forbidden.Delete = False Then
                MsgBox(forbidden.ErrorMessage)


                Return
            End If
            Load()

        End If

    End Sub
    Public Sub update() Handles imgUpdate.MouseDown

        UptdateItem()

    End Sub
    ''' <summary>
    ''' The index is saved before the dialog because Load rebinds the list and loses the selection;
    ''' the row that lands at that index after the reload is selected.
    ''' </summary>
    Public Sub UptdateItem()

        If Not IsItemSelected() Then Return

        Dim pos As Integer = LstForbidden.SelectedIndex

        Dim scrForbidden As New ScrForbiddenDetail

        scrForbidden.Forbidden = forbidden
        scrForbidden.StatusUpdate(GetForBiddenID)
        scrForbidden.Owner = Window.GetWindow(Me)

        scrForbidden.ShowDialog()
        If scrForbidden.Tag = "OK" Then
            Load()
            LstForbidden.SelectedIndex = pos

        End If


    End Sub

    ''' <summary>
    ''' Modifiers is compared for equality with Control, so Ctrl+Shift+U and similar combinations do
    ''' not trigger these actions.
    ''' </summary>
    Private Sub CtrlForbiddenSelection_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.PreviewKeyDown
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
    ''' Enter in the search box confirms only when the filter has left exactly one row.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstForbidden.Items.Count = 1 Then
            LstForbidden.SelectedIndex = 0
            OkClick()
        End If
    End Sub

    Private Sub RmAddNew_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmAddNew.Click
        AddNewITem()
    End Sub

    Private Sub RmUpdate_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmUpdate.Click
        UptdateItem()

    End Sub

    Private Sub RmDelete_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles RmDelete.Click
        deleteItem()
    End Sub

    Private Sub Rmatagrid_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Rmatagrid.Click
        RaiseEvent ClickEdit()
    End Sub

    ''' <summary>
    ''' Clicking the corner image reloads the list and clears the effect of the current search.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
