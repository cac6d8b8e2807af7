' Shows contact details from ClsContactDetail as a list bound to a DataView and narrows it by name
' as the user types in the search box. The host learns the chosen row through ClickItem, and
' editing and closing are left to it through ClickEdit and ClickClose. Add and update open a
' ScrContactDetailDetail dialog that shares the contactdetail field, and delete asks for
' confirmation first. After any change the list is rebuilt by Load, which applies ExtraFilter and
' sorts by Sequence.
Imports NorviTia
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Crm
Imports Crm.clsGuid

Public Class CtrlContactDetailSelection

    Public SelectionView As viewLayout
    ''' <summary>
    ''' Shared record object: it runs the list queries, holds the row fetched for delete, and is
    ''' handed to the detail dialog as its ContactDetail.
    ''' </summary>
    Public contactdetail As New Crm.ClsContactDetail
    Private _IsLoading As Boolean
    ''' <summary>
    ''' Current view bound to the list; each load or search replaces it rather than refiltering it.
    ''' </summary>
    Private dvw As DataView

    ''' <summary>
    ''' Row filter expression used alone by Load and joined with "and" to the name search; empty
    ''' means no extra restriction.
    ''' </summary>
    Public ExtraFilter As String = ""
    ''' <summary>
    ''' Handed to the form of a new link or address, keyed by ClsContactDetail's property names.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Public Enum viewLayout As Integer
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum

    ''' <summary>
    ''' The sender must be a Border whose Tag holds the item's Guid, or the cast or conversion
    ''' fails.
    ''' </summary>
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim brd As New Border
        brd = CType(sender, Border)
        ShowToolTip(brd.Tag)

    End Sub

    Public Sub ShowToolTip(ByVal G As Guid)

        ' A local instance, so hovering never changes the shared record used by delete and the
        ' dialogs.
        Dim contactdetail As New Crm.ClsContactDetail

        ' If the fetch fails, the panel keeps whatever it showed before.
        If contactdetail.Fetch(G) Then

            If Trim(contactdetail.Description) <> "" Then
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = contactdetail.Name
                txtDescription.Text = contactdetail.Description
            Else
                Dim t As String = ""
                stDescription.Visibility = Windows.Visibility.Visible
                txtTile.Text = contactdetail.Name
                txtDescription.Text = t
            End If

        End If


    End Sub
    Private Sub LstContactDetail_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstContactDetail.MouseUp
        ' A left-button release both selects and confirms, so a single click picks an item.
        If e.ChangedButton = Windows.Input.MouseButton.Left Then OkClick()
    End Sub
    Private Sub LstContactDetail_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstContactDetail.SelectionChanged
    End Sub
    ''' <summary>
    ''' Rebuilds the list and returns focus to the search box; called after every add, update and
    ''' delete.
    ''' </summary>
    Public Sub Load()

        _IsLoading = True
        loadAlfabet()
        LstContactDetail.IsTabStop = False
        setFocusText()
        _IsLoading = False

    End Sub

    Public Sub GridEditInvisible()
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub

    Public Function loadAlfabet()

        dvw = contactdetail.GetListContactDetail(ExtraFilter)
        ' Unfiltered loads sort by Sequence, while searches sort by Name.
        dvw.Sort = "Sequence"
        LstContactDetail.DataContext = dvw

    End Function
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
    Public Event ClickItem(ByVal ContactDetailID As Guid)
    Public Event ClickEdit()
    Public Event ClickClose()

    Public Function IsItemSelected() As Boolean

        If LstContactDetail.SelectedIndex <> -1 Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Falls through to the default empty Guid when nothing is selected.
    ''' </summary>
    Public Function GetContactDetailID() As Guid

        If LstContactDetail.SelectedIndex <> -1 Then
            Dim drw As DataRowView = CType(LstContactDetail.SelectedItem, DataRowView)
            Dim contactdetailid As New Guid(ToGuid(drw("ContactDetailID")))
            Return contactdetailid
        End If

    End Function

    Public Sub OkClick()
        If LstContactDetail.SelectedIndex <> -1 Then
            ' The id is stored before the event is raised, so handlers can read either the
            ' argument or the property. ReturnOk is set only afterwards and only when a row was
            ' selected.
            ContactDetailID = GetContactDetailID()
            RaiseEvent ClickItem(Me.ContactDetailID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk As Boolean

    Dim _contactdetailid As New Guid
    Public Property ContactDetailID() As Guid
        Get
            Return _contactdetailid
        End Get
        Set(value As Guid)
            _contactdetailid = value
        End Set
    End Property
    ''' <summary>
    ''' Single quotes are doubled to escape them in the filter literal, so typing O'Neil yields Name
    ''' like '%O''Neil%'.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = contactdetail.GetListContactDetail("Name like '%" + Replace(txt, "'", "''") + "%' and " + ExtraFilter)
        Else
            dvw = contactdetail.GetListContactDetail("Name like '%" + Replace(txt, "'", "''") + "%'")
        End If
        dvw.Sort = "Name"
        LstContactDetail.DataContext = dvw
    End Sub

    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        dvw = contactdetail.GetListContactDetail("")
        dvw.Sort = "Name"
        LstContactDetail.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    Private Sub HpExtendededit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        RaiseEvent ClickEdit()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub
    Private Sub CtrlContactDetailSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub


    Public Sub AddNewITem()
        ' The dialog gets a shallow copy, so adding GroupID below never alters DefaulValues across
        ' calls. Hashtable.Add throws if DefaulValues already holds a GroupID key.
        Dim frm As New ScrContactDetailDetail With {.DefaulValues = DefaulValues.Clone}
        Dim Gru As New ClsGroups
        frm.DefaulValues.Add("GroupID", Gru.GetDefaultID)
        frm.ContactDetail = contactdetail
        frm.Owner = Window.GetWindow(Me)

        frm.StatusAddNew()
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            Load()
            ' Selects the last row of the reloaded list, which is ordered by Sequence.
            LstContactDetail.SelectedIndex = LstContactDetail.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    Public Sub deleteItem()

        If Not IsItemSelected() Then Exit Sub

        contactdetail.Fetch(GetContactDetailID())

        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " + contactdetail.Name + "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then

            ' On failure the store's message is shown and the list is left as it was.
            If contactdetail.Delete() = False Then
                MsgBox(contactdetail.ErrorMessage)
            Else
                Load()
            End If

        End If

    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    Public Sub UptdateItem()

        If Not IsItemSelected() Then Exit Sub

        Dim frm As ScrContactDetailDetail
        ' The position is saved before the dialog and restored after reload, so the same index may
        ' point at a different row if the order changed.
        Dim ix As Integer = LstContactDetail.SelectedIndex
        frm = New ScrContactDetailDetail

        frm.ContactDetail = contactdetail
        frm.StatusUpdate(GetContactDetailID)
        frm.Owner = Window.GetWindow(Me)
        frm.ShowDialog()
        If frm.Tag = "OK" Then
            Load()
            LstContactDetail.SelectedIndex = ix
        End If

    End Sub

    Private Sub CtrlContactDetailSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        ' Modifiers must equal Control exactly, so Ctrl+Shift+U and similar combinations do not
        ' match.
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
    ''' Enter confirms only when the search left exactly one row; with zero or several rows it does
    ''' nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Een resultaat of niets
        If LstContactDetail.Items.Count = 1 Then
            LstContactDetail.SelectedIndex = 0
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
    ''' <summary>
    ''' Clicking the corner image reloads the list, dropping any search text filter.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub


End Class
