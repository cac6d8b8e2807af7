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
    ''' The rows of a Select; errors reach the caller.
    ''' </summary>
    Public Function Query(ByVal Sql As String) As DataView
        Dim Ds As New DataSet
        Dim Adapter As New OleDbDataAdapter(New OleDbCommand(Sql, GetConnection()))
        Adapter.Fill(Ds)
        Return Ds.Tables(0).DefaultView
    End Function

    ''' <summary>
    ''' Runs a statement that gives no rows (Delete, Update, Alter Table); errors reach the caller.
    ''' </summary>
    Public Sub QueryNoView(ByVal Sql As String)
        Dim Cmd As New OleDbCommand(Sql, GetConnection())
        Cmd.ExecuteNonQuery()
    End Sub
End Module
