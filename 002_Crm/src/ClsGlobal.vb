Imports System.Data.OleDb

''' <summary>
''' The one connection of the data layer, to the MS Access file MSAccesFile. Every class takes it
''' from GetConnection, which opens it when needed; CloseConnection drops it, so the next call
''' opens the file MSAccesFile names then.
''' </summary>
Public Module ClsGlobal
    Public MSAccesFile As String = ""
    Private Connection As OleDbConnection

    Public Function GetConnectionString() As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MSAccesFile
    End Function

    Public Function GetConnection() As OleDbConnection
        If Connection Is Nothing Then Connection = New OleDbConnection(GetConnectionString())
        If Connection.State <> ConnectionState.Open Then Connection.Open()
        Return Connection
    End Function

    Public Sub CloseConnection()
        If Connection IsNot Nothing Then Connection.Close()
        Connection = Nothing
    End Sub

    ''' <summary>
    ''' The rows of a Select; errors reach the caller. Parameters bind to the @names in the order
    ''' these stand in the SQL.
    ''' </summary>
    Public Function Query(ByVal Sql As String, ByVal ParamArray Parameters() As OleDbParameter) As DataView
        Dim Cmd As New OleDbCommand(Sql, GetConnection())
        Cmd.Parameters.AddRange(Parameters)
        Dim Ds As New DataSet
        Dim Adapter As New OleDbDataAdapter(Cmd)
        Adapter.Fill(Ds)
        Return Ds.Tables(0).DefaultView
    End Function

    ''' <summary>
    ''' Runs a statement that gives no rows (Delete, Update, Alter Table); errors reach the caller.
    ''' </summary>
    Public Sub QueryNoView(ByVal Sql As String, ByVal ParamArray Parameters() As OleDbParameter)
        Dim Cmd As New OleDbCommand(Sql, GetConnection())
        Cmd.Parameters.AddRange(Parameters)
        Cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Runs a statement for a data class: an OleDbException gives False, with its message in
    ''' ErrorMessage.
    ''' </summary>
    Friend Function Execute(ByVal Sql As String, ByRef ErrorMessage As String, ByVal ParamArray Parameters() As OleDbParameter) As Boolean
        Try
            QueryNoView(Sql, Parameters)
            Return True
        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The one row of Table whose key is the Key parameter, or Nothing when there is none or the
    ''' query fails (its message then in ErrorMessage).
    ''' </summary>
    Friend Function FetchRow(ByVal Table As String, ByVal Key As OleDbParameter, ByRef ErrorMessage As String) As DataRow
        Try
            Dim Dvw = Query("Select * From " & Table & " Where [" & Key.ParameterName & "] = @" & Key.ParameterName, Key)
            If Dvw.Count = 1 Then Return Dvw(0).Row
        Catch ex As OleDbException
            ErrorMessage = ex.Message
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' "Insert Into Table ([A], [B]) Values (@A, @B)" for the parameters, in their order.
    ''' </summary>
    Friend Function InsertSql(ByVal Table As String, ByVal Parameters() As OleDbParameter) As String
        Dim Names = Parameters.Select(Function(p) p.ParameterName)
        Return "Insert Into " & Table & " ([" & String.Join("], [", Names) & "]) Values (@" & String.Join(", @", Names) & ")"
    End Function

    ''' <summary>
    ''' "Update Table Set [A] = @A Where [Key] = @Key": the last parameter is the key.
    ''' </summary>
    Friend Function UpdateSql(ByVal Table As String, ByVal Parameters() As OleDbParameter) As String
        Dim Key = Parameters.Last.ParameterName
        Dim Columns = Parameters.Take(Parameters.Length - 1).Select(Function(p) "[" & p.ParameterName & "] = @" & p.ParameterName)
        Return "Update " & Table & " Set " & String.Join(", ", Columns) & " Where [" & Key & "] = @" & Key
    End Function

    ''' <summary>
    ''' The next Sequence of a table: the highest stored one plus one, 1 for an empty table.
    ''' </summary>
    Friend Function NewSequence(ByVal Table As String) As Long
        Dim Dvw = Query("Select Max(Sequence) As MaxSequence From " & Table)
        If IsDBNull(Dvw(0)("MaxSequence")) Then Return 1
        Return CLng(Dvw(0)("MaxSequence")) + 1
    End Function

    ''' <summary>
    ''' A parameter for a column of the given type and its value.
    ''' </summary>
    Friend Function Parameter(ByVal Name As String, ByVal Type As OleDbType, ByVal Value As Object) As OleDbParameter
        Return New OleDbParameter(Name, Type) With {.Value = Value}
    End Function
End Module
