Imports System.Data.OleDb

''' <summary>
''' One PsWds row: a logon and password a user keeps under a name (PassWordName), such as the one a
''' "USER:name" logon of a link asks for. Methods that fail return False with ErrorMessage set.
''' </summary>
Public Class ClsPsWds
    Public ErrorMessage As String
    Private GlDataView As DataView
    Public Property SqlSpecial As String = ""
    Public Property PsWdID As Guid
    Public Property PassWordName As String = ""
    Public Property LogonID As String = ""
    Public Property Pswd As String = ""
    Public Property Hint As String = ""
    Public Property UserID As Guid

    ''' <summary>
    ''' Criteria is SQL text appended after " Where ".
    ''' </summary>
    Public Function GetListPsWds(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = If(SqlSpecial = "", "Select PsWds.* From PsWds", SqlSpecial)
        If Criteria <> "" Then Sql &= " Where " & Criteria
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwPsWds As DataView
        Get
            If GlDataView Is Nothing Then GetListPsWds()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        GetListPsWds()
    End Sub

    Private Function Parameters() As OleDbParameter()
        Return {Parameter("PassWordName", OleDbType.VarWChar, PassWordName),
                Parameter("LogonID", OleDbType.VarWChar, LogonID),
                Parameter("Pswd", OleDbType.VarWChar, Pswd),
                Parameter("Hint", OleDbType.VarWChar, Hint),
                Parameter("UserID", OleDbType.Guid, UserID),
                Parameter("PsWdID", OleDbType.Guid, PsWdID)}
    End Function

    Public Function Fetch(ByVal PsWdID As Guid) As Boolean
        Dim Row = FetchRow("PsWds", Parameter("PsWdID", OleDbType.Guid, PsWdID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.PsWdID = PsWdID
        PassWordName = Row("PassWordName").ToString
        LogonID = Row("LogonID").ToString
        Pswd = Row("Pswd").ToString
        Hint = Row("Hint").ToString
        UserID = Row.Field(Of Guid?)("UserID").GetValueOrDefault
        Return True
    End Function

    Public Function AddNew() As Boolean
        PsWdID = Guid.NewGuid
        Return Execute(InsertSql("PsWds", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        Return Execute(UpdateSql("PsWds", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        Return Execute("Delete From PsWds Where PsWdID = @PsWdID", ErrorMessage, Parameter("PsWdID", OleDbType.Guid, PsWdID))
    End Function

    Public Sub Clear()
        PsWdID = Guid.Empty
        PassWordName = ""
        LogonID = ""
        Pswd = ""
        Hint = ""
        UserID = Guid.Empty
    End Sub
End Class
