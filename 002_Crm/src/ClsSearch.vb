Imports System.Data.OleDb

''' <summary>
''' One Search row: a search site of a multiple search. Its Url holds XYZ where the keywords go;
''' Checked marks it for "search the checked items". Methods that fail return False with
''' ErrorMessage set.
''' </summary>
Public Class ClsSearch
    Public ErrorMessage As String
    ''' <summary>
    ''' The last list read by GetListSearch, whatever Criteria or SqlSpecial it used; DvwSearch
    ''' returns it.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' When Criteria is also given, SqlSpecial must not end in its own Where or Order By clause,
    ''' since " Where " and the criteria are appended after it.
    ''' </summary>
    Public Property SqlSpecial As String = ""
    Public Property SearchID As Guid
    Public Property Name As String = ""
    Public Property Description As String = ""
    Public Property Url As String = ""
    Public Property Google As Boolean
    Public Property Logon As String = ""
    Public Property PassWord As String = ""
    Public Property Hint As String = ""
    ''' <summary>
    ''' These names are also the column and parameter names used in Parameters and Fetch, so a
    ''' rename must change those strings and the column as well.
    ''' </summary>
    Public Property LogonHTMLFiekd As String = ""
    Public Property PasswordHTMLFiekd As String = ""
    Public Property ShowLogonScreen As Boolean
    Public Property Checked As Boolean

    ''' <summary>
    ''' SqlSpecial replaces the whole Select; Criteria is SQL text appended after " Where ".
    ''' </summary>
    Public Function GetListSearch(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = If(SqlSpecial = "", "Select Search.* From Search", SqlSpecial)
        If Criteria <> "" Then Sql &= " Where " & Criteria
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwSearch As DataView
        Get
            ' Only the first read happens here; later calls return the cached view, even after the
            ' table changes, until GetListSearch or ResetList runs.
            If GlDataView Is Nothing Then GetListSearch()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        ' Reads again with no Criteria, so any filter of the previous call is dropped; SqlSpecial
        ' still applies.
        GetListSearch()
    End Sub

    Private Function Parameters() As OleDbParameter()
        ' Bound by position: the same order, with SearchID last, must shape the statement in
        ' InsertSql or UpdateSql and be bound in Execute.
        Return {Parameter("Name", OleDbType.VarWChar, Name),
                Parameter("Description", OleDbType.VarWChar, Description),
                Parameter("Url", OleDbType.VarWChar, Url),
                Parameter("Google", OleDbType.Boolean, Google),
                Parameter("Logon", OleDbType.VarWChar, Logon),
                Parameter("PassWord", OleDbType.VarWChar, PassWord),
                Parameter("Hint", OleDbType.VarWChar, Hint),
                Parameter("LogonHTMLFiekd", OleDbType.VarWChar, LogonHTMLFiekd),
                Parameter("PasswordHTMLFiekd", OleDbType.VarWChar, PasswordHTMLFiekd),
                Parameter("ShowLogonScreen", OleDbType.Boolean, ShowLogonScreen),
                Parameter("Checked", OleDbType.Boolean, Checked),
                Parameter("SearchID", OleDbType.Guid, SearchID)}
    End Function

    Public Function Fetch(ByVal SearchID As Guid) As Boolean
        Dim Row = FetchRow("Search", Parameter("SearchID", OleDbType.Guid, SearchID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.SearchID = SearchID
        Name = Row("Name").ToString
        Description = Row("Description").ToString
        Url = Row("Url").ToString
        ' Field(Of Boolean) throws on a Null column, so Google, ShowLogonScreen and Checked must
        ' hold a value in every row.
        Google = Row.Field(Of Boolean)("Google")
        Logon = Row("Logon").ToString
        PassWord = Row("PassWord").ToString
        Hint = Row("Hint").ToString
        LogonHTMLFiekd = Row("LogonHTMLFiekd").ToString
        PasswordHTMLFiekd = Row("PasswordHTMLFiekd").ToString
        ShowLogonScreen = Row.Field(Of Boolean)("ShowLogonScreen")
        Checked = Row.Field(Of Boolean)("Checked")
        Return True
    End Function

    Public Function AddNew() As Boolean
        ' Set before the parameters are built, so the row is stored under this key; it stays set
        ' if the insert fails.
        SearchID = Guid.NewGuid
        Return Execute(InsertSql("Search", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        Return Execute(UpdateSql("Search", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        ' Only SearchID is used; the properties keep their values after the row is gone.
        Return Execute("Delete From Search Where SearchID = @SearchID", ErrorMessage, Parameter("SearchID", OleDbType.Guid, SearchID))
    End Function

    Public Sub Clear()
        SearchID = Guid.Empty
        Name = ""
        Description = ""
        Url = ""
        Google = False
        Logon = ""
        PassWord = ""
        Hint = ""
        LogonHTMLFiekd = ""
        PasswordHTMLFiekd = ""
        ShowLogonScreen = False
        Checked = False
    End Sub
End Class
