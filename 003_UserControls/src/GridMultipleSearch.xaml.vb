' A WPF list control for multiple-search records: it shows the DataView of a ClsMultipleSearch,
' opens a detail dialog to add or edit records, deletes, exports and reorders them, and builds a
' criteria panel from saved queries. Data flows from MultipleSearch.DvwMultipleSearch through
' BindData into DvwMultipleSearch, whose setter rebinds the list. After each change the code
' resets the list, reapplies the stored Filter, rebinds and reselects a row. The constructor only
' loads queries and button states, so initCtrl, or setting MultipleSearch and then calling
' BindData, must run before the list has data. When Redirect is True, add, update and delete raise
' events for the host instead of opening the dialog.
Imports System.Data
Imports System.Drawing.Printing
Imports System.Drawing
Imports System
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports Crm
Imports CommonLib
Public Class GridMultipleSearch
    Inherits System.Windows.Controls.UserControl
    ''' <summary>
    ''' Raised with the newly selected record's ID, or Guid.Empty when the selection is cleared.
    ''' </summary>
    Public Event SelectionChanged(ByVal MultipeSearchID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    ''' <summary>
    ''' When True, New, update and delete raise Click_AddNew, Click_Update or Click_Delete instead
    ''' of opening ScrMultipleSearchDetail here.
    ''' </summary>
    Public Redirect As Boolean
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    Public Event AddNew(ByVal MultipeSearchID As Guid)
    ''' <summary>
    ''' Remembers the last header sort so that a second click on the same header flips ASC to DESC.
    ''' </summary>
    Private CurrentSortField As String
    Private CurrentSortDirection As String
    ''' <summary>
    ''' Handed to the detail form on add as the same Hashtable instance, so a GroupID filled in by
    ''' AddNewRecord stays in it for later adds.
    ''' </summary>
    Public DefaulValues As New Hashtable
    ''' <summary>
    ''' Passed to every ClsQueryManiputation call in this control together with the combo or
    ''' criteria collection.
    ''' </summary>
    Private NameSelection As Object = "MultipleSearch Screen"
    ''' <summary>
    ''' True while the query combo is refilled, so CmbQueries_SelectionChanged ignores the selection
    ''' changes that the reload fires.
    ''' </summary>
    Private IsLoadingQueries As Boolean

    ''' <summary>
    ''' Creates a fresh ClsMultipleSearch, binds it in Sequence order and selects the first row if
    ''' there is one.
    ''' </summary>
    Public Sub initCtrl()
        MultipleSearch = New ClsMultipleSearch()
        BindData()
        SelectFirstRow()
    End Sub
    Private _UniqueIdentifier As String = ""
    Property UniqueIdentifier() As String
        Get
            Return _UniqueIdentifier
        End Get
        Set(ByVal Value As String)
            _UniqueIdentifier = Value
        End Set
    End Property

    ''' <summary>
    ''' The header's Tag holds the column name used in DataView.Sort. Clicking Name three times
    ''' gives ASC, then DESC, then ASC. Any sort other than Sequence breaks the row adjacency that
    ''' CommandUp and CommandDown rely on, so both buttons are disabled and dimmed until the next
    ''' BindData.
    ''' </summary>
    Private Sub GridViewColumnHeader_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim theHeader As GridViewColumnHeader = e.OriginalSource
        Dim sortBy As String
        Dim newSortDirection As String = ""

        sortBy = theHeader.Tag
        If sortBy = CurrentSortField And CurrentSortDirection = "ASC" Then
            newSortDirection = "DESC"
        Else
            newSortDirection = "ASC"
        End If
        CurrentSortDirection = newSortDirection
        CurrentSortField = sortBy
        DvwMultipleSearch.Sort = sortBy & " " & newSortDirection
        BtnUp.IsEnabled = False
        BtnDown.IsEnabled = False
        BtnDown.Opacity = 0.5
        BtnUp.Opacity = 0.5
    End Sub

    Private _IsRowSelected As Boolean
    ''' <summary>
    ''' The getter ignores the stored value and derives the result from SelectedIndex on every read,
    ''' so a value written through the setter is replaced on the next read.
    ''' </summary>
    Public Property IsRowSelected() As Boolean
        Get
            If Me.LstMultipleSearch.SelectedIndex = -1 Then
                _IsRowSelected = False
            Else
                _IsRowSelected = True
            End If
            Return _IsRowSelected
        End Get
        Set(ByVal value As Boolean)
            _IsRowSelected = value
        End Set
    End Property
    Private _SelectValue As Guid
    ''' <summary>
    ''' Read from the MultipeSearchID column of the selected DataRowView. The getter never returns
    ''' the value given to the setter.
    ''' </summary>
    Public Property SelectValue() As Guid
        Get
            Dim Rv As DataRowView = LstMultipleSearch.SelectedItem
            If Rv Is Nothing Then Return Guid.Empty
            Return CType(Rv("MultipeSearchID"), Guid)
        End Get
        Set(ByVal value As Guid)
            _SelectValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the selected index, which is -1 when nothing is selected, boxed as Object. The
    ''' setter does nothing.
    ''' </summary>
    Public Property GetSelectedRows() As Object
        Get
            Return LstMultipleSearch.SelectedIndex
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
    ''' <summary>
    ''' On an empty view it leaves the selection alone and returns False.
    ''' </summary>
    Public Function SelectFirstRow() As Boolean
        If DvwMultipleSearch.Count > 0 Then
            SelectRow(0)
            Return True
        End If
        Return False
    End Function
    Public Sub SelectRow(ByVal Row As Integer)
        Me.LstMultipleSearch.SelectedIndex = Row
        Dim Rv As DataRowView
        Rv = LstMultipleSearch.SelectedItem
        LstMultipleSearch.ScrollIntoView(Rv)
    End Sub
    ''' <summary>
    ''' Fills the query combo and sets the initial button states. No record data is bound here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        OpenQueries()
        statusSearchButton()
        statusButton()
    End Sub


    ''' <summary>
    ''' Enables or disables the criteria buttons according to the Editable flag of the selected
    ''' query, so CmbQueries must have a selected item.
    ''' </summary>
    Public Sub statusSearchButton()
        Dim Qitem As QueryItem
        Qitem = CmbQueries.SelectedItem
        ColActionFields.statusSearchButton(Qitem.Editable)
    End Sub

    Private _DvwMultipleSearch As DataView
    ''' <summary>
    ''' Assigning the view also makes it the list's DataContext, which redraws the list.
    ''' </summary>
    Public Property DvwMultipleSearch() As DataView
        Get
            Return _DvwMultipleSearch
        End Get
        Set(ByVal value As DataView)
            _DvwMultipleSearch = value
            LstMultipleSearch.DataContext = _DvwMultipleSearch
        End Set
    End Property
    Private _MultipleSearch As ClsMultipleSearch
    Public Property MultipleSearch() As ClsMultipleSearch
        Get
            Return _MultipleSearch
        End Get
        Set(ByVal value As ClsMultipleSearch)
            _MultipleSearch = value
        End Set
    End Property
    ''' <summary>
    ''' After the assignment the control and MultipleSearch share one DataView, so a later RowFilter
    ''' set on MultipleSearch.DvwMultipleSearch shows up directly in the list.
    ''' </summary>
    Public Function BindData() As Boolean
        ' Every reload returns to Sequence order, which the up and down buttons depend on, so
        ' they are switched on again after a header sort.
        CurrentSortField = "Sequence"
        MultipleSearch.DvwMultipleSearch.Sort = "Sequence"
        DvwMultipleSearch = MultipleSearch.DvwMultipleSearch
        BtnUp.IsEnabled = True
        BtnDown.IsEnabled = True
    End Function
    
    ''' <summary>
    ''' Stores the filter in _Filter so that the reloads after add, update, delete and move reapply
    ''' it. Unlike BindData, it does not turn the up and down buttons back on.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        _Filter = Filter
        MultipleSearch.DvwMultipleSearch.RowFilter = Filter
        MultipleSearch.DvwMultipleSearch.Sort = "Sequence"
        DvwMultipleSearch = MultipleSearch.DvwMultipleSearch
    End Function
    
    ''' <summary>
    ''' If DefaulValues has no GroupID, the default from ClsGroups.GetDefaultID is added. The
    ''' dialog's Tag decides whether the list is reloaded.
    ''' </summary>
    Public Sub AddNewRecord()
        Dim Form As New ScrMultipleSearchDetail
        Form.MultipleSearch = MultipleSearch
        Form.DefaulValues = DefaulValues
        If DefaulValues.ContainsKey("GroupID") = False Then
            Dim objGroup As New ClsGroups
            Form.DefaulValues.Remove("GroupID")
            Form.DefaulValues.Add("GroupID", objGroup.GetDefaultID)
        End If

        Form.StatusAddNew()
        Form.Owner = Window.GetWindow(Me)
        Form.ShowDialog()
        ' Only a Tag of "OK" counts as accepted. Any other Tag leaves the list and selection
        ' untouched and does not raise AddNew.
        If Form.Tag = "OK" Then
            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            BindData()
            ' Selects the last row in Sequence order. On an empty view this passes -1, which
            ' clears the selection.
            SelectRow(MultipleSearch.DvwMultipleSearch.Count - 1)
            RaiseEvent AddNew(Form.MultipeSearchID)
        End If
    End Sub
    Private Sub NewClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnNew.Click
        If Redirect = True Then
            RaiseEvent Click_AddNew()
        Else
            AddNewRecord()
        End If
    End Sub
    ''' <summary>
    ''' Scans the current view row by row. The first matching ID is selected, and if no row matches
    ''' the selection stays unchanged.
    ''' </summary>
    Public Sub SelectRowByID(ByVal MultipeSearchID As Guid)
        Dim i As Integer
        For i = 0 To DvwMultipleSearch.Count - 1
            If CType(DvwMultipleSearch(i)("MultipeSearchID"), Guid) = MultipeSearchID Then
                LstMultipleSearch.SelectedItem = DvwMultipleSearch(i)
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Each row icon carries its record's Guid in Tag. Clicking an icon first selects that row,
    ''' unless it is already selected, so that UpdateRecord or DeleteRecord acts on the clicked
    ''' record. Any exception, such as a Tag that is not a Guid, is swallowed and the current
    ''' selection is kept.
    ''' </summary>
    Public Sub SelectRecordPicture(ByVal sender As Object)
        Try
            Dim Image As Windows.Controls.Image
            Image = CType(sender, Windows.Controls.Image)
            Dim Rv As DataRowView
            Rv = LstMultipleSearch.SelectedItem
            If Rv Is Nothing = True Then
                SelectRowByID(CType(Image.Tag, Guid))
            Else
                If ClsGuid.ToGuid(CType(Rv("MultipeSearchID"), Guid)) <> ClsGuid.ToGuid(CType(Image.Tag, Guid)) Then
                    SelectRowByID(CType(Image.Tag, Guid))
                End If
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Handler for a row's edit icon: it selects the clicked row, then edits it.
    ''' </summary>
    Public Sub UpdateRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        UpdateRecord()
    End Sub
    ''' <summary>
    ''' Handler for a row's delete icon: it selects the clicked row, then deletes it.
    ''' </summary>
    Public Sub DeleteRecordIcon(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        SelectRecordPicture(sender)
        DeleteRecord()
    End Sub
    ''' <summary>
    ''' Only stored and returned. Nothing in this control reads it.
    ''' </summary>
    Public Property FilterValue() As Integer
        Get
            Return _FilerValue
        End Get
        Set(ByVal value As Integer)
            _FilerValue = value
        End Set
    End Property
    Private _FilerValue As Integer
    Private _Filter As String
    ''' <summary>
    ''' RowFilter expression that is reapplied to MultipleSearch's view before each rebind.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _Filter
        End Get
        Set(ByVal value As String)
            _Filter = value
        End Set
    End Property
    ''' <summary>
    ''' In Redirect mode it raises Click_Update with the selected row, which may be Nothing.
    ''' Otherwise it needs a selection, opens the dialog in update mode for that ID and reloads on
    ''' OK. The selection is restored by position, not by ID.
    ''' </summary>
    Public Sub UpdateRecord()
        If Redirect = True Then
            Dim Rv As DataRowView
            Rv = LstMultipleSearch.SelectedItem
            RaiseEvent Click_Update(Rv)
        Else
            If Me.IsRowSelected = False Then
                MsgBox("Select first a Row", MsgBoxStyle.Information, Nothing)
                Exit Sub
            End If

            Dim intIndex As Integer = GetSelectedRows
            Dim MultipeSearchID As Guid = Me.SelectValue
            Dim Form As New ScrMultipleSearchDetail
            Form.MultipleSearch = MultipleSearch
            Form.StatusUpdate(MultipeSearchID)
            Form.Owner = Window.GetWindow(Me)
            Form.ShowDialog()
            If Form.Tag = "OK" Then
                MultipleSearch.ResetList()
                MultipleSearch.DvwMultipleSearch.RowFilter = Filter
                BindData()
            End If
            ' Runs whether or not the dialog was accepted, so the same index is selected again
            ' after a reload.
            SelectRow(intIndex)
        End If
    End Sub
    ''' <summary>
    ''' Fetches the selected record to show its Name in the confirmation. If Delete returns False,
    ''' the error is shown and nothing is saved or reloaded. After a delete the row above is
    ''' selected: deleting index 3 selects 2, while index 1 or 0 selects 0.
    ''' </summary>
    Public Sub DeleteRecord()
        If Redirect = True Then
            Dim Rv As DataRowView
            Rv = LstMultipleSearch.SelectedItem
            RaiseEvent Click_Delete(Rv)
        Else
            Dim MultipeSearchID As Guid = Me.SelectValue
            MultipleSearch.Fetch(MultipeSearchID)
            If NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & MultipleSearch.Name & "?", "Albatross Clouds", Window.GetWindow(Me)) Then
                Dim intIndex As Integer = LstMultipleSearch.SelectedIndex
                If MultipleSearch.Delete = False Then
                    MsgBox(MultipleSearch.ErrorMessage)
                    Exit Sub
                End If
                MultipleSearch.SaveAll()
                Refresh_MultipleSearch = True
                MultipleSearch.ResetList()
                MultipleSearch.DvwMultipleSearch.RowFilter = Filter
                BindData()
                If MultipleSearch.DvwMultipleSearch.Count > 0 Then
                    If intIndex - 1 > 0 Then
                        SelectRow(intIndex - 1)
                    Else
                        SelectRow(0)
                    End If
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the arrow opacity, then reports the selected ID, which is Guid.Empty when nothing is
    ''' selected.
    ''' </summary>
    Private Sub LstMultipleSearch_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles LstMultipleSearch.SelectionChanged

        statusButton()
        Dim intIndex As Integer = GetSelectedRows
        Dim MultipeSearchID As Guid = Me.SelectValue
        RaiseEvent SelectionChanged(MultipeSearchID)
    End Sub
    ''' <summary>
    ''' The list is set 35 smaller in width and 60 smaller in height than the given size. For 800 by
    ''' 600 the list is 765 wide and 540 high.
    ''' </summary>
    Public Sub setHeigtWidth(ByVal height As Integer, ByVal width As Integer)
        LstMultipleSearch.Width = width - 35
        LstMultipleSearch.Height = height - 60
    End Sub

    Private _IdealWidth As Integer
    ''' <summary>
    ''' Sum of the column header widths. Each column's Header must be a GridViewColumnHeader for the
    ''' cast to work. The setter's value is never read back.
    ''' </summary>
    Public Property IdealWidth() As Integer
        Get
            Dim View As GridView = CType(Me.LstMultipleSearch.View, GridView)
            Dim total As Integer
            Dim column As GridViewColumn
            Dim head As GridViewColumnHeader
            For Each column In View.Columns
                head = CType(column.Header, GridViewColumnHeader)
                total = total + head.Width
            Next
            Return total
        End Get
        Set(ByVal value As Integer)
            _IdealWidth = value
        End Set
    End Property
    ''' <summary>
    ''' Adds about 13.89 per column plus one extra. For example, 4 columns totalling 400 give 400 +
    ''' 5 × 13.89 = 469.44, stored as 469. A result under 300 becomes 350, while 300 to 349 is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim w As Integer
        Dim View As GridView = CType(Me.LstMultipleSearch.View, GridView)
        w = IdealWidth + ((View.Columns.Count + 1) * 13.88888889)
        If w < 300 Then
            w = 350
        End If
        Return w
    End Function
    ''' <summary>
    ''' A double-click acts like the edit icon, which includes redirecting when Redirect is set.
    ''' </summary>
    Private Sub LstMultipleSearch_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles LstMultipleSearch.MouseDoubleClick
        UpdateRecord()
    End Sub

    Private Sub GridMultipleSearch_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Sub DoitSql() Handles ColActionFields.SearchClick
        searchSQl()
    End Sub
    ''' <summary>
    ''' Replaces the displayed view with the rows returned for the criteria SQL. This bypasses
    ''' BindData, so sort order and the up and down button state are not reset. Any error is
    ''' swallowed and the current list stays.
    ''' </summary>
    Public Sub searchSQl()
        Try
            DvwMultipleSearch = MultipleSearch.GetListMultipleSearch(ColActionFields.SQL)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds an empty criteria panel, then updates the search buttons for the selected query.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnSearch.Click
        SearchInit()
        statusSearchButton()
    End Sub

    Public Sub OpenQueries()
        IsLoadingQueries = True
        ClsQueryManiputation.OpenQueries(CmbQueries, NameSelection)
        IsLoadingQueries = False
    End Sub

    ''' <summary>
    ''' Ignored before the control is loaded and while the combo is refilled. The first entry clears
    ''' the criteria panel and shows the full filtered list. Any other entry rebuilds the panel,
    ''' loads that query's criteria into ColActionFields and runs the search. SearchInit runs first
    ''' so that ColActionFields already holds this screen's field definitions when Open receives it.
    ''' </summary>
    Private Sub CmbQueries_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles CmbQueries.SelectionChanged
        If IsLoaded = False Or IsLoadingQueries = True Then
            Exit Sub
        End If
        statusSearchButton()

        If CmbQueries.SelectedIndex = 0 Then
            GrdSelection.Children.Clear()
            MultipleSearch.ResetList()
            MultipleSearch.DvwMultipleSearch.RowFilter = Filter
            BindData()
            Exit Sub
        End If
        SearchInit()
        Dim qItem As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.Open(qItem.Name, NameSelection, ColActionFields)
        searchSQl()


    End Sub
    ''' <summary>
    ''' Setting SelectedIndex to 0 fires CmbQueries_SelectionChanged, which reloads the full list
    ''' once the control is loaded.
    ''' </summary>
    Private Sub SaveQuery() Handles ColActionFields.HideClick
        CmbQueries.SelectedIndex = 0
        GrdSelection.Children.Clear()

    End Sub
    ''' <summary>
    ''' Clears both field collections, then defines four searchable fields: Name as text, group as a
    ''' combo, and two boolean flags. AddCriteria and BuildScreen then render them into
    ''' GrdSelection.
    ''' </summary>
    Public Sub SearchInit()
        ColActionFields.AllFields.ClearAll()
        ColActionFields.ClearAll()
        Dim Allfields As New ClsFieldsSearchCollection
        Dim Temp As ClsFieldsSearch


        Temp = New ClsFieldsSearch
        Temp.Name = "Name"
        Temp.Caption = "Name"
        Temp.TypeField = ETypeField.TextField
        Allfields.Add(Temp)

        Dim GroupList As New ArrayList
        Dim objGroups As New ClsGroups
        Dim i As Integer
        ' Groups whose GroupName is DBNull are left out of the combo. The ID is stored as the
        ' Guid's string form.
        For i = 0 To objGroups.DvwGroups.Count - 1
            If IsDBNull(objGroups.DvwGroups(i)("GroupName")) = False Then
                Dim c As New ClsTextID
                c.text = objGroups.DvwGroups(i)("GroupName")
                c.ID = objGroups.DvwGroups(i)("GroupID").ToString
                GroupList.Add(c)
            End If
        Next
        Temp = New ClsFieldsSearch
        Temp.Name = "MultipleSearch.GroupID"
        Temp.Caption = "Group"
        Temp.TypeField = ETypeField.ComboBoxField
        Temp.CmbValueList = GroupList
        Allfields.Add(Temp)

        Temp = New ClsFieldsSearch
        Temp.Name = "NeverClose"
        Temp.Caption = "Never close this tab"
        Temp.TypeField = ETypeField.BooleanField
        Allfields.Add(Temp)

        Temp = New ClsFieldsSearch
        Temp.Name = "RemoveTabs"
        Temp.Caption = "Remove Tabs Before Open"
        Temp.TypeField = ETypeField.BooleanField
        Allfields.Add(Temp)


        ColActionFields.AllFields = Allfields
        ColActionFields.AddCriteria()
        ColActionFields.BuildScreen(GrdSelection)

    End Sub


    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses in this class receive its search, hide and
    ''' save or delete query events.
    ''' </summary>
    WithEvents ColActionFields As New CommonLib.ClsFieldsSearchActionCollection
    ''' <summary>
    ''' Overwrites the currently selected query under its existing name.
    ''' </summary>
    Private Sub BtnQrySave_Click() Handles ColActionFields.ViewSaveClick
        Dim qItem As QueryItem = CmbQueries.SelectedItem
        ClsQueryManiputation.save(qItem.Name, NameSelection, ColActionFields)
    End Sub

    Private Sub BtnQrySaveAs_Click() Handles ColActionFields.ViewSaveAsClick
        Dim Value As String
        ' InputBox returns an empty string on Cancel, so Cancel and an empty name both save
        ' nothing. After a save the combo is reloaded so the new name appears.
        Value = InputBox("Name for Query", "Save")
        If Value <> "" Then
            ClsQueryManiputation.save(Value, NameSelection, ColActionFields)
            OpenQueries()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected query, clears the criteria panel and reloads the combo list.
    ''' </summary>
    Private Sub BtnQryDelete_Click() Handles ColActionFields.ViewDeleteClick
        Dim Qitem As QueryItem
        Qitem = CmbQueries.SelectedItem
        ClsQueryManiputation.DeleteQuery(Qitem, NameSelection)
        GrdSelection.Children.Clear()
        OpenQueries()
    End Sub
    Private Sub BtnDown_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnDown.Click
        CommandDown()
    End Sub

    Private Sub BtnUp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnUp.Click
        CommandUp()
    End Sub
    ''' <summary>
    ''' Swaps the selected record's Sequence with the row above it and saves both records through
    ''' separate Update calls, then reloads and selects Index - 1. For example, A(10) and B(20) with
    ''' B selected: B gets 10 and A gets 20, so B moves to index 0. The first row (i = 0) is left
    ''' alone. This depends on the view being in Sequence order.
    ''' </summary>
    Public Sub CommandUp()
        Dim rv As DataRowView
        rv = LstMultipleSearch.SelectedItem
        If rv Is Nothing Then Exit Sub
        Dim Index As Integer
        Index = LstMultipleSearch.SelectedIndex
        Refresh_MultipleSearch = True
        Dim i As Integer
        For i = 0 To DvwMultipleSearch.Count - 1
            If DvwMultipleSearch(i)("MultipeSearchID") = rv("MultipeSearchID") AndAlso i <> 0 Then
                Dim Sequance1 As Long
                Dim Sequance2 As Long
                Dim guid1 As Guid
                Dim guid2 As Guid
                Sequance1 = CType(DvwMultipleSearch(i)("Sequence"), Long)
                Sequance2 = CType(DvwMultipleSearch(i - 1)("Sequence"), Long)
                guid1 = CType(DvwMultipleSearch(i)("MultipeSearchID"), Guid)
                guid2 = CType(DvwMultipleSearch(i - 1)("MultipeSearchID"), Guid)
                Dim TempMultipleSearch As New ClsMultipleSearch
                TempMultipleSearch.Fetch(guid1)
                TempMultipleSearch.Sequence = Sequance2
                TempMultipleSearch.Update()
                TempMultipleSearch.Fetch(guid2)
                TempMultipleSearch.Sequence = Sequance1
                TempMultipleSearch.Update()
                MultipleSearch.ResetList()
                MultipleSearch.DvwMultipleSearch.RowFilter = Filter
                BindData()
                SelectRow(Index - 1)
                Exit For
            End If
        Next
        statusButton()
    End Sub
    ''' <summary>
    ''' Mirrors CommandUp with the row below. For example, A(10) selected above B(20): A gets 20 and
    ''' B gets 10, and index + 1 is then selected. Nothing happens on the last row.
    ''' </summary>
    Public Sub CommandDown()
        Dim rv As DataRowView
        rv = LstMultipleSearch.SelectedItem
        If rv Is Nothing Then Exit Sub
        Dim Index As Integer
        Index = LstMultipleSearch.SelectedIndex
        Refresh_MultipleSearch = True
        Dim i As Integer
        For i = 0 To DvwMultipleSearch.Count - 1
            If DvwMultipleSearch(i)("MultipeSearchID") = rv("MultipeSearchID") AndAlso i <> DvwMultipleSearch.Count - 1 Then
                Dim Sequance1 As Long
                Dim Sequance2 As Long
                Dim guid1 As Guid
                Dim guid2 As Guid
                Sequance1 = CType(DvwMultipleSearch(i)("Sequence"), Long)
                Sequance2 = CType(DvwMultipleSearch(i + 1)("Sequence"), Long)
                guid1 = CType(DvwMultipleSearch(i)("MultipeSearchID"), Guid)
                guid2 = CType(DvwMultipleSearch(i + 1)("MultipeSearchID"), Guid)
                Dim TempMultipleSearch As New ClsMultipleSearch
                TempMultipleSearch.Fetch(guid1)
                TempMultipleSearch.Sequence = Sequance2
                TempMultipleSearch.Update()
                TempMultipleSearch.Fetch(guid2)
                TempMultipleSearch.Sequence = Sequance1
                TempMultipleSearch.Update()
                MultipleSearch.ResetList()
                MultipleSearch.DvwMultipleSearch.RowFilter = Filter
                BindData()
                SelectRow(Index + 1)
                Exit For
            End If
        Next
        statusButton()
    End Sub

    ''' <summary>
    ''' Changes only opacity, not IsEnabled: Down is dimmed on the last row and Up on the first.
    ''' With no selection (index -1), Down is dimmed only when the list is empty and Up stays fully
    ''' visible.
    ''' </summary>
    Public Sub statusButton()
        If LstMultipleSearch.SelectedIndex = Me.LstMultipleSearch.Items.Count - 1 Then
            BtnDown.Opacity = 0.5
        Else
            BtnDown.Opacity = 1
        End If
        If LstMultipleSearch.SelectedIndex = 0 Then
            BtnUp.Opacity = 0.5
        Else
            BtnUp.Opacity = 1
        End If
    End Sub

    ''' <summary>
    ''' Needs a selected row before exporting that record.
    ''' </summary>
    Private Sub BtnExport_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnExport.Click
        If Me.IsRowSelected = False Then
            MsgBox("Select first a Row", MsgBoxStyle.Information, Nothing)
            Exit Sub
        End If
        Dim MultipeSearchID As Guid = Me.SelectValue
        Dim Export As New ExportBuisiness
        Export.ExportMultipleSearch(MultipeSearchID, True)
    End Sub

    ''' <summary>
    ''' Collapses only the New button. The other buttons keep their visibility.
    ''' </summary>
    Public Sub HideButton()
        BtnNew.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
