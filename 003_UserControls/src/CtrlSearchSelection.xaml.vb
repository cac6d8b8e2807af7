' WPF user control that lists search records from ClsSearch, filters them by the text typed in
' SearchAlfabet and lets the user pick, add, edit or delete one. Load and the search handlers
' fetch a DataView through GetListSearch and bind it as the DataContext of LstSearch. Picking a
' row with a left click, or pressing Enter when exactly one row matches, stores its SearchID,
' raises ClickItem and sets ReturnOk. Add, update and delete open ScrSearchDetail as a modal
' dialog or ask for confirmation, passing the shared search object, and call Load again when the
' change succeeds.
Imports System.Windows
Imports System.Windows.Input
Imports Crm

Public Class CtrlSearchSelection
    Public Enum viewLayout
        Alfabet
        Tree
        Block
    End Enum
    Public SelectionView As viewLayout
    ''' <summary>
    ''' One instance is shared with the detail dialogs and is fetched into by deleteItem, so its
    ''' fields reflect whichever of those calls ran last.
    ''' </summary>
    Public search As New ClsSearch
    Private _IsLoading As Boolean
    Private dvw As DataView
    ''' <summary>
    ''' Row-filter expression joined with " and " to the name filter in Alfabetsearch, so it must be
    ''' valid filter syntax by itself.
    ''' </summary>
    Public ExtraFilter As String = ""


    ''' <summary>
    ''' The Border's Tag must hold a Guid, because it is passed straight to ShowToolTip.
    ''' </summary>
    Sub itemMouseOver(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        Dim b As New System.Windows.Controls.Border
        b = sender
        ShowToolTip(b.Tag)
    End Sub

    ''' <summary>
    ''' Shows the fetched record's name and description in the description panel. When the
    ''' description is blank, the panel shows an empty path string instead. When Fetch fails, the
    ''' panel is left as it was.
    ''' </summary>
    Sub ShowToolTip(ByVal G As Guid)
        Dim cl As New Crm.ClsSearch
        If cl.Fetch(G) Then
            If Trim(cl.Description) <> "" Then
                stDescription.Visibility = Visibility.Visible
                txtTile.Text = cl.Name
                txtDescription.Text = cl.Description
            Else
                Dim path As String = ""
                
                stDescription.Visibility = Visibility.Visible
                txtTile.Text = cl.Name
                txtDescription.Text = path
            End If
          
        End If
    End Sub


    ''' <summary>
    ''' Releasing the left button confirms the current selection. OkClick does nothing when no row
    ''' is selected.
    ''' </summary>
    Private Sub LstSearch_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles LstSearch.MouseUp
        If e.ChangedButton = System.Windows.Input.MouseButton.Left Then
            OkClick()
        End If
    End Sub
    Private Sub LstSearch_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstSearch.SelectionChanged

    End Sub
    Public Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Rebinds the list filtered only by ExtraFilter, with no Sort applied, so any typed text
    ''' filter is dropped. Every add, update and delete goes through here, which rebinds the list
    ''' and resets the selection.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True
        loadAlfabet()
        Me.LstSearch.IsTabStop = False
        setFocusText()

        _IsLoading = False
    End Sub

    Public Sub GridEditInvisible()
        Me.SptExtendedEditFooter.Visibility = Visibility.Hidden
        Me.SptExtendedEditHeader.Visibility = Visibility.Hidden
        Me.BrdExtendedEditFooter.Visibility = Visibility.Hidden
    End Sub

    Function loadAlfabet()
        dvw = search.GetListSearch(ExtraFilter)
        LstSearch.DataContext = dvw
    End Function

    Public Sub setFocusText()
        Me.SearchAlfabet.Focus()
        Me.SearchAlfabet.setFocusText()
    End Sub

    Public Event ClickItem(ByVal SearchID As Guid)

    Public Event ClickEdit()

    Public Event ClickClose()

    Public Function IsItemSelected() As Boolean
        If LstSearch.SelectedIndex <> -1 Then
            IsItemSelected = True
        Else
            IsItemSelected = False
        End If
    End Function

    ''' <summary>
    ''' Reads the SearchID column of the selected DataRowView. With no selection the function result
    ''' is never assigned, so it returns Guid.Empty.
    ''' </summary>
    Public Function GetSearchID() As Guid
        Dim dvwRow As DataRowView
        If LstSearch.SelectedIndex <> -1 Then
            dvwRow = LstSearch.SelectedItem

            Dim auxGuid As New Guid(ClsGuid.ToGuid(dvwRow("SearchID")))

            GetSearchID = auxGuid
        End If
    End Function

    ''' <summary>
    ''' ClickItem is raised before ReturnOk is set, so handlers still see the old ReturnOk value.
    ''' </summary>
    Public Sub OkClick()
        If LstSearch.SelectedIndex <> -1 Then
            SearchID = GetSearchID()
            RaiseEvent ClickItem(SearchID)
            ReturnOk = True
        End If
    End Sub

    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            ReturnOk = _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing for a Guid is Guid.Empty.
    ''' </summary>
    Private _searchid As Guid = Nothing
    Public Property SearchID() As Guid
        Get
            Return _searchid
        End Get
        Set(ByVal value As Guid)
            _searchid = value
        End Set
    End Property

    ''' <summary>
    ''' Single quotes are doubled so the text stays inside the filter literal. For example, typing
    ''' ab'c with ExtraFilter "X" gives "Name like '%ab''c%' and X". The result is sorted by Name.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        Dim safeTxt As String = Replace(txt, "'", "''")

        If ExtraFilter <> "" Then
            dvw = search.GetListSearch("Name like '%" & safeTxt & "%'" & " and " & ExtraFilter)
        Else
            dvw = search.GetListSearch("Name like '%" & safeTxt & "%'")
        End If

        dvw.Sort = "Name"
        LstSearch.DataContext = dvw
    End Sub
    ''' <summary>
    ''' Shows the full list for ExtraFilter, sorted by Name, and discards the typed text filter.
    ''' </summary>
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        dvw = search.GetListSearch(ExtraFilter)
        dvw.Sort = "Name"
        LstSearch.DataContext = dvw
        _IsLoading = False
    End Sub

    Private Sub hpEditForm_Close(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles imgClose.MouseDown
        RaiseEvent ClickClose()
    End Sub

    ''' <summary>
    ''' The grid dialog is modal, so Load runs only after it closes and then picks up any rows
    ''' changed there.
    ''' </summary>
    Private Sub HpExtendededit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles HpExtendededit.Click
        Dim frm As New ScrSearchGrid2
        frm.ShowDialog()
        Load()
    End Sub

    Private Sub SptExtendedEdit1_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles SptExtendedEditFooter.PreviewMouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub imgUpdateExt2_MouseLeftButtonDown2(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgUpdateTable.MouseLeftButtonDown
        RaiseEvent ClickEdit()
    End Sub

    Private Sub CtrlSearchSelection_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        setFocusText()
    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()

    End Sub

    ''' <summary>
    ''' The new record gets the default GroupID from ClsGroups. The dialog's Tag equal to "OK" means
    ''' it was saved. After the reload, the last row of the unsorted view is selected; on an empty
    ''' list Count - 1 is -1, meaning no selection.
    ''' </summary>
    Public Sub AddNewITem()
        Dim scr As New ScrSearchDetail
        Dim cg As New ClsGroups
        scr.DefaulValues.Add("GroupID", cg.GetDefaultID)
        scr.search = search
        scr.Owner = Window.GetWindow(Me)
        scr.StatusAddNew()
        scr.ShowDialog()
        If scr.Tag = "OK" Then

            Load()
            LstSearch.SelectedIndex = LstSearch.Items.Count - 1

        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub

    ''' <summary>
    ''' Fetches the selected record into the shared search object so its name appears in the
    ''' confirmation. A failed Delete shows search.ErrorMessage and skips the reload.
    ''' </summary>
    Public Sub deleteItem()
        'all rules to delete are considering in the class
        If IsItemSelected() Then
            search.Fetch(GetSearchID())


            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & search.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) Then
                If search.Delete Then
                    Load()
                Else
                    MsgBox(search.ErrorMessage)
                End If

            End If
        End If

    End Sub

    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub

    ''' <summary>
    ''' The index is captured before the dialog and reapplied after Load. Because Load rebuilds the
    ''' list without the text filter, index 2 of a filtered list can land on a different record.
    ''' </summary>
    Public Sub UptdateItem()
        If IsItemSelected() Then
            Dim ItemIndex = LstSearch.SelectedIndex
            Dim scr As New ScrSearchDetail
            scr.search = search
            scr.StatusUpdate(GetSearchID())
            scr.Owner = Window.GetWindow(Me)
            scr.ShowDialog()
            If scr.Tag = "OK" Then
                Load()

                LstSearch.SelectedIndex = ItemIndex

            End If

        End If
    End Sub

    ''' <summary>
    ''' Modifiers must equal Control exactly, so Ctrl+Shift+U and similar combinations do not
    ''' trigger these shortcuts.
    ''' </summary>
    Private Sub CtrlSearchSelection_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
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
    ''' Enter confirms only when the filter leaves exactly one row; with zero or several rows it
    ''' does nothing.
    ''' </summary>
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        If LstSearch.Items.Count = 1 Then
            LstSearch.SelectedIndex = 0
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
    ''' Clicking the corner image reloads the list and clears any text filter.
    ''' </summary>
    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        Load()
    End Sub
End Class
