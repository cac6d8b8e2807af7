Imports System.Data.OleDb

''' <summary>
''' One PageSpecial row: a settings page of the program, opened by its Code. Rights "ADMIN" keeps it
''' from non-administrators.
''' </summary>
Public Class ClsPageSpecial
    ''' <summary>
    ''' Filled with the failure text when Fetch, AddNew or Update fails.
    ''' </summary>
    Public ErrorMessage As String
    Public Property PageSpecialID As Guid
    Public Property Name As String = ""
    Public Property Code As String = ""
    Public Property Description As String = ""
    ''' <summary>
    ''' Held as Long, but bound and read as a 32-bit Integer column.
    ''' </summary>
    Public Property Sequence As Long
    Public Property Rights As String = ""

    ''' <summary>
    ''' Reads at most one row; any error, such as a missing table, gives False just as an empty
    ''' table does.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Return ClsGlobal.Query("Select Top 1 PageSpecialID from PageSpecial").Count > 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Criteria is SQL text appended after " Where ".
    ''' </summary>
    Public Function GetListPageSpecial(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String = "Select PageSpecial.* From PageSpecial"
        ' An empty Criteria adds no Where clause and lists every page; a non-empty one must be a
        ' complete condition without the Where keyword.
        If Criteria <> "" Then Sql &= " Where " & Criteria
        Return ClsGlobal.Query(Sql)
    End Function

    ''' <summary>
    ''' OleDb binds parameters by position, so the statement that InsertSql or UpdateSql builds and
    ''' the values Execute binds must list the columns in this same order; each call builds a fresh
    ''' array from the current properties.
    ''' </summary>
    Private Function Parameters() As OleDbParameter()
        Return {Parameter("Name", OleDbType.VarWChar, Name),
                Parameter("Code", OleDbType.VarWChar, Code),
                Parameter("Description", OleDbType.VarWChar, Description),
                Parameter("Sequence", OleDbType.Integer, Sequence),
                Parameter("Rights", OleDbType.VarWChar, Rights),
                Parameter("PageSpecialID", OleDbType.Guid, PageSpecialID)}
    End Function

    Public Function Fetch(ByVal PageSpecialID As Guid) As Boolean
        Dim Row = FetchRow("PageSpecial", Parameter("PageSpecialID", OleDbType.Guid, PageSpecialID), ErrorMessage)
        ' Fetch does not call Clear first, so when no row is found every property keeps its
        ' earlier value.
        If Row Is Nothing Then Return False
        Me.PageSpecialID = PageSpecialID
        Name = Row("Name").ToString
        Code = Row("Code").ToString
        Description = Row("Description").ToString
        ' A Null Sequence becomes 0; Null text columns become "" through ToString.
        Sequence = Row.Field(Of Integer?)("Sequence").GetValueOrDefault
        Rights = Row("Rights").ToString
        Return True
    End Function

    Public Function AddNew() As Boolean
        ' The new key is set before the parameters are built, so the row is stored under it; it
        ' stays set even when the insert fails.
        PageSpecialID = Guid.NewGuid
        Return Execute(InsertSql("PageSpecial", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        Return Execute(UpdateSql("PageSpecial", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Sub Clear()
        PageSpecialID = Guid.Empty
        Name = ""
        Code = ""
        Description = ""
        Sequence = 0
        Rights = ""
    End Sub
End Class
