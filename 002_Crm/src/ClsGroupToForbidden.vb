' Maps rows of the GroupToForbidden table, each keyed by ForbiddenToGroupID and carrying
' UserGroupID and ForbiddenID Guids, onto three Guid properties, and moves them to and from the
' database with OleDb commands. Fetch fills the properties from the row with a given key, AddNew
' inserts them with a new or caller-supplied key, and Update and Delete use the current
' ForbiddenToGroupID to pick their row. List queries go through GetListGroupToForbidden, whose
' view is cached in GlDataView for DvwGroupToForbidden and FetchFirst. Apart from HasItems, every
' method that reaches the database first takes a connection from ClsGlobal.GetConnection, and
' OleDb failures in the row methods surface as a False result plus ErrorMessage.
Imports System.Data.OleDb
Imports System.ComponentModel

Public Class ClsGroupToForbidden

	Public XmlFileName As String

    ''' <summary>
    ''' Last list loaded by GetListGroupToForbidden. Any call, with or without criteria, replaces
    ''' it, and DvwGroupToForbidden fills it only while it is Nothing.
    ''' </summary>
    Dim GlDataView As DataView

    ''' <summary>
    ''' Values of the current row. All three are Guid.Empty after Clear.
    ''' </summary>
    Dim _ForbiddenToGroupID As Guid
    Dim _UserGroupID As Guid
    Dim _ForbiddenID As Guid


    Public SqlConnection As New OleDbConnection
	''' <summary>
	''' Message from the most recent caught OleDbException. It stays set after later successes.
	''' </summary>
	Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' An empty string selects the default list query. A non-empty value is used as the complete
    ''' statement instead.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Read by AddNew to decide between keeping the assigned ForbiddenToGroupID and generating a
    ''' new one.
    ''' </summary>
    Private _noNewguid As Boolean

	''' <summary>
	''' True only when ClsGlobal.Query returns a row. An exception returns False, and an empty
	''' result reaches End Function, which yields the Boolean default False.
	''' </summary>
	Public Function HasItems() As Boolean
        Try
            Dim CheckDv As DataView = ClsGlobal.Query("Select Top 1 ForbiddenToGroupID from GroupToForbidden")
            If CheckDv.Count > 0 Then
                Return True
            End If
        Catch
            Return False
        End Try

	End Function
	Public Property SqlSpecial() As String
		Get
			Return _SqlSpecial
		End Get
		Set(ByVal Value As String)
			_SqlSpecial = Value
		End Set
	End Property
	''' <summary>
	''' Returns the first table's default view for the chosen statement, with any Criteria text
	''' added after " Where ", or Nothing when no table was filled. Example: Criteria "ForbiddenID =
	''' Y" produces "Select  GroupToForbidden.* From GroupToForbidden  Where ForbiddenID = Y".
	''' Errors propagate to the caller.
	''' </summary>
	Public Function GetListGroupToForbidden(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()
		Dim Sql As String
		Dim SqlCommand As New OleDbCommand
		GetListGroupToForbidden = Nothing
		SqlCommand.Connection = SqlConnection
		SqlCommand.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			Sql = "Select  GroupToForbidden.* "
			Sql += "From GroupToForbidden "
		Else
			Sql = SqlSpecial
		End If
		If Criteria <> "" Then
			Sql += " Where " & Criteria
		End If
		SqlCommand.CommandText = Sql
		Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
		Dim DataSet As New DataSet
		DataAdapter.Fill(DataSet)
		If DataSet.Tables.Count > 0 Then
			GetListGroupToForbidden = DataSet.Tables(0).DefaultView
		End If
        ' The returned view, or Nothing, is kept as the cache read by DvwGroupToForbidden.
        GlDataView = GetListGroupToForbidden
    End Function
	''' <summary>
	''' Called at the start of each database method, so every command uses the connection
	''' ClsGlobal.GetConnection currently supplies.
	''' </summary>
	Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub


    ''' <summary>
    ''' Saves UserGroupID and ForbiddenID to the row keyed by ForbiddenToGroupID. It depends on the
    ''' key being loaded by Fetch or AddNew, or set by the caller. It returns False on a CheckData
    ''' refusal or an OleDbException.
    ''' </summary>
    Public Function Update() As Boolean
		Dim UpdateString As String
        If Not CheckData() Then
            Return False
        End If
        Try
            Dim crypto As New CommonLib.CryptoCore
            OpenConnection()
            UpdateString = "Update GroupToForbidden Set"
			UpdateString += "[UserGroupID] = @UserGroupID,"
			UpdateString += "[ForbiddenID] = @ForbiddenID"
			UpdateString += " Where [ForbiddenToGroupID] = @ForbiddenToGroupID"
            Dim Sql As String = UpdateString
            Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)

            ' Parameter order must follow placeholder order in the text, because OleDb matches
            ' them by position: the data columns first, the key last.
            SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
			SqlCommand.Parameters("UserGroupID").Value = UserGroupID
            SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenID", OleDbType.Guid, 8, "ForbiddenID"))
			SqlCommand.Parameters("ForbiddenID").Value = ForbiddenID
            SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))
            SqlCommand.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException

            ErrorMessage = myOleDbException.Message
            Return False
        End Try
    End Function
	''' <summary>
	''' Adds the current properties as a new row. Only the execute is inside the Try, so exceptions
	''' from connection or command setup are not caught here.
	''' </summary>
	Public Function AddNew() As Boolean
        Dim Insert As String
        Dim PkID As Guid
        If Not CheckData() Then
            Return False
        End If
        Dim crypto As New CommonLib.CryptoCore
        OpenConnection()
        Insert = "Insert Into GroupToForbidden ( " & _
                            " [ForbiddenToGroupID], " & _
                            " [UserGroupID], " & _
                            " [ForbiddenID])"
		Insert += "Values ( @ForbiddenToGroupID , " & _
                                " @UserGroupID , " & _
                                " @ForbiddenID )"

        Dim Sql As String = Insert
        Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))
        ' NoNewGuid keeps the key set by the caller. Otherwise a new Guid is stored both in the
        ' parameter and in ForbiddenToGroupID, leaving the instance pointing at the inserted row.
        If NoNewGuid Then
            SqlCommand.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
        Else
            PkID = System.Guid.NewGuid
            SqlCommand.Parameters("ForbiddenToGroupID").Value = PkID
            ForbiddenToGroupID = PkID
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        SqlCommand.Parameters("UserGroupID").Value = UserGroupID
        SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenID", OleDbType.Guid, 8, "ForbiddenID"))
        SqlCommand.Parameters("ForbiddenID").Value = ForbiddenID

        Try
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException
            Dim Mystr As String = myOleDbException.Message
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try
    End Function
	''' <summary>
	''' Returns True only when exactly one row has the given key, and copies its columns into the
	''' properties. Because Clear runs first, a failed lookup leaves UserGroupID and ForbiddenID at
	''' Guid.Empty.
	''' </summary>
	Public Function Fetch(ForbiddenToGroupID As Guid) As Boolean
        Try
            Clear()
            Dim crypto As CommonLib.CryptoCore
            OpenConnection()
            Dim Sql As String
            Dim SqlCommand As New OleDbCommand
            Dim DataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' Inside this method the name ForbiddenToGroupID refers to the parameter, so the field
            ' is set directly here. The assignment in the row check below does not reach the
            ' property.
            Me._ForbiddenToGroupID = ForbiddenToGroupID
            Sql = "Select * From GroupToForbidden where 	" & _
                                "ForbiddenToGroupID = @ForbiddenToGroupID"
            SqlCommand = New OleDbCommand(Sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))
            SqlCommand.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)

            ' With no table in the DataSet, execution passes the If and the function returns its
            ' default False.
            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then

                    ' Non-null columns are turned into text by GuidConverter and parsed into Guid
                    ' values. Null columns keep the Guid.Empty left by Clear.
                    If (Not IsDBNull(DataView(0)("ForbiddenToGroupID"))) Then
                        Dim G As New GuidConverter
                        ForbiddenToGroupID = New Guid(G.ConvertToString(DataView(0)("ForbiddenToGroupID")))
                    End If

                    If (Not IsDBNull(DataView(0)("UserGroupID"))) Then
                        Dim G As New GuidConverter
                        UserGroupID = New Guid(G.ConvertToString(DataView(0)("UserGroupID")))
                    End If

                    If (Not IsDBNull(DataView(0)("ForbiddenID"))) Then
                        Dim G As New GuidConverter
                        ForbiddenID = New Guid(G.ConvertToString(DataView(0)("ForbiddenID")))
                    End If


                    crypto = New CommonLib.CryptoCore
                    Return (True)
                Else
                    Return (False)
                End If

            End If
        Catch myOleDbException As OleDbException
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try
    End Function
		''' <summary>
		''' Checked before AddNew and Update proceed. It returns True for every state.
		''' </summary>
		Public Function CheckData() As Boolean
        CheckData = True

        Return CheckData
    End Function

	Public Property ForbiddenToGroupID As Guid
		Get
			Return _ForbiddenToGroupID
		End Get
		Set(Value As Guid)
			_ForbiddenToGroupID = Value
		End Set
	End Property
	Public Property UserGroupID As Guid
		Get
			Return _UserGroupID
		End Get
		Set(Value As Guid)
			_UserGroupID = Value
		End Set
	End Property
	Public Property ForbiddenID As Guid
		Get
			Return _ForbiddenID
		End Get
		Set(Value As Guid)
			_ForbiddenID = Value
		End Set
	End Property


    Public Function BeforeUpdate() As Boolean
        ' You can add any coded business rules and validations in this function
        BeforeUpdate = True
    End Function

	''' <summary>
	''' Deletes all rows of GroupToForbidden unconditionally, reporting OleDb errors through
	''' ErrorMessage and False.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()
			Dim DeleteCmd As String
            DeleteCmd = "Delete * From GroupToForbidden "
			Dim Sql As String = DeleteCmd
			Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
			SqlCommand.ExecuteNonQuery()
			Return True
		Catch myOleDbException As OleDbException
			ErrorMessage = myOleDbException.Message
			Return False
		End Try
    End Function
    ''' <summary>
    ''' Targets only the row with the current ForbiddenToGroupID. True means the command ran, not
    ''' that a row was removed.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim DeleteCmd As String
            DeleteCmd = "Delete From GroupToForbidden Where "
            DeleteCmd += " ForbiddenToGroupID = @ForbiddenToGroupID"
            Dim Sql As String = DeleteCmd
            Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenToGroupID", OleDbType.Guid, 8, "ForbiddenToGroupID"))
            SqlCommand.Parameters("ForbiddenToGroupID").Value = ForbiddenToGroupID
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try

    End Function
    Private Function GetNewId() As Int64
        Try
            OpenConnection()
            Dim Sql As String
            Dim SqlCommand As New OleDbCommand
            Dim DataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Sql = "Select Max(ForbiddenToGroupID) as MaxID From GroupToForbidden"
            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)

            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then
                    GetNewId = CInt(DataView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If

            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Checks the cached list, loading it if needed. When the list is empty, it inserts the current
    ''' values as a new row through AddNew. Otherwise it fetches the first row, converting its key
    ''' column to text and then to a Guid.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToForbidden.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(New Guid(DvwGroupToForbidden(0)("ForbiddenToGroupID").ToString()))
        End If
    End Function
    ''' <summary>
    ''' Default-value hook used by Clear and FetchFirst. It currently assigns nothing.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Puts every Guid property back to Guid.Empty so Fetch starts from a blank state.
    ''' </summary>
    Public Sub Clear()
        ForbiddenToGroupID = System.Guid.Empty
        UserGroupID = System.Guid.Empty
        ForbiddenID = System.Guid.Empty
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Reloads the whole table into the cache, replacing any filtered list.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToForbidden("")
    End Sub
    ''' <summary>
    ''' Lazily loads the full table the first time it is read, then returns the cache. Setting it
    ''' only displays a message box.
    ''' </summary>
    Public Property DvwGroupToForbidden() As DataView
        Get
			If GlDataView Is Nothing Then
                GlDataView = GetListGroupToForbidden("")
            End If
            Return (GlDataView)
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property


    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
