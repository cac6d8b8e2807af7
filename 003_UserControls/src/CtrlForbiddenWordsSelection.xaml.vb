' Shows a searchable, filterable list of forbidden words and lets the host window pick one, add,
' edit or delete entries. Rows come as a DataView from the shared forbiddenwords object and are
' bound through LstForbiddenWords.DataContext. Load, the search box handlers and the letter-click
' handler each replace that view. Picking a row records its ID in ForbiddenWordID, raises
' ClickItem and sets ReturnOk. Add and edit open a modal detail screen that is handed the same
' forbiddenwords object, and the list is reloaded only when that screen sets its Tag to "OK".
Imports System
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Threading
Imports NorviTia

Partial Public Class CtrlForbiddenWordsSelection
    Inherits UserControl

    Public SelectionView As viewLayout
    ''' <summary>
    ''' One instance serves list queries, the Fetch/Delete pair in deleteItem and both detail
    ''' screens, so its loaded record changes as the user works.
    ''' </summary>
    Public forbiddenwords As New Crm.ClsForbiddenWords
    Private _IsLoading As Boolean
#Region " Declarations "
    Private dvw As DataView
    ''' <summary>
    ''' Optional filter expression ANDed onto every search; when empty, the search uses the Word
    ''' condition alone.
    ''' </summary>
    Public ExtraFilter As String = ""

    Public Enum viewLayout
        Alfabet = 0
        Tree = 1
        Block = 2
    End Enum
