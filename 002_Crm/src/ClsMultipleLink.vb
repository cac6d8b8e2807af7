''' <summary>
''' Keeps one MultipleLink row in memory as properties and moves it to and from the database through
''' OleDb: Fetch and Clear load it, AddNew and Update write it after CheckData passes, and Delete
''' removes it by MutipleLinkID. A second piece of state, GlDataView, caches the list of rows with
''' their group names. GetListMultipleLink fills that cache, DvwMultipleLink fills it on first use,
''' and FetchFirst and GetNewSequence read it. Every database method first calls OpenConnection,
''' which replaces SqlConnection with the result of GetConnection(). Most failures come back as a
''' False return with the message left in ErrorMessage, and ImportDataView turns NoNewGuid on so
''' AddNew keeps imported IDs.
''' </summary>
Public Class ClsMultipleLink
	Public XmlFileName As String
	''' <summary>
	''' Cached list view shared by GetListMultipleLink, ResetList, DvwMultipleLink, FetchFirst and
	''' GetNewSequence; it stays Nothing until the first list load.
	''' </summary>
	Private GlDataView As DataView
	Private _MutipleLinkID As Guid
	Private _Name As String = ""
	Private _Description As String = ""
	Private _GroupID As Guid
	Private _PrivateItem As Boolean
	Private _UserID As Guid
	Private _DefaultValue As Boolean
	Private _Sequence As Long
	Private _RemoveTabs As Boolean
	''' <summary>
	''' Replaced by OpenConnection before each database call, so after the first call commands run
	''' on a connection from GetConnection rather than on this instance.
	''' </summary>
	Public SqlConnection As New OleDb.OleDbConnection
	''' <summary>
	''' Holds the OleDb message, or CheckData's text, from the last failed call; it is not cleared
	''' on success, so read it only after a False return.
	''' </summary>
	Public ErrorMessage As String
	Public TheConnectionString As String
	''' <summary>
	''' When not empty, GetListMultipleLink uses this text in place of its default select, and
	''' Criteria is still appended after it with " Where ".
	''' </summary>
	Private _SqlSpecial As String = ""


	''' <summary>
	''' Returns True as soon as the probe query yields a row; with no rows the function falls off
	''' its end and returns the Boolean default False, and any exception also gives False.
	''' </summary>
	Public Function HasItems() As Boolean
		Try
			Dim dvwTemp As DataView
			dvwTemp = Query("Select Top 1 MutipleLinkID from MultipleLink")
			If dvwTemp.Count > 0 Then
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
	''' The default SQL selects every MultipleLink column plus the group's name via a left join, so
	''' rows without a matching group still appear with a null GroupsGroupName. Criteria is raw SQL
	''' appended after " Where ", so callers pass only the condition, such as "PrivateItem = False".
	''' The result also becomes the cached list, so a filtered call changes what DvwMultipleLink
	''' returns until ResetList runs.
	''' </summary>
	Public Function GetListMultipleLink(Optional ByVal Criteria As String = "") As DataView
		Dim sql As String
		OpenConnection()
		Dim Cmd As New OleDb.OleDbCommand
		Dim dsSet As DataSet
		Dim dadpAdapter As OleDb.OleDbDataAdapter
		Dim dvwData As DataView = Nothing
		Dim cCriteria As ClsCriteria

		Cmd.Connection = SqlConnection
		Cmd.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			sql = "Select  MultipleLink.* "
			sql = sql & ", Groups.GroupName as GroupsGroupName "
			sql = sql & " From  MultipleLink "
			sql = sql & " left join  Groups on MultipleLink.GroupID = Groups.GroupID "
		Else
			sql = SqlSpecial
		End If
        If Criteria <> "" Then
            sql = sql & " Where " & Criteria
        End If
		' For non-administrators the finished statement is handed to ClsCriteria with the table
		' and key column, and its SqlOutput replaces the SQL before it runs.
		If Not user.Administrator Then
			cCriteria = New ClsCriteria(sql)
			cCriteria.AddWhere("MultipleLink", "MutipleLinkID")
			sql = cCriteria.SqlOutput
		End If
		Cmd.CommandText = sql
		dadpAdapter = New OleDb.OleDbDataAdapter(Cmd)
		dsSet = New DataSet
		dadpAdapter.Fill(dsSet)
		' If the fill produced no table, Nothing is both cached and returned.
		If dsSet.Tables.Count > 0 Then
			dvwData = dsSet.Tables.Item(0).DefaultView
		End If
		GlDataView = dvwData
		Return dvwData
	End Function
	Private Sub OpenConnection()
		SqlConnection = GetConnection()
	End Sub
	''' <summary>
	''' Writes every property back to the row whose key is MutipleLinkID. It returns False without
	''' touching the database when CheckData fails, and False with ErrorMessage set on an OleDb
	''' error. A key that matches no row still returns True.
	''' </summary>
	Public Function Update() As Boolean
		If CheckData() Then
			Try
				Dim oCrypto As New CommonLib.CryptoCore
				OpenConnection()
				Dim sSql As String = "Update MultipleLink Set"
				sSql = sSql & "[Name] = @Name,"
				sSql = sSql & "[Description] = @Description,"
				sSql = sSql & "[GroupID] = @GroupID,"
				sSql = sSql & "[PrivateItem] = @PrivateItem,"
				sSql = sSql & "[UserID] = @UserID,"
				sSql = sSql & "[DefaultValue] = @DefaultValue,"
				sSql = sSql & "[Sequence] = @Sequence,"
				sSql = sSql & "[RemoveTabs] = @RemoveTabs"
				sSql = sSql & " Where [MutipleLinkID] = @MutipleLinkID"
				' OleDb binds parameters by position rather than by the @ names, so the Add calls
				' below must stay in the same order as the placeholders in the SQL text, with the
				' key last.
				Dim cmdUpdate As New OleDb.OleDbCommand(sSql, SqlConnection)
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
				cmdUpdate.Parameters.Item("Name").Size = 50
				' Empty strings are stored as database nulls; Fetch leaves a null at the "" set by
				' Clear, so a round trip keeps the value empty.
				If Name <> "" Then
					'Do not crypt, it is an index
					cmdUpdate.Parameters.Item("Name").Value = Name
				Else
					cmdUpdate.Parameters.Item("Name").Value = DBNull.Value
				End If
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
				cmdUpdate.Parameters.Item("Description").Size = 0
				If Description <> "" Then
					cmdUpdate.Parameters.Item("Description").Value = Description

				Else
					cmdUpdate.Parameters.Item("Description").Value = DBNull.Value
				End If
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
				cmdUpdate.Parameters.Item("GroupID").Value = GroupID
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
				cmdUpdate.Parameters.Item("PrivateItem").Value = PrivateItem
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
				cmdUpdate.Parameters.Item("UserID").Value = UserID
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
				cmdUpdate.Parameters.Item("DefaultValue").Value = DefaultValue
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
				cmdUpdate.Parameters.Item("Sequence").Value = Sequence
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("RemoveTabs", OleDb.OleDbType.Boolean))
				cmdUpdate.Parameters.Item("RemoveTabs").Value = RemoveTabs
				cmdUpdate.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
				cmdUpdate.Parameters.Item("MutipleLinkID").Value = MutipleLinkID

				cmdUpdate.ExecuteNonQuery()
				Return True

			Catch e As OleDb.OleDbException
				Me.ErrorMessage = e.Message
				Return False
			End Try
		Else
			Return False
		End If
	End Function
	''' <summary>
	''' Inserts the current properties as a new row. Sequence is always recomputed by GetNewSequence
	''' first, so any value the caller set is replaced. The key is a fresh Guid written back to
	''' MutipleLinkID unless NoNewGuid is on, in which case the caller's MutipleLinkID is inserted
	''' as is.
	''' </summary>
	Public Function AddNew() As Boolean


		If CheckData() Then
			Dim oCrypto As New CommonLib.CryptoCore
			OpenConnection()
			' GetNewSequence reloads the cached list and reopens the connection itself, so it runs
			' before cmdInsert takes SqlConnection.
			Sequence = GetNewSequence()
			Dim sSql As String = "Insert Into MultipleLink (" & _
				"  [MutipleLinkID]," & _
				"  [Name]," & _
				"  [Description]," & _
				"  [GroupID]," & _
				"  [PrivateItem]," & _
				"  [UserID]," & _
				"  [DefaultValue]," & _
				"  [Sequence]," & _
				"  [RemoveTabs])"
			sSql = sSql & "Values (" & _
				" @MutipleLinkID ," & _
				"  @Name ," & _
				"  @Description ," & _
				"  @GroupID ," & _
				"  @PrivateItem ," & _
				"  @UserID ," & _
				"  @DefaultValue ," & _
				"  @Sequence ," & _
				"  @RemoveTabs )"
			Dim cmdInsert As New OleDb.OleDbCommand(sSql, SqlConnection)
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
			' ImportDataView turns NoNewGuid on so imported rows keep their IDs. Otherwise every
			' insert gets a new Guid that the caller can read back from MutipleLinkID, which is
			' set before the insert runs.
			If NoNewGuid Then
				cmdInsert.Parameters.Item("MutipleLinkID").Value = MutipleLinkID
			Else
				Dim guidTemp As Guid
				guidTemp = Guid.NewGuid
				cmdInsert.Parameters.Item("MutipleLinkID").Value = guidTemp
				MutipleLinkID = guidTemp
			End If
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			cmdInsert.Parameters.Item("Name").Size = 50
			If Name <> "" Then
				'Do not crypt, it is an index
				cmdInsert.Parameters.Item("Name").Value = Name
			Else
				cmdInsert.Parameters.Item("Name").Value = DBNull.Value
			End If
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
			cmdInsert.Parameters.Item("Description").Size = 0
			If Description <> "" Then
				cmdInsert.Parameters.Item("Description").Value = Description

			Else
				cmdInsert.Parameters.Item("Description").Value = DBNull.Value
			End If
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
			cmdInsert.Parameters.Item("GroupID").Value = GroupID
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
			cmdInsert.Parameters.Item("PrivateItem").Value = PrivateItem
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
			cmdInsert.Parameters.Item("UserID").Value = UserID
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("DefaultValue", OleDb.OleDbType.Boolean))
			cmdInsert.Parameters.Item("DefaultValue").Value = DefaultValue
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
			cmdInsert.Parameters.Item("Sequence").Value = Sequence
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("RemoveTabs", OleDb.OleDbType.Boolean))
			cmdInsert.Parameters.Item("RemoveTabs").Value = RemoveTabs
			Try
				cmdInsert.ExecuteNonQuery()
				Return True
			Catch e As OleDb.OleDbException
				Dim sTemp As String
				sTemp = e.Message
				Me.ErrorMessage = e.Message
				Return False
			End Try
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Clears all properties first, so any column that is null in the row keeps its cleared value
	''' (empty string, Guid.Empty, False or 0). Returns True only when exactly one row matches. A
	''' miss gives False with everything cleared except MutipleLinkID, which already holds the
	''' requested key; ImportDataView relies on that state before filling the other fields.
	''' </summary>
	Public Function Fetch(ByVal MutipleLinkID As Guid) As Boolean
		Try
			Dim dvwData As DataView
			Clear()
			OpenConnection()
			Dim Cmd As New OleDb.OleDbCommand
			Cmd.Connection = SqlConnection
			Cmd.CommandType = CommandType.Text
			' Set before the query so the requested key survives a miss.
			_MutipleLinkID = MutipleLinkID
			Dim sql As String = "Select * From MultipleLink where 	MutipleLinkID = @MutipleLinkID"
			Cmd = New OleDb.OleDbCommand(sql, SqlConnection)
			Cmd.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
			Cmd.Parameters.Item("MutipleLinkID").Value = MutipleLinkID
			Dim dadp As New OleDb.OleDbDataAdapter(Cmd)
			Dim dsSet As New DataSet
			dadp.Fill(dsSet)
			' If no table comes back, neither branch runs and the function returns its default
			' False.
			If dsSet.Tables.Count > 0 Then
				dvwData = dsSet.Tables.Item(0).DefaultView
				If dvwData.Count = 1 Then
					If Not IsDBNull(dvwData(0).Item("MutipleLinkID")) Then
						' Guid columns go through GuidConverter's string form and back into a
						' Guid.
						Dim oGuid As New System.ComponentModel.GuidConverter
						Me.MutipleLinkID = New Guid(oGuid.ConvertToString(dvwData(0).Item("MutipleLinkID")))
					End If
					If Not IsDBNull(dvwData(0).Item("Name")) Then
						Me.Name = Convert.ToString(dvwData(0).Item("Name"))
					End If
					If Not IsDBNull(dvwData(0).Item("Description")) Then
						Me.Description = Convert.ToString(dvwData(0).Item("Description"))
					End If
					If Not IsDBNull(dvwData(0).Item("GroupID")) Then
						Dim oGuid As New System.ComponentModel.GuidConverter
						Me.GroupID = New Guid(oGuid.ConvertToString(dvwData(0).Item("GroupID")))
					End If
					If Not IsDBNull(dvwData(0).Item("PrivateItem")) Then
						Me.PrivateItem = Convert.ToBoolean(dvwData(0).Item("PrivateItem"))
					End If
					If Not IsDBNull(dvwData(0).Item("UserID")) Then
						Dim oGuid As New System.ComponentModel.GuidConverter
						Me.UserID = New Guid(oGuid.ConvertToString(dvwData(0).Item("UserID")))
					End If
					If Not IsDBNull(dvwData(0).Item("DefaultValue")) Then
						Me.DefaultValue = Convert.ToBoolean(dvwData(0).Item("DefaultValue"))
					End If
					If Not IsDBNull(dvwData(0).Item("Sequence")) Then
						Me.Sequence = Convert.ToInt32(dvwData(0).Item("Sequence"))
					End If
					If Not IsDBNull(dvwData(0).Item("RemoveTabs")) Then
						Me.RemoveTabs = Convert.ToBoolean(dvwData(0).Item("RemoveTabs"))
					End If
					Dim oCrypto As New CommonLib.CryptoCore
					Fetch = True
				Else
					Fetch = False
				End If
			End If
		Catch e As OleDb.OleDbException
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Only one rule is checked: Name may be at most 50 characters, matching the parameter Size
	''' used by AddNew and Update. A 51-character name returns False with ErrorMessage set, and an
	''' empty name passes.
	''' </summary>
	Public Function CheckData() As Boolean
		If Name.Length > 50 Then
			Me.ErrorMessage = "Name can have maximum 50 characters"
			Return False
		End If
		Return True
	End Function
	Public Property MutipleLinkID() As Guid
		Get
			Return _MutipleLinkID
		End Get
		Set(ByVal Value As Guid)
			_MutipleLinkID = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			' In VB, comparing a String to Nothing is also true for "", so a null field is turned
			' into "" and callers such as CheckData can use Name.Length without a null check.
			If _Name = Nothing Then
				_Name = ""
			End If
			Return _Name
		End Get
		Set(ByVal Value As String)
			_Name = Value
		End Set
	End Property
	Public Property Description() As String
		Get
			If _Description = Nothing Then
				_Description = ""
			End If
			Return _Description
		End Get
		Set(ByVal Value As String)
			_Description = Value
		End Set
	End Property
	Public Property GroupID() As Guid
		Get
			Return _GroupID
		End Get
		Set(ByVal Value As Guid)
			_GroupID = Value
		End Set
	End Property

	Public Property PrivateItem() As Boolean
		Get
			Return _PrivateItem
		End Get
		Set(ByVal Value As Boolean)
			_PrivateItem = Value
		End Set
	End Property
	Public Property UserID() As Guid
		Get
			Return _UserID
		End Get
		Set(ByVal Value As Guid)
			_UserID = Value
		End Set
	End Property
	Public Property DefaultValue() As Boolean
		Get
			Return _DefaultValue
		End Get
		Set(ByVal Value As Boolean)
			_DefaultValue = Value
		End Set
	End Property
	Public Property Sequence() As Long
		Get
			Return _Sequence
		End Get
		Set(ByVal Value As Long)
			_Sequence = Value
		End Set
	End Property
	Public Property RemoveTabs() As Boolean
		Get
			Return _RemoveTabs
		End Get
		Set(ByVal Value As Boolean)
			_RemoveTabs = Value
		End Set
	End Property
	Public Function BeforeUpdate() As Boolean
		Return True
	End Function
	''' <summary>
	''' Removes every row in MultipleLink, since there is no Where clause; the cached list is not
	''' refreshed.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()
			Dim sSql As String = "Delete * From MultipleLink "
			Dim cmdInsert As OleDb.OleDbCommand
			cmdInsert = New OleDb.OleDbCommand(sSql, SqlConnection)
			cmdInsert.ExecuteNonQuery()
			Return True
		Catch e As OleDb.OleDbException
			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes by the current MutipleLinkID property, so Fetch or set the key first; True is
	''' returned even when no row had that key.
	''' </summary>
	Public Function Delete() As Boolean
		Try
			OpenConnection()
			Dim sSql As String = "Delete From MultipleLink Where "
			sSql = sSql & " MutipleLinkID = @MutipleLinkID"
			Dim cmdInsert As OleDb.OleDbCommand
			cmdInsert = New OleDb.OleDbCommand(sSql, SqlConnection)
			cmdInsert.Parameters.Add(New OleDb.OleDbParameter("MutipleLinkID", OleDb.OleDbType.Guid, 8, "MutipleLinkID"))
			cmdInsert.Parameters.Item("MutipleLinkID").Value = MutipleLinkID

			cmdInsert.ExecuteNonQuery()
			Return True
		Catch e As OleDb.OleDbException

			Me.ErrorMessage = e.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Returns the MaxID value of the one-row result as Int32. A result without exactly one row
	''' gives 0, and any exception is swallowed so the Long default 0 comes back.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()
			Dim sql As String
			Dim Cmd As New OleDb.OleDbCommand
			Dim DsSet As DataSet
			Dim dvwData As DataView
			Cmd.Connection = SqlConnection
			Cmd.CommandType = CommandType.Text
			sql = "Select Max(MutipleLinkID) as MaxID From MultipleLink"
			Cmd = New OleDb.OleDbCommand(sql, SqlConnection)
			Dim Dadp As New OleDb.OleDbDataAdapter(Cmd)
			DsSet = New DataSet
			Dadp.Fill(DsSet)
			If DsSet.Tables.Count > 0 Then
				dvwData = DsSet.Tables.Item(0).DefaultView
				If dvwData.Count = 1 Then
					GetNewId = Convert.ToInt32(dvwData(0).Item("MaxID"))
				Else
					Return 0
				End If
			End If
		Catch
		End Try
	End Function
	''' <summary>
	''' Uses the cached list. When it is empty, Sequence is reset and the current properties are
	''' inserted as a new record through AddNew. Otherwise the first row of the list, in the view's
	''' current sort order (Sequence once GetNewSequence has run), is loaded with Fetch.
	''' </summary>
	Public Function FetchFirst() As Boolean
		If DvwMultipleLink.Count = 0 Then
			GetDefaulValues()
			Return AddNew()
		Else
			Return Fetch(New Guid(Convert.ToString(DvwMultipleLink(0).Item("MutipleLinkID"))))
		End If
	End Function
	Public Sub GetDefaulValues()
		Sequence = Convert.ToInt32(0)
	End Sub
	''' <summary>
	''' Resets every property to its empty value (Guid.Empty, "", False, 0) and then applies
	''' GetDefaulValues, so anything set there wins over the blanks.
	''' </summary>
	Public Sub Clear()
		MutipleLinkID = Guid.Empty
		Name = ""
		Description = ""
		GroupID = Guid.Empty
		PrivateItem = False
		UserID = Guid.Empty
		DefaultValue = False
		Sequence = 0
		RemoveTabs = False

		GetDefaulValues()
	End Sub
	Public Sub SaveAll()
	End Sub

	''' <summary>
	''' Forces a reload of the cached list with no criteria, discarding any filtered view left by an
	''' earlier GetListMultipleLink call.
	''' </summary>
	Public Sub ResetList()
		GlDataView = GetListMultipleLink("")
	End Sub
	''' <summary>
	''' The getter loads the unfiltered list on first use; assigning shows a message box and leaves
	''' the cache unchanged.
	''' </summary>
	Public Property DvwMultipleLink() As DataView
		Get
			If GlDataView Is Nothing Then
				GlDataView = GetListMultipleLink("")
			End If
			Return GlDataView
		End Get
		Set(ByVal Value As DataView)
			MsgBox("Unexpected")
		End Set

	End Property
	''' <summary>
	''' Sets DefaultValue to False on every row at once, so calling this and then saving one record
	''' with DefaultValue True leaves that record as the only default.
	''' </summary>
	Public Function PutDefaultOff() As Boolean
		Try
			OpenConnection()
			Dim sSql As String = "Update MultipleLink  Set"
			sSql = sSql & "[DefaultValue] = False"
			Dim cmdUpdate As New OleDb.OleDbCommand(sSql, SqlConnection)

			cmdUpdate.ExecuteNonQuery()
			Return True

		Catch e As OleDb.OleDbException
			Me.ErrorMessage = e.Message
			Return False
		End Try

	End Function
	''' <summary>
	''' Returns the ID of the first row whose DefaultValue compares equal to -1. No match, no table,
	''' or any exception all yield Guid.Empty, the default value of the Guid return.
	''' </summary>
	Public Function GetDefaultID() As Guid
		Try
			Dim dvwData As DataView
			OpenConnection()
			Dim Cmd As New OleDb.OleDbCommand
			Cmd.Connection = SqlConnection
			Cmd.CommandType = CommandType.Text
			Dim sql As String = "Select MutipleLinkID From MultipleLink Where DefaultValue = -1 "
			Cmd = New OleDb.OleDbCommand(sql, SqlConnection)
			Dim dadp As New OleDb.OleDbDataAdapter(Cmd)
			Dim dsSet As New DataSet
			dadp.Fill(dsSet)
			If dsSet.Tables.Count > 0 Then
				dvwData = dsSet.Tables.Item(0).DefaultView
				If dvwData.Count > 0 Then
					Return dvwData(0).Item("MutipleLinkID")
				Else
					Return Guid.Empty
				End If
			End If
		Catch
		End Try
	End Function
	''' <summary>
	''' Reloads the cached list and sorts it by Sequence before asking NewSequence for the next
	''' value for the MultipleLink table. An exception is shown in a message box, and the Long
	''' default 0 is returned instead.
	''' </summary>
	Private Function GetNewSequence() As Long
		Try
			'need to sort dvwdata in order
			ResetList()
			OpenConnection()
			GlDataView.Sort = "Sequence"
			Return NewSequence("MultipleLink")
		Catch e As Exception
			MsgBox(e.Message)
		End Try
	End Function

	''' <summary>
	''' Exact-match lookup on Name, where a Nothing argument is searched as "". The parameter
	''' shadows the Name property, so the current record's name is not used. Returns True when at
	''' least one row matches; any exception is swallowed and gives False.
	''' </summary>
	Public Function ExistsName(ByVal Name As String) As Boolean
		Dim ds As DataSet
		Try
			OpenConnection()
			Dim Cmd As New OleDb.OleDbCommand
			Cmd.Connection = SqlConnection
			Cmd.CommandType = CommandType.Text
			Dim sql As String = "Select [Name] From MultipleLink where Name = @Name"
			Cmd = New OleDb.OleDbCommand(sql, SqlConnection)
			Cmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			If Name Is Nothing Then
				Cmd.Parameters.Item("Name").Value = ""
			Else
				Cmd.Parameters.Item("Name").Value = Name
			End If
			Dim dadp As New OleDb.OleDbDataAdapter(Cmd)
			ds = New DataSet
			dadp.Fill(ds)
			If ds.Tables(0).Rows.Count > 0 Then
				Return True
			End If
			Return False
		Catch
		End Try
	End Function
	''' <summary>
	''' Returns one row per group that at least one MultipleLink row refers to, ordered by
	''' GroupName. The inner join leaves out groups with no links, and Group by removes duplicates
	''' when several links share a group.
	''' </summary>
	Public Function GetGroupName() As DataView

		OpenConnection()
		Dim Cmd As New OleDb.OleDbCommand
		Dim ht As New Hashtable
		Dim dvwData As DataView
		Cmd.Connection = SqlConnection
		Cmd.CommandType = CommandType.Text
		Dim sql As String = " Select Groups.GroupID, GroupName From  Groups  "
		sql = sql & " Inner join  MultipleLink  on MultipleLink.GroupID = Groups.GroupID "
		sql = sql & " Group by Groups.GroupID, GroupName order by GroupName"
		Cmd = New OleDb.OleDbCommand(sql, SqlConnection)
		Dim dadp As New OleDb.OleDbDataAdapter(Cmd)
		Dim dsSet As New DataSet
		dadp.Fill(dsSet)
		If dsSet.Tables.Count > 0 Then
			dvwData = dsSet.Tables.Item(0).DefaultView
		End If
		Return dvwData
    End Function
	''' <summary>
	''' Copies rows from an outside view into the table, skipping any row whose MutipleLinkID
	''' already exists. Each row needs a MutipleLinkID column, because the key is read before
	''' FieldExist is checked. For a new key, Fetch has already cleared the properties and kept the
	''' key, so columns missing or null in Dvw stay at their cleared values. Example: a three-row
	''' view where one key is already stored leads to two AddNew calls; a failed insert only sets
	''' ErrorMessage and the loop continues.
	''' </summary>
	Public Function ImportDataView(ByVal Dvw As DataView)
		' The Finally block turns NoNewGuid off again even if a row throws, so later AddNew calls
		' go back to generating keys.
		NoNewGuid = True
		Try
		For LINE As Integer = 0 To Dvw.Count - 1
			MutipleLinkID = New Guid(Convert.ToString(Dvw.Item(LINE).Item("MutipleLinkID")))
			If Not Fetch(MutipleLinkID) Then

				If FieldExist("MutipleLinkID", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("MutipleLinkID")) Then
						MutipleLinkID = New Guid(Convert.ToString(Dvw.Item(LINE).Item("MutipleLinkID")))
					End If
				End If
				If FieldExist("Name", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("Name")) Then
						Name = CType(Dvw.Item(LINE).Item("Name"), String)
					End If
				End If
				If FieldExist("Description", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("Description")) Then
						Description = CType(Dvw.Item(LINE).Item("Description"), String)
					End If
				End If
				If FieldExist("GroupID", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("GroupID")) Then
						GroupID = New Guid(Convert.ToString(Dvw.Item(LINE).Item("GroupID")))
					End If
				End If
				If FieldExist("PrivateItem", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("PrivateItem")) Then
						PrivateItem = CType(Dvw.Item(LINE).Item("PrivateItem"), Boolean)
					End If
				End If
				If FieldExist("UserID", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("UserID")) Then
						UserID = New Guid(Convert.ToString(Dvw.Item(LINE).Item("UserID")))
					End If
				End If
				If FieldExist("DefaultValue", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("DefaultValue")) Then
						DefaultValue = CType(Dvw.Item(LINE).Item("DefaultValue"), Boolean)
					End If
				End If
				If FieldExist("Sequence", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("Sequence")) Then
						Sequence = CType(Dvw.Item(LINE).Item("Sequence"), Long)
					End If
				End If
				If FieldExist("RemoveTabs", Dvw) Then
					If Not IsDBNull(Dvw.Item(LINE).Item("RemoveTabs")) Then
						RemoveTabs = CType(Dvw.Item(LINE).Item("RemoveTabs"), Boolean)
					End If
				End If


				AddNew()
			End If
		Next
		Finally
		NoNewGuid = False
		End Try
	End Function
	''' <summary>
	''' Case-insensitive check of column names in the view's underlying table; for example "name"
	''' matches a column "Name", and a table with no columns gives False.
	''' </summary>
	Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
		Dim col As Integer
		For col = 0 To dvw.Table.Columns.Count - 1
			If Name.ToUpper = dvw.Table.Columns(col).ColumnName.ToUpper Then
				Return True
			End If
		Next
		Return False
	End Function
	''' <summary>
	''' When True, AddNew inserts the existing MutipleLinkID instead of generating one.
	''' </summary>
	Private _noNewguid As Boolean
	Public Property NoNewGuid() As Boolean
		Get
			Return _noNewguid
		End Get
		Set(ByVal Value As Boolean)
			_noNewguid = Value
		End Set
	End Property
End Class
