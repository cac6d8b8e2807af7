Imports NorviTia

''' <summary>
''' What the grid controls share, after GridMultipleSearch: the rows of a Crm class in a ListView,
''' sorted by a click on a column header; a row chosen by code or by the user (SelectionChanged
''' gives its ID); New, Update (also a double click) and Delete through the class's Scr*Detail
''' window, or, with Redirect, left to the host (Click_AddNew, Click_Update, Click_Delete). A click
''' on the link of a row raises NavigateClick.
''' </summary>
Public MustInherit Class CtrlGrid
    Inherits UserControl
    Public Event SelectionChanged(ByVal ID As Guid)
    Public Event NavigateClick(ByVal url As String, ByVal name As String, ByVal uniqueIdentifier As String, ByVal Parent As String, ByVal confirmation As Boolean)
    Public Event Click_AddNew()
    Public Event Click_Delete(ByVal RvSelected As DataRowView)
    Public Event Click_Update(ByVal RvSelected As DataRowView)
    Public Event AddNew(ByVal ID As Guid)
    Public Redirect As Boolean
    Public DefaulValues As New Hashtable
    Public Property UniqueIdentifier As String = ""
    ''' <summary>
    ''' The Crm object whose list the grid shows.
    ''' </summary>
    Protected Record As Object
    Private List As ListView
    Private RecordType As Type
    Private DetailWindow As Type
    Private EntityName As String
    Private KeyName As String
    Private NameColumn As String
    Private SortField As String
    Private Filter As String = ""
    Private Rows As DataView

    ''' <summary>
    ''' The list, the Crm class (whose list is Dvw + its name and whose window has a property of that
    ''' name), its ID and name columns, the order of the rows and the detail window.
    ''' </summary>
    Protected Sub Describe(ByVal List As ListView, ByVal RecordType As Type, ByVal EntityName As String, ByVal KeyName As String, ByVal NameColumn As String, ByVal SortField As String, ByVal DetailWindow As Type)
        Me.List = List
        Me.RecordType = RecordType
        Me.EntityName = EntityName
        Me.KeyName = KeyName
        Me.NameColumn = NameColumn
        Me.SortField = SortField
        Me.DetailWindow = DetailWindow
        AddHandler List.SelectionChanged, Sub() RaiseEvent SelectionChanged(SelectValue)
        AddHandler List.MouseDoubleClick, Sub() UpdateRecord()
        List.AddHandler(GridViewColumnHeader.ClickEvent, New RoutedEventHandler(AddressOf HeaderClick))
        AddHandler CType(FindName("BtnNew"), Button).Click, Sub() AddNewRecord()
        AddHandler CType(FindName("BtnUpdate"), Button).Click, Sub() UpdateRecord()
        AddHandler CType(FindName("BtnDelete"), Button).Click, Sub() DeleteRecord()
    End Sub

    Public Sub initCtrl()
        Record = Activator.CreateInstance(RecordType)
        BindData()
        SelectFirstRow()
    End Sub

    ''' <summary>
    ''' The rows shown, those of the record's list.
    ''' </summary>
    Protected ReadOnly Property View As DataView
        Get
            Return Rows
        End Get
    End Property

    Public Function BindData() As Boolean
        Rows = CallByName(Record, "Dvw" & EntityName, CallType.Get)
        Rows.Sort = SortField
        List.DataContext = Rows
        Return True
    End Function

    ''' <summary>
    ''' The filter stays for the reloads after a change.
    ''' </summary>
    Public Function BindDataFilter(ByVal Filter As String) As Boolean
        Me.Filter = Filter
        CallByName(Record, "Dvw" & EntityName, CallType.Get).RowFilter = Filter
        Return BindData()
    End Function

    Private Sub Reload()
        Record.ResetList()
        BindDataFilter(Filter)
    End Sub

    Public Function SelectFirstRow() As Boolean
        If Rows.Count = 0 Then Return False
        SelectRow(0)
        Return True
    End Function

    Public Sub SelectRow(ByVal Row As Integer)
        List.SelectedIndex = Row
        If List.SelectedItem IsNot Nothing Then List.ScrollIntoView(List.SelectedItem)
    End Sub

    ''' <summary>
    ''' The ID of the chosen row, Guid.Empty for none; set, it chooses the row of that ID.
    ''' </summary>
    Public Property SelectValue As Guid
        Get
            Dim Rv As DataRowView = List.SelectedItem
            If Rv Is Nothing Then Return Guid.Empty
            Return CType(Rv(KeyName), Guid)
        End Get
        Set(ByVal value As Guid)
            List.SelectedItem = Rows.Cast(Of DataRowView).FirstOrDefault(Function(r) CType(r(KeyName), Guid) = value)
        End Set
    End Property

    Public ReadOnly Property GetSelectedRows As Integer
        Get
            Return List.SelectedIndex
        End Get
    End Property

    ''' <summary>
    ''' The width the columns need, at least 350.
    ''' </summary>
    Public Function GetIdealWidth() As Integer
        Dim Columns = CType(List.View, GridView).Columns
        Dim Width As Integer = CInt(Columns.Sum(Function(c) If(Double.IsNaN(c.Width), 100, c.Width)) + (Columns.Count + 1) * 13.88888889)
        Return Math.Max(Width, 350)
    End Function

    ''' <summary>
    ''' Hides New; changes and deletes stay.
    ''' </summary>
    Public Sub HideButton()
        CType(FindName("BtnNew"), Button).Visibility = Visibility.Collapsed
    End Sub

    Private Sub HeaderClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Header = TryCast(e.OriginalSource, GridViewColumnHeader)
        If Header Is Nothing OrElse Header.Tag Is Nothing Then Return
        Rows.Sort = If(Rows.Sort = CStr(Header.Tag), Header.Tag & " DESC", CStr(Header.Tag))
    End Sub

    ''' <summary>
    ''' Opens the detail window for a new record (ID Guid.Empty, with DefaulValues) or for the record
    ''' of ID; True when it was saved.
    ''' </summary>
    Private Function EditRecord(ByVal ID As Guid) As Boolean
        Dim Form As Object = Activator.CreateInstance(DetailWindow)
        CallByName(Form, EntityName, CallType.Set, Record)
        If ID = Guid.Empty Then
            Form.DefaulValues = DefaulValues
            Form.StatusAddNew()
        Else
            Form.StatusUpdate(ID)
        End If
        Form.Owner = Window.GetWindow(Me)
        Form.ShowDialog()
        Return CStr(Form.Tag) = "OK"
    End Function

    Public Sub AddNewRecord()
        If Redirect Then
            RaiseEvent Click_AddNew()
            Return
        End If
        If Not EditRecord(Guid.Empty) Then Return
        Dim ID = CType(CallByName(Record, KeyName, CallType.Get), Guid)
        Reload()
        SelectValue = ID
        RaiseEvent AddNew(ID)
    End Sub

    Public Sub UpdateRecord()
        If List.SelectedItem Is Nothing Then
            MsgBox("Select first a Row", MsgBoxStyle.Information, Nothing)
            Return
        End If
        If Redirect Then
            RaiseEvent Click_Update(List.SelectedItem)
            Return
        End If
        Dim ID = SelectValue
        If EditRecord(ID) Then
            Reload()
            SelectValue = ID
        End If
    End Sub

    ''' <summary>
    ''' After the delete, the row above the deleted one is chosen.
    ''' </summary>
    Public Sub DeleteRecord()
        Dim Rv As DataRowView = List.SelectedItem
        If Rv Is Nothing Then
            MsgBox("Select first a Row", MsgBoxStyle.Information, Nothing)
            Return
        End If
        If Redirect Then
            RaiseEvent Click_Delete(Rv)
            Return
        End If
        If Not clsMessageBox.MessageBoxYesNo("Do you want to delete the current record " & Rv(NameColumn).ToString & "?", "Delete", Window.GetWindow(Me)) Then Return
        Dim Index As Integer = List.SelectedIndex
        Record.Fetch(CType(Rv(KeyName), Guid))
        If Not Record.Delete() Then
            MsgBox(Record.ErrorMessage)
            Return
        End If
        Crm.Refresh.AllRefresh()
        Reload()
        If Rows.Count > 0 Then SelectRow(Math.Max(Index - 1, 0))
    End Sub

    ''' <summary>
    ''' The link of a row was clicked: a Hyperlink of the XAML whose Tag is the address.
    ''' </summary>
    Protected Overridable Sub LinkClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim Link = CType(sender, Documents.Hyperlink)
        Dim Rv = CType(Link.DataContext, DataRowView)
        RaiseEvent NavigateClick(CStr(Link.Tag), Rv(NameColumn).ToString, UniqueIdentifier, "", False)
    End Sub
End Class