#End Region
#Region " subs"
    Public Sub itemMouseOver(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
    End Sub

    Private Sub LstForbiddenWords_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstForbiddenWords.MouseUp
        ' Any left-button release over the list commits the current selection, so a single click
        ' chooses an item.
        If (e.ChangedButton = MouseButton.Left) Then OkClick()
    End Sub

    Private Sub LstForbiddenWords_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstForbiddenWords.SelectionChanged
    End Sub

    Public Sub New()

        ' This call is required by the Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Rebinds without setting Sort, unlike the two search handlers, which sort by Word. It then
    ''' takes the list out of tab order and moves focus to the search box.
    ''' </summary>
    Public Sub Load()
        _IsLoading = True

        loadAlfabet()
        LstForbiddenWords.IsTabStop = False
        setFocusText()
        _IsLoading = False
    End Sub

    Public Sub GridEditInvisible()
        ' Hidden, rather than Collapsed, keeps the layout space of these elements reserved.
        SptExtendedEditFooter.Visibility = Windows.Visibility.Hidden
        SptExtendedEditHeader.Visibility = Windows.Visibility.Hidden
        BrdExtendedEditFooter.Visibility = Windows.Visibility.Hidden
    End Sub
#End Region

#Region " proc"
    Public Function loadAlfabet()
        dvw = forbiddenwords.GetListForbiddenWords(ExtraFilter)
        LstForbiddenWords.DataContext = dvw
    End Function
    Public Sub setFocusText()
        SearchAlfabet.Focus()
        SearchAlfabet.setFocusText()
    End Sub
#End Region
#Region " Events"
    Public Event ClickItem(ByVal ForbiddenWordID As System.Guid)
    Public Event ClickEdit()
    Public Event ClickClose()

    Public Function IsItemSelected() As Boolean
        If LstForbiddenWords.SelectedIndex <> -1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reads the ForbiddenWordID column of the selected DataRowView. Callers check IsItemSelected
    ''' first, because with nothing selected no explicit value is returned.
    ''' </summary>
    Public Function GetForbiddenWordID() As System.Guid
        Dim drw As System.Data.DataRowView


        If LstForbiddenWords.SelectedIndex <> -1 Then

            drw = LstForbiddenWords.SelectedItem
            Return New Guid(Crm.ClsGuid.ToGuid(CType(drw("ForbiddenWordID"), Guid)))
        End If
    End Function
    Public Sub OkClick()
        If LstForbiddenWords.SelectedIndex <> -1 Then
            ' The ID is stored before ClickItem is raised, so handlers can read the
            ' ForbiddenWordID property. ReturnOk is set only after they return, and nothing in
            ' this control clears it.
            ForbiddenWordID = GetForbiddenWordID()
            RaiseEvent ClickItem(ForbiddenWordID)
            ReturnOk = True
        End If
    End Sub
    Public Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Private _ReturnOk As Boolean

    Public Property ForbiddenWordID As System.Guid
        Get
            Return _forbiddenwordid
        End Get
        Set(ByVal value As System.Guid)
            _forbiddenwordid = value
        End Set
    End Property
    Private _forbiddenwordid As New System.Guid


    ''' <summary>
    ''' Single quotes are doubled so the typed text stays inside the quoted literal. For example,
    ''' ab'c with ExtraFilter "GroupID = 1" gives: Word like '%ab''c%' and GroupID = 1.
    ''' </summary>
    Private Sub Alfabetsearch(ByVal txt As String) Handles SearchAlfabet.searchChanged
        If ExtraFilter <> "" Then
            dvw = forbiddenwords.GetListForbiddenWords("Word like '%" & Replace(txt, "'", "''") & "%' and " & ExtraFilter)
        Else
            dvw = forbiddenwords.GetListForbiddenWords("Word like '%" & Replace(txt, "'", "''") & "%'")
        End If
        dvw.Sort = "Word"
        LstForbiddenWords.DataContext = dvw

    End Sub
    Private Sub SearchAlfabet_AlfabeticClick() Handles SearchAlfabet.AlfabeticClick
        _IsLoading = True
        ' Loads with ExtraFilter only, so a letter click keeps the configured filter.
        dvw = forbiddenwords.GetListForbiddenWords(ExtraFilter)
        dvw.Sort = "Word"
        LstForbiddenWords.DataContext = dvw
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

    Private Sub CtrlForbiddenWordsSelection_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        setFocusText()

    End Sub

    Public Sub Addnew() Handles imgAddNew.MouseDown
        AddNewITem()
    End Sub
    ''' <summary>
    ''' The new record gets the default group through DefaulValues. After a confirmed save the list
    ''' reloads and the last row is selected.
    ''' </summary>
    Public Sub AddNewITem()
        Dim objScrForbiddenWordsDetail As New ScrForbiddenWordsDetail
        Dim groups As New Crm.ClsGroups
        objScrForbiddenWordsDetail.DefaulValues.Add("GroupID", groups.GetDefaultID)
        objScrForbiddenWordsDetail.ForbiddenWords = forbiddenwords
        objScrForbiddenWordsDetail.Owner = Window.GetWindow(Me)
        objScrForbiddenWordsDetail.StatusAddNew()
        objScrForbiddenWordsDetail.ShowDialog()
        If objScrForbiddenWordsDetail.Tag = "OK" Then
            Load()
            LstForbiddenWords.SelectedIndex = LstForbiddenWords.Items.Count - 1
        End If
    End Sub

    Public Sub Delete() Handles imgDelete.MouseDown
        deleteItem()
    End Sub
    ''' <summary>
    ''' Fetch loads the selected record into the shared object before the prompt, so the word can be
    ''' shown and Delete acts on that record. If Delete fails, its error message is shown and the
    ''' list is not reloaded.
    ''' </summary>
    Public Sub deleteItem()
        If Me.IsItemSelected = False Then Exit Sub
        forbiddenwords.Fetch(GetForbiddenWordID)
        If clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & forbiddenwords.Word & "?", "Albatross Clouds", Window.GetWindow(Me)) = True Then

            If forbiddenwords.Delete = False Then
                MsgBox(forbiddenwords.ErrorMessage)
                Exit Sub
            End If
            Load()
        End If
    End Sub
    Public Sub update() Handles imgUpdate.MouseDown
        UptdateItem()
    End Sub
    ''' <summary>
    ''' Selection is restored by position, not by ID. After the reload it lands on whichever row now
    ''' sits at the old index.
    ''' </summary>
    Public Sub UptdateItem()
        Dim objScrForbiddenWordsDetail As ScrForbiddenWordsDetail
        Dim CurrentIndex As Integer
        If Me.IsItemSelected = False Then Exit Sub
        CurrentIndex = LstForbiddenWords.SelectedIndex

        objScrForbiddenWordsDetail = New ScrForbiddenWordsDetail
        objScrForbiddenWordsDetail.ForbiddenWords = forbiddenwords
        ' StatusUpdate receives the ID while the selection is still intact, before the dialog or a
        ' reload can change it.
        objScrForbiddenWordsDetail.StatusUpdate(GetForbiddenWordID())
        objScrForbiddenWordsDetail.Owner = Window.GetWindow(Me)
        objScrForbiddenWordsDetail.ShowDialog()
        If objScrForbiddenWordsDetail.Tag = "OK" Then
            Load()
            LstForbiddenWords.SelectedIndex = CurrentIndex
        End If
    End Sub

    Private Sub CtrlForbiddenWordsSelection_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown
        ' Modifiers must equal Control exactly. Ctrl+U opens the editor, but Ctrl+Shift+U matches
        ' none of these lines.
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.U Then UptdateItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.A Then AddNewITem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.D Then deleteItem()
        If e.KeyboardDevice.Modifiers = ModifierKeys.Control And e.Key = Key.L Then RaiseEvent ClickEdit()
    End Sub
    Private Sub EnterClickSearch() Handles SearchAlfabet.EnterClick
        ' Enter commits only when the search has narrowed the list to exactly one row. With zero
        ' or several rows it does nothing.
        If LstForbiddenWords.Items.Count = 1 Then
            LstForbiddenWords.SelectedIndex = 0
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

    Private Sub IMGCorner_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles IMGCorner.MouseLeftButtonDown
        ' A corner click reloads with ExtraFilter alone, dropping any typed search text from the
        ' view.
        Load()
    End Sub
#End Region


End Class
