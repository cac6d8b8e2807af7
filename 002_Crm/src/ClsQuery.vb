' Maps rows of the Query table to one in-memory record (ID, name, related screen) and reads and
' writes them through OleDb. The write, fetch and delete methods call OpenConnection first; on an
' OleDbException they store its message in ErrorMessage and return False. Update and AddNew run
' CheckData before touching the database, and AddNew reads the generated identity back into
' QueryID. List reads are cached in GlDataView, which DvwQuery fills on first use and ResetList
' refreshes. FetchFirst uses that cache to either load the first row or insert a default one.
Imports System.Data.OleDb
Imports CommonLib.CryptoCore
Imports System.Data
Imports CommonLib

Public Class ClsQuery
     Public XmlFileName As String
     ''' <summary>
     ''' Cached list shared by GetListQuery, ResetList, DvwQuery and FetchFirst; it stays as last
     ''' loaded until one of the first two reloads it, so rows added or deleted since then are not
     ''' seen through DvwQuery.
     ''' </summary>
     Dim GlDataView As DataView
#Region "Declara Campi"
     Dim _QueryID As long
     Dim _QueryName As String = ""
     Dim _RelatedScreen As String = ""
     ''' <summary>
     ''' Replaced with the result of GetConnection on every OpenConnection call, so each command
     ''' uses the connection from the latest call.
     ''' </summary>
     Public SqlConnection As New OleDbConnection()
     ''' <summary>
     ''' Holds the message of the last failure and is not cleared on success, so it is only
     ''' meaningful after a method returned False.
     ''' </summary>
     Public ErrorMessage As String
     Public TheConnectionString As String

#End Region
#Region "AP Support Member"
     ''' <summary>
     ''' Returns True only when the probe yields a row; an empty table falls through to the
     ''' function's default False, and any exception also gives False.
     ''' </summary>
     Public Overloads Function HasItems() As Boolean
         Try
             Dim dvwTest As DataView
             dvwTest = Query("Select Top 1 QueryID from Query")
             If dvwTest.Count > 0 Then
                 Return True
             End If
         Catch
             Return False
         End Try
     End Function
     ''' <summary>
     ''' When non-empty, replaces the default SELECT in GetListQuery; a criteria string is still
     ''' appended after it with Where.
     ''' </summary>
     Dim _SqlSpecial As String = ""


    Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = value
        End Set
    End Property

#End Region
#Region "Interface"
    ''' <summary>
    ''' Appends Criteria verbatim as a Where clause, fills a DataSet and returns the first table's
    ''' default view, also storing it in GlDataView. For example Criteria "QueryName = 'A'" with no
    ''' SqlSpecial gives "Select  Query.* From Query  Where QueryName = 'A'". Exceptions are not
    ''' caught here, and if no table comes back the result is Nothing.
    ''' </summary>
    Public Function GetListQuery(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        Dim sql As String
        Dim Ds As DataSet
        Dim Da As OleDbDataAdapter
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            sql = "Select  Query.* "
            sql += "From Query "
        Else
            sql = SqlSpecial
        End If
        If Criteria <> "" Then
            sql = sql & " Where " & criteria
        End If
        SqlCommand.CommandText = sql
        Da = New OleDbDataAdapter(SqlCommand)
        Ds = New DataSet

        Da.Fill(Ds)

        If Ds.Tables.Count > 0 Then
            GetListQuery = Ds.Tables(0).DefaultView
        End If


        glDataView = GetListQuery
        Return GetListQuery
    End Function
    Private Sub OpenConnection()
        SqlConnection = GetConnection()
    End Sub
    ''' <summary>
    ''' Writes name and screen to the row whose QueryID equals the property. The affected row count
    ''' is ignored, so an ID with no matching row still returns True; only OleDbException is caught.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Sql As String
        If CheckData = False Then
            Return False
        End If
        Try
            Dim obj As New CryptoCore()
            OpenConnection()
            Sql = "Update Query Set"
            Sql += "[QueryName] = @QueryName,"
            Sql += "[RelatedScreen] = @RelatedScreen"
            Sql += " Where [QueryID] = @QueryID"
            ' OleDb binds parameters by position, not by name, so they must be added in the same
            ' order as the markers in the SQL: name, screen, then ID.
            Dim InsertCommand As New OleDbCommand(sql, SqlConnection)
            InsertCommand.Parameters.Add(New OleDbParameter("QueryName", OleDbType.VarWChar))
            InsertCommand.Parameters("QueryName").Size = 50
            ' Empty strings are stored as NULL rather than empty text; Fetch skips NULL columns,
            ' so they read back as the "" set by Clear.
            If QueryName <> "" Then
                InsertCommand.Parameters("QueryName").Value = QueryName
            Else
                InsertCommand.Parameters("QueryName").Value = DBNull.Value
            End If
            InsertCommand.Parameters.Add(New OleDbParameter("RelatedScreen", OleDbType.VarWChar))
            InsertCommand.Parameters("RelatedScreen").Size = 100
            If RelatedScreen <> "" Then
                InsertCommand.Parameters("RelatedScreen").Value = RelatedScreen
            Else
                InsertCommand.Parameters("RelatedScreen").Value = DBNull.Value
            End If
            InsertCommand.Parameters.Add(New OleDbParameter("QueryID", OleDbType.integer))
            InsertCommand.Parameters("QueryID").Value = QueryID
            InsertCommand.ExecuteNonQuery()
            Return True
        Catch exp As System.Data.OleDb.OleDbException
            Me.ErrorMessage = exp.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Inserts the current name and screen, then sets QueryID to the identity the database
    ''' assigned. A CheckData failure returns False before any connection is opened; errors from
    ''' OpenConnection or from building the command are outside the Try and propagate.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim sql As String
        If CheckData = False Then
            Return False
        End If

        Dim obj As New CryptoCore()

        OpenConnection()

        Sql = "Insert Into Query (  [QueryName],  [RelatedScreen])"
        Sql += "Values ( @QueryName ,  @RelatedScreen )"

        Dim InsertCommand As New OleDbCommand(sql, SqlConnection)
        InsertCommand.Parameters.Add(New OleDbParameter("QueryName", OleDbType.VarWChar))
        InsertCommand.Parameters("QueryName").Size = 50
        If QueryName <> "" Then
            InsertCommand.Parameters("QueryName").Value = QueryName
        Else
            InsertCommand.Parameters("QueryName").Value = DBNull.Value
        End If
        InsertCommand.Parameters.Add(New OleDbParameter("RelatedScreen", OleDbType.VarWChar))
        InsertCommand.Parameters("RelatedScreen").Size = 100
        If RelatedScreen <> "" Then
            InsertCommand.Parameters("RelatedScreen").Value = RelatedScreen
        Else
            InsertCommand.Parameters("RelatedScreen").Value = DBNull.Value
        End If
        Try
            InsertCommand.ExecuteNonQuery()
            ' Set before the identity read; if that read throws an OleDbException the result
            ' becomes False even though the row is already inserted.
            AddNew = True
            ' QueryID is read back on the same connection right after the insert.
            InsertCommand.Parameters.Clear()
            ' The parameters are cleared because this statement has no markers; @@IDENTITY gives
            ' the last identity value generated on this connection.
            InsertCommand.CommandText = "Select @@IDENTITY"
            QueryID = Convert.ToInt64(InsertCommand.ExecuteScalar())
        Catch exp As OleDbException
            Dim msg As String
            msg = exp.Message
            AddNew = False
            ErrorMessage = exp.Message
        End Try
     End Function
    ''' <summary>
    ''' Resets the object with Clear, then loads the row with the given ID. It returns True only
    ''' when exactly one row matches; no row, several rows or an OleDbException give False and leave
    ''' the cleared values plus the requested ID.
    ''' </summary>
    Public Function Fetch(ByVal QueryID As Long) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim dv As DataView
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' The parameter named QueryID hides the property inside this method, so the stored ID
            ' is set through the field directly.
            _Queryid = QueryID
            Dim Ds As DataSet
            Dim sql As String
            sql = "Select * From Query where 	QueryID = @QueryID"

            SqlCommand = New OleDbCommand(sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("@QueryID", OleDbType.Double, 0, "QueryID"))

            SqlCommand.Parameters("@QueryID").Value = QueryID

            Dim Da As New OleDbDataAdapter(SqlCommand)
            Ds = New DataSet()

            Da.Fill(Ds)


            If Ds.Tables.Count > 0 Then
                dv = Ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    ' Here QueryID is the parameter, so this line does not change the property;
                    ' the ID kept is the one already written to the field.
                    If (Not IsDBNull(dv(0)("QueryID"))) Then QueryID = CType(dv(0)("QueryID"), Integer)
                    If (Not IsDBNull(dv(0)("QueryName"))) Then QueryName = CType(dv(0)("QueryName"), String)
                    If (Not IsDBNull(dv(0)("RelatedScreen"))) Then RelatedScreen = CType(dv(0)("RelatedScreen"), String)
                    Dim obj As New CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch exp As System.Data.OleDb.OleDbException
            ErrorMessage = exp.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Limits match the parameter sizes used by Update and AddNew; a 51-character name sets
    ''' ErrorMessage and returns False. The properties never return Nothing, so Length always has a
    ''' string to work on.
    ''' </summary>
    Public Function CheckData() As Boolean
        If QueryName.Length > 50 Then
             Me.ErrorMessage = "QueryName can have maximum 50 characters"
             Return False
         End If

        If RelatedScreen.Length > 100 Then
             Me.ErrorMessage = "RelatedScreen can have maximum 100 characters"
             Return False
         End If

        Return True
    End Function
