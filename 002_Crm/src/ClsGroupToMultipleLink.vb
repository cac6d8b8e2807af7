''' <summary>
''' Maps one row of the GroupToMultipleLink table, which pairs a UserGroupID with a MutipleLinkID
''' under the Guid key MultipleLinkToGroupID, onto three properties and persists it through OleDb.
''' Fetch fills the properties from a row chosen by key, AddNew inserts them, Update writes them
''' back by key, and Delete removes the row whose key the property holds, so the properties must be
''' set or fetched before a write. GetListGroupToMultipleLink caches a DataView in GlDataView that
''' DvwGroupToMultipleLink serves lazily and FetchFirst reads. Methods that build their own command
''' take a connection from ClsGlobal.GetConnection; caught OleDbExceptions return False and store
''' their text in ErrorMessage.
''' </summary>
Public Class ClsGroupToMultipleLink
    Public XmlFileName As String
    ''' <summary>
    ''' Holds the view from the last list query. DvwGroupToMultipleLink loads it when it is Nothing,
    ''' ResetList reloads it, and FetchFirst clears it after inserting.
    ''' </summary>
    Private GlDataView As DataView
    Private _MultipleLinkToGroupID As Guid
    Private _UserGroupID As Guid
    Private _MutipleLinkID As Guid
    Public SqlConnection As New OleDb.OleDbConnection()
    ''' <summary>
    ''' Receives the message of the last caught OleDbException; successful calls leave any earlier
    ''' text in place.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' An empty value selects the built-in query in GetListGroupToMultipleLink.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Backs NoNewGuid; its default False makes AddNew create a new key.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' Requests a single key and returns True when one exists. An empty table reaches the end of
    ''' the function and yields the Boolean default False; any exception is swallowed and also
    ''' yields False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim dvw As DataView = ClsGlobal.Query("Select Top 1 MultipleLinkToGroupID from GroupToMultipleLink")
            If dvw.Count > 0 Then
                HasItems = True
                Exit Function
            End If
        Catch
            HasItems = False
        End Try
    End Function
    ''' <summary>
    ''' A non-empty value replaces the whole default select. Criteria is still added after it with "
    ''' Where ", so when criteria are used the replacement must end where a WHERE clause can follow.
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
    ''' Criteria is inserted verbatim as SQL after " Where ". For example, Criteria "UserGroupID =
    ''' X" runs "Select  GroupToMultipleLink.* From GroupToMultipleLink  Where UserGroupID = X". The
    ''' returned view also becomes GlDataView, replacing the list that DvwGroupToMultipleLink
    ''' serves.
    ''' </summary>
    Public Function GetListGroupToMultipleLink(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDb.OleDbCommand()
        Dim DataSet As DataSet
        Dim DataAdapter As OleDb.OleDbDataAdapter
        Dim RowsNumber As Integer
        Dim I As Integer
        GetListGroupToMultipleLink = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim Sql As String
        If SqlSpecial = "" Then
            Sql = "Select  GroupToMultipleLink.* "
            Sql = Sql & "From GroupToMultipleLink "
        Else
            Sql = SqlSpecial
        End If
        If Not Criteria = "" Then
            Sql = Sql & " Where " & Criteria
        End If
        SqlCommand.CommandText = Sql
        DataAdapter = New OleDb.OleDbDataAdapter(SqlCommand)
        DataSet = New DataSet()
        ' Fill opens the connection if it is closed and restores its state afterwards, so this
        ' read does not depend on GetConnection returning an open connection.
        DataAdapter.Fill(DataSet) 'Executes SQL query
        ' No table leaves the result Nothing, which also sets GlDataView to Nothing, so the next
        ' DvwGroupToMultipleLink read queries again.
        If DataSet.Tables.Count > 0 Then
            GetListGroupToMultipleLink = DataSet.Tables(0).DefaultView
        End If
        GlDataView = GetListGroupToMultipleLink
        Return GetListGroupToMultipleLink
    End Function
    ''' <summary>
    ''' Replaces SqlConnection with the result of ClsGlobal.GetConnection and never opens it. The
    ''' ExecuteNonQuery calls in this class therefore rely on that connection already being open.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub
    ''' <summary>
    ''' Updates UserGroupID and MutipleLinkID for the row keyed by MultipleLinkToGroupID. It returns
    ''' True even if no row has that key; only an OleDbException makes it False.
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
                Sql = "Update GroupToMultipleLink Set"
                Sql = Sql & "[UserGroupID] = @UserGroupID,"
                Sql = Sql & "[MutipleLinkID] = @MutipleLinkID"
                Sql = Sql & " Where [MultipleLinkToGroupID] = @MultipleLinkToGroupID"
                SqlUpdateCommand = New OleDb.OleDbCommand(Sql, SqlConnection)
                ' OleDb matches parameters by position, so they are added in placeholder order:
                ' UserGroupID, MutipleLinkID, then the key in the WHERE clause.
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
                SqlUpdateCommand.Parameters("UserGroupID").Value = UserGroupID
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
                SqlUpdateCommand.Parameters("MutipleLinkID").Value = MutipleLinkID
                SqlUpdateCommand.Parameters.Add(New OleDb.OleDbParameter("MultipleLinkToGroupID", OleDb.OleDbType.Guid, 8, "MultipleLinkToGroupID"))
                SqlUpdateCommand.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
                SqlUpdateCommand.ExecuteNonQuery()
                Update = True
            Catch Ex As OleDb.OleDbException
                Update = False
                ErrorMessage = Ex.Message
            End Try
        End If
    End Function
    ''' <summary>
    ''' Inserts the current property values as a new row. The CheckData guard always passes, so only
    ''' an OleDbException during execution returns False.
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
            Sql = "Insert Into GroupToMultipleLink (" & _
                            "  [MultipleLinkToGroupID]" & _
                            ",  [UserGroupID]" & _
                            ",  [MutipleLinkID]" & _
                            ")"
            Sql = Sql & "Values ( @MultipleLinkToGroupID " & _
                           ", " & " @UserGroupID " & _
                                    ", " & " @MutipleLinkID " & _
                                  ")"
            SqlStr = Sql
            Cmd = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            ' Parameters must be added in the order of the VALUES list, because OleDb binds them
            ' by position.
            Cmd.Parameters.Add(New OleDb.OleDbParameter("MultipleLinkToGroupID", OleDb.OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            ' When NoNewGuid is True, the existing MultipleLinkToGroupID is used as the key.
            ' Otherwise a new Guid is created, inserted, and stored back in the property so the
            ' caller learns the new key.
            If NoNewGuid Then
                Cmd.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
            Else
                Dim NewGuid As Guid = Guid.NewGuid
                Cmd.Parameters("MultipleLinkToGroupID").Value = NewGuid
                MultipleLinkToGroupID = NewGuid
            End If
            Cmd.Parameters.Add(New OleDb.OleDbParameter("UserGroupID", OleDb.OleDbType.Guid, 8, "UserGroupID"))
            Cmd.Parameters("UserGroupID").Value = UserGroupID
            Cmd.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
            Cmd.Parameters("MutipleLinkID").Value = MutipleLinkID
            ' Only the execute is protected; errors from getting the connection or building the
            ' command propagate to the caller.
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
    ''' Clear runs first, so NULL columns, and every property when nothing matches, stay Guid.Empty.
    ''' The key field is then set to the argument before querying, so Fetch(k) for a missing k
    ''' returns False yet leaves MultipleLinkToGroupID = k. True needs exactly one matching row.
    ''' </summary>
    Public Function Fetch(ByVal MultipleLinkToGroupID As Guid) As Boolean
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
            _MultipleLinkToGroupID = MultipleLinkToGroupID
            Dim SqlStr As String
            SqlStr = "Select * From GroupToMultipleLink" & _
                    " where 	" & _
                    "MultipleLinkToGroupID = @MultipleLinkToGroupID"
            SqlCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            SqlCommand.Parameters.Add(New OleDb.OleDbParameter("MultipleLinkToGroupID", OleDb.OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            SqlCommand.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
            DataAdapter = New OleDb.OleDbDataAdapter(SqlCommand)
            DataSet = New DataSet()
            DataAdapter.Fill(DataSet) 'Executes SQL query
            ' When the adapter yields no table, Fetch is never assigned and returns the Boolean
            ' default False.
            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then
                    ' Each non-null column value is turned into its string form by GuidConverter
                    ' and parsed back with New Guid.
                    If Not IsDBNull(DataView(0)("MultipleLinkToGroupID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        MultipleLinkToGroupID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("MultipleLinkToGroupID")))
                    End If
                    If Not IsDBNull(DataView(0)("UserGroupID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        UserGroupID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(DataView(0)("MutipleLinkID")) Then
                        Dim MyGuidConverter As New System.ComponentModel.GuidConverter
                        MutipleLinkID = New Guid(MyGuidConverter.ConvertToString(DataView(0)("MutipleLinkID")))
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
    ''' Always returns True, so the validation branches in Update and AddNew never reject.
    ''' </summary>
    Public Function CheckData() As Boolean
        CheckData = True
    End Function
    Public Property MultipleLinkToGroupID() As Guid
        Get
            Return _MultipleLinkToGroupID
        End Get
        Set(ByVal Value As Guid)
            _MultipleLinkToGroupID = Value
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
    Public Property MutipleLinkID() As Guid
        Get
            Return _MutipleLinkID
        End Get
        Set(ByVal Value As Guid)
            _MutipleLinkID = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Deletes every row of GroupToMultipleLink without a filter. The cached GlDataView is left as
    ''' is, so it still lists the old rows until ResetList.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim Sql As String = "Delete * From GroupToMultipleLink "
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
    ''' Uses the MultipleLinkToGroupID property as the key; after Clear that is Guid.Empty. It
    ''' returns True whether or not a row was removed.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            Dim SqlStr As String
            OpenConnection()
            SqlStr = "Delete From GroupToMultipleLink Where "
            SqlStr = SqlStr & " MultipleLinkToGroupID = @MultipleLinkToGroupID"
            Dim SqlDeleteCommand As OleDb.OleDbCommand
            SqlDeleteCommand = New OleDb.OleDbCommand(SqlStr, SqlConnection)
            SqlDeleteCommand.Parameters.Add(New OleDb.OleDbParameter("MultipleLinkToGroupID", OleDb.OleDbType.Guid, 8, "MultipleLinkToGroupID"))
            SqlDeleteCommand.Parameters("MultipleLinkToGroupID").Value = MultipleLinkToGroupID
            SqlDeleteCommand.ExecuteNonQuery()
            Delete = True
        Catch Ex As OleDb.OleDbException
            Delete = False
            ErrorMessage = Ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Yields 0 when no table is returned, when the row count is not one, or when any exception
    ''' occurs, since the empty Catch leaves the Long default.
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
            SqlStr = "Select Max(MultipleLinkToGroupID) as MaxID From GroupToMultipleLink"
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
    ''' With an empty cached list, inserts a row from the current property values and returns
    ''' AddNew's result. Otherwise it fetches the first listed row.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If Me.DvwGroupToMultipleLink.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
            ' Dropping the cache makes the next DvwGroupToMultipleLink read query again, so it
            ' includes the row just inserted.
            GlDataView = Nothing
        Else
            ' The first row's key is converted to a string and parsed into the Guid that Fetch
            ' expects.
            FetchFirst = Fetch(New Guid(Me.DvwGroupToMultipleLink(0)("MultipleLinkToGroupID").ToString()))
        End If
    End Function
    ''' <summary>
    ''' Empty, so Clear leaves the properties at Guid.Empty and FetchFirst inserts whatever values
    ''' are already set.
    ''' </summary>
    Sub GetDefaulValues()
    End Sub
    Public Sub Clear()
        MultipleLinkToGroupID = Guid.Empty
        UserGroupID = Guid.Empty
        MutipleLinkID = Guid.Empty
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads the whole list without criteria; a non-empty SqlSpecial still replaces the default
    ''' select.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToMultipleLink("")
    End Sub
    ''' <summary>
    ''' Queries once when the cache is Nothing and then returns the cached view. Assigning to this
    ''' property keeps nothing and shows a message box.
    ''' </summary>
    Public Property DvwGroupToMultipleLink() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToMultipleLink("")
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
