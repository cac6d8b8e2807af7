''' <summary>
''' Maps one row of the GroupToMap table, which pairs a UserGroupID with a MapID under the Guid key
''' MapToGroupID, onto three properties and moves it to and from the database through OleDb. Fetch
''' loads a row by key into the properties, AddNew inserts the current property values, Update
''' writes them back by key, and Delete removes the row whose key is in MapToGroupID, so callers set
''' or fetch the properties before calling a write method. GetListGroupToMap reads many rows into a
''' DataView cached in GlDataView, which DvwGroupToMap serves lazily and FetchFirst uses to load the
''' first row or create one. Methods that build their own command first take a connection from
''' ClsGlobal.GetConnection; caught OleDbExceptions return False and leave their text in
''' ErrorMessage.
''' </summary>
Public Class ClsGroupToMap
    Public XmlFileName As String
    ''' <summary>
    ''' Holds the view from the last GetListGroupToMap call; DvwGroupToMap fills it on first read
    ''' and ResetList refreshes it.
    ''' </summary>
    Private GlDataView As DataView
    Private _MapToGroupID As Guid
    Private _UserGroupID As Guid
    Private _MapID As Guid
    Public SqlConnection As New OleDb.OleDbConnection()
    ''' <summary>
    ''' Set to the message of the last caught OleDbException; a later successful call does not reset
    ''' it.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' An empty string means GetListGroupToMap uses its own default select.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Backs NoNewGuid; it starts False, so AddNew generates keys unless told otherwise.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' Asks for at most one key and returns True as soon as a row exists. On an empty table the
    ''' function falls through to the Boolean default False, and any exception from the query is
    ''' swallowed, also giving False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim dvw As DataView = ClsGlobal.Query("Select Top 1 MapToGroupID from GroupToMap")
            If dvw.Count > 0 Then
                HasItems = True
                Exit Function
            End If
        Catch
            HasItems = False
        End Try
    End Function
    ''' <summary>
    ''' When non-empty, this replaces the whole default select in GetListGroupToMap. Any Criteria is
    ''' still appended after it with " Where ", so when criteria are passed the replacement must end
    ''' where a WHERE clause can follow.
    ''' </summary>
    Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Criteria is raw SQL text placed after " Where ". For example, Criteria "MapID = X" builds
    ''' "Select  GroupToMap.* From GroupToMap  Where MapID = X". The result is also stored in
    ''' GlDataView, so every call replaces the list that DvwGroupToMap serves.
    ''' </summary>
    Public Function GetListGroupToMap(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDb.OleDbCommand()
        Dim DataSet As DataSet
        Dim DataAdapter As OleDb.OleDbDataAdapter
        Dim RowsNumber As Integer
        Dim I As Integer
        GetListGroupToMap = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim Sql As String
        If SqlSpecial = "" Then
            Sql = "Select  GroupToMap.* "
            Sql = Sql & "From GroupToMap "
        Else
            Sql = SqlSpecial
        End If
        If Not Criteria = "" Then
            Sql = Sql & " Where " & Criteria
        End If
        SqlCommand.CommandText = Sql
        DataAdapter = New OleDb.OleDbDataAdapter(SqlCommand)
        DataSet = New DataSet()
        ' Fill opens a closed connection itself and returns it to its prior state, so this read
        ' works whether or not GetConnection hands back an open connection.
        DataAdapter.Fill(DataSet) 'Executes SQL query
        ' With no table the function returns Nothing and GlDataView becomes Nothing, so the next
        ' DvwGroupToMap read queries again.
        If DataSet.Tables.Count > 0 Then
            GetListGroupToMap = DataSet.Tables(0).DefaultView
        End If
        GlDataView = GetListGroupToMap
        Return GetListGroupToMap
    End Function
    ''' <summary>
    ''' Replaces SqlConnection with whatever ClsGlobal.GetConnection returns without calling Open.
    ''' The ExecuteNonQuery calls in Update, AddNew, Delete and DeleteAll therefore need that
    ''' connection to be open already.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub
    ''' <summary>
    ''' Writes UserGroupID and MapID to the row whose key equals MapToGroupID. A key that matches no
    ''' row changes nothing and still returns True, because only an OleDbException gives False.
    ''' </summary>
    Public Function Update() As Boolean
        Dim SqlUpdateCommand As OleDb.OleDbCommand
        Dim Sql As String
        If CheckData() = False Then
            Update = False
        Else
            Try
                Dim Crypt As New CommonLib.CryptoCore()
                OpenConnection()
                Sql = "Update GroupToMap Set"
                Sql = Sql & "[UserGroupID] = @UserGroupID,"
                Sql = Sql & "[MapID] = @MapID"
                Sql = Sql & " Where [MapToGroupID] = @MapToGroupID"
                SqlUpdateCommand = New OleDb.OleDbCommand(Sql, SqlConnection)
                ' OleDb binds parameters by position, not by name, so they are added in the order
                ' their placeholders appear in the SQL: UserGroupID, MapID, then the key.
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
                SqlUpdateCommand.Parameters("UserGroupID").Value = UserGroupID
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
                SqlUpdateCommand.Parameters("MapID").Value = MapID
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("MapToGroupID", OleDb.OleDbType.Guid, 8, "MapToGroupID"))
                SqlUpdateCommand.Parameters("MapToGroupID").Value = MapToGroupID
                SqlUpdateCommand.ExecuteNonQuery()
                Update = True
            Catch Ex As OleDb.OleDbException
                Update = False
                ErrorMessage = Ex.Message
            End Try
        End If
    End Function
    ''' <summary>
    ''' Inserts the three current property values as a new row. It returns False only for a caught
    ''' OleDbException, since CheckData always passes.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim Sql As String
        Dim Id As Long
        Dim SqlStr As String
        Dim Cmd As OleDb.OleDbCommand
        If CheckData() = False Then
            AddNew = False
        Else
            Dim Crypt As New CommonLib.CryptoCore()
            OpenConnection()
            Sql = "Insert Into GroupToMap (" & _
                            "  [MapToGroupID]" & _
                            ",  [UserGroupID]" & _
                            ",  [MapID]" & _
                            ")"
            Sql = Sql & "Values ( @MapToGroupID " & _
                           ", " & " @UserGroupID " & _
                                    ", " & " @MapID " & _
                                  ")"
            SqlStr = Sql
            Cmd = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            ' As in Update, parameter order must follow the VALUES list, because OleDb matches
            ' placeholders by position.
            Cmd.Parameters.Add(New OleDb.OleDbParameter("MapToGroupID", OleDb.OleDbType.Guid, 8, "MapToGroupID"))
            ' With NoNewGuid set, the caller's MapToGroupID is inserted as is. Otherwise a fresh
            ' Guid is generated and copied back into MapToGroupID, so the caller can read the new
            ' key after the insert.
            If NoNewGuid Then
                Cmd.Parameters("MapToGroupID").Value = MapToGroupID
            Else
                Dim NewGuid As Guid = Guid.NewGuid
                Cmd.Parameters("MapToGroupID").Value = NewGuid
                MapToGroupID = NewGuid
            End If
            Cmd.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
            Cmd.Parameters("UserGroupID").Value = UserGroupID
            Cmd.Parameters.Add(New OleDb.OleDbParameter("MapID", OleDb.OleDbType.Guid, 8, "MapID"))
            Cmd.Parameters("MapID").Value = MapID
            ' Only the execute is inside the Try; exceptions from OpenConnection or from building
            ' the command reach the caller.
            Try
                Cmd.ExecuteNonQuery()
                AddNew = True
            Catch Ex As OleDb.OleDbException
                Dim M As String = Ex.Message
                AddNew = False
                ErrorMessage = Ex.Message
            End Try
        End If
    End Function
    ''' <summary>
    ''' Clear runs first, so NULL columns, and all three properties when no row matches, end as
    ''' Guid.Empty. The key field is then set to the argument before the query, so after a miss it
    ''' still holds that value: Fetch(k) on a missing k returns False with MapToGroupID = k and the
    ''' other two Empty. True requires exactly one matching row.
    ''' </summary>
    Public Function Fetch(ByVal MapToGroupID As Guid) As Boolean
        Try
            Dim DataSet As DataSet
            Dim DataAdapter As OleDb.OleDbDataAdapter
            Dim DataView As DataView
            Dim SqlCommand As OleDb.OleDbCommand
            Me.Clear()
            OpenConnection()
            SqlCommand = New OleDb.OleDbCommand()
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            _MapToGroupID = MapToGroupID
            Dim SqlStr As String
            SqlStr = "Select * From GroupToMap" & _
                    " where 	" & _
                    "MapToGroupID = @MapToGroupID"
            SqlCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("MapToGroupID", OleDb.OleDbType.Guid, 8, "MapToGroupID"))
            SqlCommand.Parameters("MapToGroupID").Value = MapToGroupID
            DataAdapter = New OleDb.OleDbDataAdapter(SqlCommand)
            DataSet = New DataSet()
            DataAdapter.Fill(DataSet) 'Executes SQL query
            ' If the adapter returns no table, Fetch is never assigned and returns the Boolean
            ' default False.
            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then
                    ' Each non-null column value is converted to its string form by GuidConverter
                    ' and parsed back into a Guid with New Guid.
                    If Not IsDBNull(DataView(0)("MapToGroupID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        MapToGroupID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("MapToGroupID")))
                    End If
                    If Not IsDBNull(DataView(0)("UserGroupID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        UserGroupID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(DataView(0)("MapID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        MapID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("MapID")))
                    End If
                    Dim Crypt As New CommonLib.CryptoCore()
                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch Ex As OleDb.OleDbException
            ErrorMessage = Ex.Message
            Fetch = False
        End Try
    End Function
    ''' <summary>
    ''' Always True, so the rejection branches in Update and AddNew are never taken.
    ''' </summary>
    Public Function CheckData() As Boolean
        CheckData = True
    End Function
    Public Property MapToGroupID() As Guid
        Get
            Return _MapToGroupID
        End Get
        Set(ByVal Value As Guid)
            _MapToGroupID = Value
        End Set
    End Property
    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property
    Public Property MapID() As Guid
        Get
            Return _MapID
        End Get
        Set(ByVal Value As Guid)
            _MapID = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Removes every row in GroupToMap with no filter. GlDataView is not touched, so DvwGroupToMap
    ''' keeps showing the old rows until ResetList.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim Sql As String = "Delete * From GroupToMap "
            Dim SqlDeleteCommand As OleDb.OleDbCommand
            SqlDeleteCommand = New OleDb.OleDbCommand(Sql, SqlConnection)
            SqlDeleteCommand.ExecuteNonQuery()
            DeleteAll = True
        Catch Ex As OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = Ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the current MapToGroupID property, not by an argument; after Clear that key is
    ''' Guid.Empty. It returns True even when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            Dim SqlStr As String
            OpenConnection()
            SqlStr = "Delete From GroupToMap Where "
            SqlStr = SqlStr & " MapToGroupID = @MapToGroupID"
            Dim SqlDeleteCommand As OleDb.OleDbCommand
            SqlDeleteCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            SqlDeleteCommand.Parameters.Add(New OleDb.OleDbParameter("MapToGroupID", OleDb.OleDbType.Guid, 8, "MapToGroupID"))
            SqlDeleteCommand.Parameters("MapToGroupID").Value = MapToGroupID
            SqlDeleteCommand.ExecuteNonQuery()
            Delete = True
        Catch Ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = Ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns 0 when the query gives no table or not exactly one row, and also when any exception
    ''' is raised, because the empty Catch leaves the Long default in place.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            Dim SqlStr As String
            Dim DataSet As DataSet
            Dim DataAdapter As OleDb.OleDbDataAdapter
            Dim DataView As DataView
            Dim SqlCommand As OleDb.OleDbCommand
            OpenConnection()
            SqlCommand = New OleDb.OleDbCommand()
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            SqlStr = "Select Max(MapToGroupID) as MaxID From GroupToMap"
            'Get new Id
            SqlCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            DataAdapter = New OleDb.OleDbDataAdapter(SqlCommand)
            DataSet = New DataSet()
            DataAdapter.Fill(DataSet) 'Executes SQL query
            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(DataView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Loads the first row of the cached list in the order the provider returned it. When the list
    ''' is empty it inserts a row from the current property values and returns AddNew's result. The
    ''' cached view is not refreshed after that insert, so DvwGroupToMap still reports zero rows
    ''' until ResetList is called.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If Me.DvwGroupToMap.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            ' The key is read from the first row of the cached view and passed through its string
            ' form to build the Guid that Fetch needs.
            FetchFirst = Fetch(New Guid(Me.DvwGroupToMap(0)("MapToGroupID").ToString()))
        End If
    End Function
    ''' <summary>
    ''' Has no body, so Clear leaves every property at Guid.Empty and FetchFirst inserts whatever
    ''' values the properties already hold.
    ''' </summary>
    Sub GetDefaulValues()
    End Sub
    Public Sub Clear()
        MapToGroupID = Guid.Empty
        UserGroupID = Guid.Empty
        MapID = Guid.Empty
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Re-queries with no criteria, but SqlSpecial still applies.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToMap("")
    End Sub
    ''' <summary>
    ''' Loads the list on first read and returns the cached view afterwards. The setter discards the
    ''' value and only shows a message box.
    ''' </summary>
    Public Property DvwGroupToMap() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToMap("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
