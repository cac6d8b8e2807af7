Imports System.Data.OleDb

''' <summary>
''' One History row: a page a user opened. Every page load adds one; DvwHistory lists them all.
''' </summary>
Public Class ClsHistory
    Public ErrorMessage As String
    ''' <summary>
    ''' The view of the last GetListHistory call, Criteria included.
    ''' </summary>
    Private GlDataView As DataView
    Public Property HistoryID As Guid
    Public Property Url As String = ""
    Public Property NameUrl As String = ""
    Public Property NavigateDate As Date
    Public Property NavigateDateBack As Date
    Public Property UserID As Guid

    ''' <summary>
    ''' Lists the rows of every user, with no rights criteria; Criteria is raw SQL text put after "
    ''' Where ".
    ''' </summary>
    Public Function GetListHistory(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = "Select History.* From History"
        If Criteria <> "" Then Sql &= " Where " & Criteria
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' Loaded on the first read and kept, so a Sort or RowFilter set on it stays; ResetList reads
    ''' it again.
    ''' </summary>
    Public ReadOnly Property DvwHistory As DataView
        Get
            If GlDataView Is Nothing Then GetListHistory()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        GetListHistory()
    End Sub

    Private Function Parameters() As OleDbParameter()
        ' HistoryID must stay last, as UpdateSql takes the last parameter as the key and OleDb
        ' binds by position in the order of the @names.
        Return {Parameter("Url", OleDbType.VarWChar, Url),
                Parameter("NameUrl", OleDbType.VarWChar, NameUrl),
                Parameter("NavigateDate", OleDbType.Date, NavigateDate),
                Parameter("NavigateDateBack", OleDbType.Date, NavigateDateBack),
                Parameter("UserID", OleDbType.Guid, UserID),
                Parameter("HistoryID", OleDbType.Guid, HistoryID)}
    End Function

    Public Function Fetch(ByVal HistoryID As Guid) As Boolean
        ' Fields are not cleared first, so a row that is missing or a failed query leaves the
        ' previous values.
        Dim Row = FetchRow("History", Parameter("HistoryID", OleDbType.Guid, HistoryID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.HistoryID = HistoryID
        Url = Row("Url").ToString
        NameUrl = Row("NameUrl").ToString
        ' A NULL date becomes Date's default value, the same value Clear sets.
        NavigateDate = Row.Field(Of Date?)("NavigateDate").GetValueOrDefault
        NavigateDateBack = Row.Field(Of Date?)("NavigateDateBack").GetValueOrDefault
        UserID = Row.Field(Of Guid?)("UserID").GetValueOrDefault
        Return True
    End Function

    Public Function AddNew() As Boolean
        ' Only a new key is made and no Sequence is set; every call inserts another row.
        HistoryID = Guid.NewGuid
        Return Execute(InsertSql("History", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        ' Overwrites all columns of the row with this HistoryID; no match still returns True.
        Return Execute(UpdateSql("History", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        Return Execute("Delete From History Where HistoryID = @HistoryID", ErrorMessage, Parameter("HistoryID", OleDbType.Guid, HistoryID))
    End Function

    Public Sub Clear()
        HistoryID = Guid.Empty
        Url = ""
        NameUrl = ""
        ' Nothing gives Date its default value, not a NULL, and AddNew would store that value.
        NavigateDate = Nothing
        NavigateDateBack = Nothing
        UserID = Guid.Empty
    End Sub
End Class
