' Stand-in for System.Data.OleDb with the MS Access (Jet/ACE) provider, which can't be had here.
' It holds only the OleDb types and members the program calls and runs the program's SQL on
' SQLite through Microsoft.Data.Sqlite: the connection string's Data Source names the .alb file,
' which is a SQLite file. JetSql translates the Jet forms the program writes; parameters bind by
' position; Guid columns come back as System.Guid, Yes/No (BIT) columns as Boolean with True
' stored as -1, DATETIME columns as Date; database errors surface as OleDbException.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Enum OleDbType
    [Boolean] = 11
    [Date] = 7
    [Double] = 5
    Guid = 72
    [Integer] = 3
    VarWChar = 202
End Enum

Public Class OleDbException
    Inherits DbException
    Public Sub New(ByVal Message As String, ByVal Inner As Exception)
        MyBase.New(Message, Inner)
    End Sub
End Class

Public Class OleDbConnection
    Implements IDisposable
    Friend Sqlite As SqliteConnection
    Public Property ConnectionString As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal ConnectionString As String)
        Me.ConnectionString = ConnectionString
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            If Sqlite Is Nothing Then Return ConnectionState.Closed
            Return Sqlite.State
        End Get
    End Property

    ''' <summary>
    ''' Opens the file named by Data Source; like Access, a missing file is an error, not a new
    ''' database.
    ''' </summary>
    Public Sub Open()
        Dim Builder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
        Dim File As Object = Nothing
        Builder.TryGetValue("Data Source", File)
        Sqlite = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = CStr(File), .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}.ToString)
        Try
            Sqlite.Open()
        Catch ex As SqliteException
            Sqlite = Nothing
            Throw New OleDbException("Could not open the database '" & CStr(File) & "': " & ex.Message, ex)
        End Try
    End Sub

    Public Sub Close()
        If Sqlite IsNot Nothing Then Sqlite.Dispose()
        Sqlite = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class