#End Region

#Region "Properties"
       Public Property QueryID() As long
             Get
                   Return _QueryID
             End Get
             Set(ByVal Value As long)
                   _QueryID = Value
             End Set
       End Property
       Public Property QueryName() As String
             Get
                   ' Comparing a string to Nothing in VB also matches "", so both end up as "";
                   ' this keeps the Length calls in CheckData from meeting Nothing.
                   If _QueryName = Nothing Then _QueryName = ""
                   Return _QueryName
             End Get
             Set(ByVal Value As String)
                   _QueryName = Value
             End Set
       End Property
       Public Property RelatedScreen() As String
             Get
                   If _RelatedScreen = Nothing Then _RelatedScreen = ""
                   Return _RelatedScreen
             End Get
             Set(ByVal Value As String)
                   _RelatedScreen = Value
             End Set
       End Property
    ''' <summary>
    ''' Always returns True, so it never blocks a save.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

#End Region

#Region "Delete"
    ''' <summary>
    ''' Removes every row of the table; the Delete * form is Access SQL syntax.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim sql As String
            sql = "Delete * From Query "
            Dim SqlCommand As New OleDbCommand(sql, SqlConnection)
            SqlCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch exp As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = exp.Message
        End Try

    End Function
    ''' <summary>
    ''' Deletes the row matching the current QueryID property; no match is not an error and still
    ''' returns True.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim sql As String
            sql = "Delete From Query Where "
            sql += " QueryID = @QueryID"
            Dim SqlCommand As New OleDbCommand(sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("QueryID", OleDbType.Double, 0, "QueryID"))
            SqlCommand.Parameters("QueryID").Value = QueryID
            SqlCommand.ExecuteNonQuery()
            Delete = True
        Catch exp As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = exp.Message
        End Try

    End Function
#End Region

#Region "Create a New Id"
    ''' <summary>
    ''' Returns the largest existing QueryID, not an unused one. An aggregate always yields one row;
    ''' on an empty table MaxID is NULL, the conversion to Integer throws, and the bare Catch
    ''' returns 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim dv As DataView
            Dim SqlCommand As New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim Ds As DataSet
            Dim sql As String
            sql = "Select Max(QueryID) as MaxID From Query"

            SqlCommand = New OleDbCommand(sql, SqlConnection)

            Dim Da As New OleDbDataAdapter(SqlCommand)
            Ds = New DataSet()

            Da.Fill(Ds)


            If Ds.Tables.Count > 0 Then
                dv = Ds.Tables(0).DefaultView
                If dv.Count = 1 Then
                    Return CType(dv(0)("MaxID"), Integer)
                Else
                    Return 0
                End If
            End If
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' If the cached list has no rows, applies defaults and inserts a new record, returning
    ''' AddNew's result; otherwise loads the first row in the view's order.
    ''' </summary>
    Public Function FetchFirst() As Boolean
           If DvwQuery.Count = 0 Then
                 GetDefaulValues()
                 Return AddNew()

           Else
                 Return Fetch(CInt(DvwQuery(0)("QueryID")))
           End If
    End Function

    Public Sub GetDefaulValues()
                          'qui mettete valori di default
    End Sub
    ''' <summary>
    ''' Blanks all three values first, then lets GetDefaulValues overwrite them, so any defaults set
    ''' there take precedence.
    ''' </summary>
    Public Sub Clear()
            QueryID = 0
            QueryName = ""
            RelatedScreen = ""

            GetDefaulValues()

    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Call after inserts or deletes so DvwQuery reflects the table again.
    ''' </summary>
    Public Sub ResetList()
        glDataView = GetListQuery("")
    End Sub
#End Region
    ''' <summary>
    ''' Loads the list on first read and returns the cache afterwards; assigning to it only shows a
    ''' message box and leaves the cache unchanged.
    ''' </summary>
    Public Property DvwQuery() As DataView
        Get
            If glDataView Is Nothing Then
                glDataView = GetListQuery("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Dim _noNewguid As Boolean

    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