Public Class OleDbParameter
    Public Property ParameterName As String
    Public Property OleDbType As OleDbType
    Public Property Size As Integer
    Public Property SourceColumn As String
    Public Property Value As Object

    Public Sub New(ByVal Name As String, ByVal Type As OleDbType)
        ParameterName = Name
        OleDbType = Type
    End Sub

    Public Sub New(ByVal Name As String, ByVal Type As OleDbType, ByVal Size As Integer, ByVal SourceColumn As String)
        Me.New(Name, Type)
        Me.Size = Size
        Me.SourceColumn = SourceColumn
    End Sub

    ''' <summary>
    ''' The value as SQLite stores it: Guid as its text, Yes/No as -1 or 0, a date as sortable text.
    ''' </summary>
    Friend Function StoredValue() As Object
        If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
        Select Case OleDbType
            Case OleDbType.Guid
                Return New Guid(Value.ToString).ToString
            Case OleDbType.Boolean
                Return If(CBool(Value), -1, 0)
            Case OleDbType.Date
                Return JetSql.DateText(CDate(Value))
        End Select
        If TypeOf Value Is Guid Then Return Value.ToString
        If TypeOf Value Is Boolean Then Return If(CBool(Value), -1, 0)
        If TypeOf Value Is Date Then Return JetSql.DateText(CDate(Value))
        Return Value
    End Function
End Class

Public Class OleDbParameterCollection
    Inherits List(Of OleDbParameter)

    Public Overloads Function Add(ByVal Parameter As OleDbParameter) As OleDbParameter
        MyBase.Add(Parameter)
        Return Parameter
    End Function

    ''' <summary>
    ''' A name finds its parameter with or without the leading "@".
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As OleDbParameter
        Get
            Dim Wanted As String = Name.TrimStart("@"c)
            Dim Found = Find(Function(p) String.Equals(p.ParameterName.TrimStart("@"c), Wanted, StringComparison.OrdinalIgnoreCase))
            If Found Is Nothing Then Throw New IndexOutOfRangeException("No parameter named " & Name)
            Return Found
        End Get
    End Property
End Class

Public Class OleDbCommand
    Implements IDisposable
    Public Property Connection As OleDbConnection
    Public Property CommandText As String = ""
    Public Property CommandType As CommandType = CommandType.Text
    Public ReadOnly Property Parameters As New OleDbParameterCollection

    Public Sub New()
    End Sub

    Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
        Me.CommandText = CommandText
        Me.Connection = Connection
    End Sub

    Public Function ExecuteNonQuery() As Integer
        Return Execute(Function(Cmd) Cmd.ExecuteNonQuery(), "ExecuteNonQuery")
    End Function

    ''' <summary>
    ''' The first column of the first row, Nothing when there is no row.
    ''' </summary>
    Public Function ExecuteScalar() As Object
        Return Execute(Function(Cmd) Cmd.ExecuteScalar(), "ExecuteScalar")
    End Function

    ''' <summary>
    ''' Runs the built command on the open connection; database errors surface as OleDbException.
    ''' </summary>
    Private Function Execute(Of T)(ByVal Run As Func(Of SqliteCommand, T), ByVal Name As String) As T
        If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException(Name & " requires an open and available Connection.")
        End If
        Try
            Using Cmd = Build()
                Return Run(Cmd)
            End Using
        Catch ex As SqliteException
            Throw New OleDbException(ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' The translated SQL with the parameters bound by position: the n-th placeholder takes the
    ''' n-th parameter, whatever their names.
    ''' </summary>
    Friend Function Build() As SqliteCommand
        Dim Placeholders As Integer
        Dim Cmd = Connection.Sqlite.CreateCommand()
        Cmd.CommandText = JetSql.Translate(CommandText, Placeholders)
        For i As Integer = 0 To Placeholders - 1
            Cmd.Parameters.AddWithValue("$p" & i, If(i < Parameters.Count, Parameters(i).StoredValue, DBNull.Value))
        Next
        Return Cmd
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataAdapter
    Public Property SelectCommand As OleDbCommand

    Public Sub New(ByVal SelectCommand As OleDbCommand)
        Me.SelectCommand = SelectCommand
    End Sub

    ''' <summary>
    ''' Adds the result as a table named "Table". Like OleDb, a closed connection is opened for the
    ''' call and closed again.
    ''' </summary>
    Public Function Fill(ByVal DataSet As DataSet) As Integer
        Dim Conn = SelectCommand.Connection
        Dim WasClosed As Boolean = Conn.State <> ConnectionState.Open
        If WasClosed Then Conn.Open()
        Try
            Using Cmd = SelectCommand.Build(), Reader = Cmd.ExecuteReader()
                Dim Table = JetSql.Load(Reader)
                Table.TableName = If(DataSet.Tables.Count = 0, "Table", "Table" & DataSet.Tables.Count)
                DataSet.Tables.Add(Table)
                Return Table.Rows.Count
            End Using
        Catch ex As SqliteException
            Throw New OleDbException(ex.Message, ex)
        Finally
            If WasClosed Then Conn.Close()
        End Try
    End Function
End Class

''' <summary>
''' The Jet SQL forms the program writes, put into SQLite's: Select Top N, Delete *, {guid {...}},
''' True/False, #date#, ALTER TABLE ... ADD COLUMN with Bit, TEXT(n) or Number, @@IDENTITY and
''' @name placeholders. Brackets, joins in parentheses, Like and unions SQLite reads as they are.
''' </summary>
Friend Module JetSql
    Private ReadOnly AlterColumn As New Regex("^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+COLUMN\s+(\S+)\s+(\w+)\s*(\(\s*\d+\s*\))?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly GuidLiteral As New Regex("\G\{guid\s*\{([0-9a-fA-F-]+)\}\}", RegexOptions.IgnoreCase)
    Private ReadOnly TopClause As New Regex("\G\s+(\d+)", RegexOptions.IgnoreCase)

    Public Function DateText(ByVal Value As Date) As String
        Return Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The SQLite column type of a Jet column type: Bit is BIT, Number DOUBLE, text TEXT.
    ''' </summary>
    Private Function ColumnType(ByVal JetType As String) As String
        Select Case JetType.ToUpperInvariant
            Case "BIT", "YESNO" : Return "BIT NOT NULL DEFAULT 0"
            Case "NUMBER", "DOUBLE" : Return "DOUBLE"
            Case "INTEGER", "LONG" : Return "INTEGER"
            Case "DATETIME" : Return "DATETIME"
            Case Else : Return "TEXT COLLATE NOCASE"
        End Select
    End Function

    Public Function Translate(ByVal Sql As String, ByRef Placeholders As Integer) As String
        Placeholders = 0
        Dim Alter = AlterColumn.Match(Sql)
        If Alter.Success Then
            Return "ALTER TABLE " & Alter.Groups(1).Value & " ADD COLUMN " & Alter.Groups(2).Value & " " & ColumnType(Alter.Groups(3).Value)
        End If

        Dim Out As New StringBuilder
        Dim Limit As String = Nothing
        Dim LastWord As String = ""
        Dim i As Integer = 0
        While i < Sql.Length
            Dim c As Char = Sql(i)
            If c = "'"c Then
                Dim j = i + 1
                While j < Sql.Length
                    If Sql(j) = "'"c Then
                        If j + 1 < Sql.Length AndAlso Sql(j + 1) = "'"c Then j += 1 Else Exit While
                    End If
                    j += 1
                End While
                Out.Append(Sql, i, Math.Min(j + 1, Sql.Length) - i)
                i = j + 1
            ElseIf c = "["c Then
                Dim j = Sql.IndexOf("]"c, i)
                If j < 0 Then j = Sql.Length - 1
                Out.Append(Sql, i, j - i + 1)
                i = j + 1
            ElseIf c = "{"c AndAlso GuidLiteral.IsMatch(Sql, i) Then
                Dim m = GuidLiteral.Match(Sql, i)
                Out.Append("'" & m.Groups(1).Value.ToLowerInvariant & "'")
                i += m.Length
            ElseIf c = "#"c AndAlso Sql.IndexOf("#"c, i + 1) > 0 Then
                Dim j = Sql.IndexOf("#"c, i + 1)
                Out.Append("'" & DateText(Date.Parse(Sql.Substring(i + 1, j - i - 1), CultureInfo.InvariantCulture)) & "'")
                i = j + 1
            ElseIf String.Compare(Sql, i, "@@IDENTITY", 0, 10, StringComparison.OrdinalIgnoreCase) = 0 Then
                Out.Append("last_insert_rowid()")
                i += 10
            ElseIf c = "@"c OrElse c = "?"c Then
                Dim j = i + 1
                While j < Sql.Length AndAlso (Char.IsLetterOrDigit(Sql(j)) OrElse Sql(j) = "_"c)
                    j += 1
                End While
                Out.Append("$p" & Placeholders)
                Placeholders += 1
                i = j
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                Dim j = i
                While j < Sql.Length AndAlso (Char.IsLetterOrDigit(Sql(j)) OrElse Sql(j) = "_"c)
                    j += 1
                End While
                Dim Word = Sql.Substring(i, j - i)
                i = j
                Select Case Word.ToUpperInvariant
                    Case "TRUE"
                        Out.Append("-1")
                    Case "FALSE"
                        Out.Append("0")
                    Case "TOP"
                        Dim m = TopClause.Match(Sql, i)
                        If LastWord = "SELECT" AndAlso Limit Is Nothing AndAlso m.Success Then
                            Limit = m.Groups(1).Value
                            i += m.Length
                        Else
                            Out.Append(Word)
                        End If
                    Case "DELETE"
                        Out.Append(Word)
                        Dim k = i
                        While k < Sql.Length AndAlso Char.IsWhiteSpace(Sql(k))
                            k += 1
                        End While
                        If k < Sql.Length AndAlso Sql(k) = "*"c Then i = k + 1
                    Case Else
                        Out.Append(Word)
                End Select
                LastWord = Word.ToUpperInvariant
            Else
                Out.Append(c)
                i += 1
            End If
        End While
        If Limit IsNot Nothing Then Out.Append(" LIMIT " & Limit)
        Return Out.ToString
    End Function

    ''' <summary>
    ''' The rows of a result as a DataTable typed the way OleDb types Access columns. A column's type
    ''' comes from its declared type; a computed column takes the type of its values. A name that
    ''' stands twice is given as Table.Column, as Jet does.
    ''' </summary>
    Public Function Load(ByVal Reader As SqliteDataReader) As DataTable
        Dim Rows As New List(Of Object())
        While Reader.Read()
            Dim Values(Reader.FieldCount - 1) As Object
            Reader.GetValues(Values)
            Rows.Add(Values)
        End While

        Dim Table As New DataTable
        Dim Schema = Reader.GetColumnSchema()
        Dim Kinds(Reader.FieldCount - 1) As Type
        For c As Integer = 0 To Reader.FieldCount - 1
            Dim Declared As String = If(Schema(c).DataTypeName, "").ToUpperInvariant
            Dim Kind As Type
            If Declared.StartsWith("GUID") Then
                Kind = GetType(Guid)
            ElseIf Declared.StartsWith("BIT") Then
                Kind = GetType(Boolean)
            ElseIf Declared.StartsWith("DATETIME") Then
                Kind = GetType(Date)
            ElseIf Declared.StartsWith("DOUBLE") OrElse Declared.StartsWith("REAL") Then
                Kind = GetType(Double)
            ElseIf Declared.StartsWith("INT") Then
                Kind = GetType(Integer)
            ElseIf Declared.StartsWith("TEXT") Then
                Kind = GetType(String)
            Else
                Dim Column = c
                Dim First = Rows.Select(Function(r) r(Column)).FirstOrDefault(Function(v) Not IsDBNull(v))
                If TypeOf First Is Long Then
                    Kind = GetType(Integer)
                ElseIf First Is Nothing Then
                    Kind = GetType(String)
                Else
                    Kind = First.GetType
                End If
            End If
            Kinds(c) = Kind
            Dim Name = Reader.GetName(c)
            If Table.Columns.Contains(Name) Then Name = Schema(c).BaseTableName & "." & Name
            Table.Columns.Add(Name, Kind)
        Next

        For Each Values In Rows
            For c As Integer = 0 To Values.Length - 1
                If IsDBNull(Values(c)) Then Continue For
                If Kinds(c) Is GetType(Guid) Then
                    Values(c) = New Guid(CStr(Values(c)))
                ElseIf Kinds(c) Is GetType(Boolean) Then
                    Values(c) = CDbl(Values(c)) <> 0
                ElseIf Kinds(c) Is GetType(Date) Then
                    Values(c) = Date.Parse(CStr(Values(c)), CultureInfo.InvariantCulture)
                ElseIf Kinds(c) Is GetType(String) Then
                    Values(c) = Convert.ToString(Values(c), CultureInfo.InvariantCulture)
                Else
                    Values(c) = Convert.ChangeType(Values(c), Kinds(c), CultureInfo.InvariantCulture)
                End If
            Next
            Table.Rows.Add(Values)
        Next
        Return Table
    End Function
End Module
