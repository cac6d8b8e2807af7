' Holds one WindowsProgram row in properties and moves it to and from the database: Fetch loads by
' key, AddNew inserts, Update rewrites and Delete removes, with AddNew and Update first passing
' CheckData. Every database method except HasItems starts with OpenConnection, taking the
' connection from ClsGlobal, and binds any OleDb parameters in the order the SQL lists them. A
' list of all rows with group names is cached in GlDataView and shared by DvwWindowsProgram,
' FetchFirst and GetNewSequence. Empty strings are written as database nulls and read back as
' empty strings. Failures mostly return False with text left in ErrorMessage.
Option Explicit On
Option Strict On

Imports System.Data

Public Class ClsWindowsProgram

#Region " Class Member Declarations "
	Public XmlFileName As String
	''' <summary>
	''' Cached result of the last GetListWindowsProgram call. It is Nothing until first loaded, and
	''' DvwWindowsProgram loads it on demand. ResetList and GetNewSequence replace it, and inserts,
	''' updates and deletes do not refresh it.
	''' </summary>
	Dim GlDataView As DataView

	''' <summary>
	''' Key of the row, Guid.Empty after Clear. AddNew fills it with a new Guid unless NoNewGuid is
	''' True.
	''' </summary>
	Private _WindowProgramID As System.Guid
	Private _Name As String = ""
	Private _Description As String = ""
	Private _FileName As String = ""
	Private _StartUpMap As String = ""
	Private _Arguments As String = ""
	Private _Action As String = ""
	Private _InstallationFile As String = ""
	Private _InstallationKey As String = ""
	Private _PrivateItem As Boolean
	Private _UserID As System.Guid
	Private _GroupID As System.Guid
	Private _Sequence As Long

	''' <summary>
	''' Replaced by ClsGlobal.GetConnection on every OpenConnection call, so the instance created
	''' here is swapped out by the first database method that runs.
	''' </summary>
	Public SqlConnection As New System.Data.OleDb.OleDbConnection
	''' <summary>
	''' Set by failed validation or by a caught OleDbException. It is not cleared on success, so it
	''' can still hold text from an earlier failure.
	''' </summary>
	Public ErrorMessage As String
	Public TheConnectionString As String

	''' <summary>
	''' When non-empty, GetListWindowsProgram runs this text instead of its built-in select.
	''' </summary>
	Private _SqlSpecial As String = ""
#End Region

	''' <summary>
	''' Asks for at most one row, and a non-empty result gives True. An empty table falls through to
	''' the end of the function, which returns the Boolean default False, and any exception from the
	''' query also yields False.
	''' </summary>
	Public Function HasItems() As Boolean
		Try
			Dim Dvw As DataView = ClsGlobal.Query("Select Top 1 WindowProgramID from WindowsProgram")
			If Dvw.Count > 0 Then
				Return True
			End If
		Catch
			Return False
		End Try
	End Function

#Region " Crud property sets based on query "

	Property SqlSpecial() As String
		Get
			Return _SqlSpecial
		End Get

		Set(ByVal Value As String)
			_SqlSpecial = Value
		End Set
	End Property

	''' <summary>
	''' Builds the list query, runs it and caches the view in GlDataView before returning it.
	''' Criteria is raw condition text appended after " Where ", so with SqlSpecial set that text
	''' must end where a Where clause can follow. Returns Nothing when the adapter produces no
	''' table. With the default select each row carries GroupsGroupName, which is null for programs
	''' whose GroupID matches no group because of the left join.
	''' </summary>
	Function GetListWindowsProgram(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()

		Dim Dvw As DataView = Nothing
		Dim SelectCommand As New OleDb.OleDbCommand
		SelectCommand.Connection = SqlConnection
		SelectCommand.CommandType = CommandType.Text
		Dim TmpSql As String
		If SqlSpecial = "" Then
			TmpSql = "Select  WindowsProgram.* "
			TmpSql = TmpSql & ", Groups.GroupName as GroupsGroupName "
			TmpSql = TmpSql & " From  WindowsProgram "
			TmpSql = TmpSql & " left join  Groups on WindowsProgram.GroupID = Groups.GroupID "
		Else
			TmpSql = SqlSpecial
		End If

		If Criteria <> "" Then
			TmpSql = TmpSql & " Where " & Criteria
		End If

		' For non-administrators the finished SQL, including any Where added above, goes through
		' ClsCriteria keyed on the WindowsProgram table and its WindowProgramID column, and its
		' output is what runs.
		If Not user.Administrator Then
			Dim ClsCriteria As New ClsCriteria(TmpSql)
			ClsCriteria.AddWhere("WindowsProgram", "WindowProgramID")
			TmpSql = ClsCriteria.SqlOutput()
		End If

		SelectCommand.CommandText = TmpSql
		Dim sqlDa As New OleDb.OleDbDataAdapter(SelectCommand)

		Dim MyDataSet As New DataSet
		sqlDa.Fill(MyDataSet)
		If MyDataSet.Tables.Count > 0 Then
			Dvw = MyDataSet.Tables(0).DefaultView
		End If
		GlDataView = Dvw

		Return Dvw
	End Function

	''' <summary>
	''' Called at the start of each database method so every command uses the current connection
	''' from ClsGlobal. The previous SqlConnection object is simply replaced.
	''' </summary>
	Private Sub OpenConnection()
		SqlConnection = ClsGlobal.GetConnection()
	End Sub

#End Region

#Region " CRUD Methods "

	''' <summary>
	''' Writes every property to the row whose WindowProgramID matches the current key. Returns
	''' False when CheckData fails or an OleDbException occurs, with the reason in ErrorMessage;
	''' other exception types propagate. The affected-row count is not checked, so a key with no row
	''' still returns True.
	''' </summary>
	Public Function Update() As Boolean
		If Not CheckData() Then
			Return False
		End If
		Try
			Dim EasyCrypto As New CommonLib.CryptoCore
			OpenConnection()

			Dim UpdateCommand As System.Data.OleDb.OleDbCommand
			Dim strSQL As String

			strSQL = "Update WindowsProgram Set"
			strSQL = strSQL & "[Name] = @Name,"
			strSQL = strSQL & "[Description] = @Description,"
			strSQL = strSQL & "[FileName] = @FileName,"
			strSQL = strSQL & "[StartUpMap] = @StartUpMap,"
			strSQL = strSQL & "[Arguments] = @Arguments,"
			strSQL = strSQL & "[Action] = @Action,"
			strSQL = strSQL & "[InstallationFile] = @InstallationFile,"
			strSQL = strSQL & "[InstallationKey] = @InstallationKey,"
			strSQL = strSQL & "[PrivateItem] = @PrivateItem,"
			strSQL = strSQL & "[UserID] = @UserID,"
			strSQL = strSQL & "[GroupID] = @GroupID,"
			strSQL = strSQL & "[Sequence] = @Sequence"
			strSQL = strSQL & " Where [WindowProgramID] = @WindowProgramID"

			' OleDb binds parameters by position, not by name, so the Add calls below must keep
			' the order of the placeholders in strSQL, ending with WindowProgramID for the Where
			' clause.
			UpdateCommand = New OleDb.OleDbCommand(strSQL, SqlConnection)
			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("Name").Size = 250
			' Empty strings are stored as database nulls. Fetch skips null columns and leaves the
			' "" set by Clear, so "" survives the round trip. The same rule holds for each string
			' parameter below.
			If Name <> "" Then
				UpdateCommand.Parameters("Name").Value = Name
			Else
				UpdateCommand.Parameters("Name").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
			' Size 0 lets the provider take the length from the value, so Description has no cap
			' here, in line with CheckData not checking it.
			UpdateCommand.Parameters("Description").Size = 0
			If Description <> "" Then
				UpdateCommand.Parameters("Description").Value = Description
			Else
				UpdateCommand.Parameters("Description").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("FileName", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("FileName").Size = 250
			If FileName <> "" Then
				UpdateCommand.Parameters("FileName").Value = FileName
			Else
				UpdateCommand.Parameters("FileName").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("StartUpMap", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("StartUpMap").Size = 250
			If StartUpMap <> "" Then
				UpdateCommand.Parameters("StartUpMap").Value = StartUpMap
			Else
				UpdateCommand.Parameters("StartUpMap").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("Arguments", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("Arguments").Size = 100
			If Arguments <> "" Then
				UpdateCommand.Parameters("Arguments").Value = Arguments
			Else
				UpdateCommand.Parameters("Arguments").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("Action", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("Action").Size = 50
			If Action <> "" Then
				UpdateCommand.Parameters("Action").Value = Action
			Else
				UpdateCommand.Parameters("Action").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("InstallationFile", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("InstallationFile").Size = 250
			If InstallationFile <> "" Then
				UpdateCommand.Parameters("InstallationFile").Value = InstallationFile
			Else
				UpdateCommand.Parameters("InstallationFile").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("InstallationKey", OleDb.OleDbType.VarWChar))
			UpdateCommand.Parameters("InstallationKey").Size = 50
			If InstallationKey <> "" Then
				UpdateCommand.Parameters("InstallationKey").Value = InstallationKey
			Else
				UpdateCommand.Parameters("InstallationKey").Value = DBNull.Value
			End If

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
			UpdateCommand.Parameters("PrivateItem").Value = PrivateItem

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
			UpdateCommand.Parameters("UserID").Value = UserID

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
			UpdateCommand.Parameters("GroupID").Value = GroupID

			' Sequence is a Long property, but it goes out as a 32-bit Integer parameter and comes
			' back through Convert.ToInt32, so it must stay within the Int32 range.
			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
			UpdateCommand.Parameters("Sequence").Value = Sequence

			UpdateCommand.Parameters.Add(New OleDb.OleDbParameter("WindowProgramID", OleDb.OleDbType.Guid, 8, "WindowProgramID"))
			UpdateCommand.Parameters("WindowProgramID").Value = WindowProgramID

			UpdateCommand.ExecuteNonQuery()

			Return True
		Catch ex As System.Data.OleDb.OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Inserts the current properties as a new row. Sequence is always overwritten by
	''' GetNewSequence first, so a value set by the caller is not kept. Returns False on a CheckData
	''' failure or an OleDbException from the insert, with ErrorMessage set.
	''' </summary>
	Public Function AddNew() As Boolean
		If Not CheckData() Then
			Return False
		End If
		Dim EasyCrypto As New CommonLib.CryptoCore
		OpenConnection()
		' GetNewSequence reloads GlDataView before the insert, so the cached list afterwards
		' reflects the table as it was just before this row was added.
		Sequence = GetNewSequence()
		Dim strSQL As String
		strSQL = "Insert Into WindowsProgram ( "
		strSQL = strSQL & " [WindowProgramID], "
		strSQL = strSQL & " [Name], "
		strSQL = strSQL & " [Description], "
		strSQL = strSQL & " [FileName], "
		strSQL = strSQL & " [StartUpMap], "
		strSQL = strSQL & " [Arguments], "
		strSQL = strSQL & " [Action], "
		strSQL = strSQL & " [InstallationFile], "
		strSQL = strSQL & " [InstallationKey], "
		strSQL = strSQL & " [PrivateItem], "
		strSQL = strSQL & " [UserID], "
		strSQL = strSQL & " [GroupID], "
		strSQL = strSQL & " [Sequence])"
		strSQL = strSQL & "Values ("
		strSQL = strSQL & " @WindowProgramID , "
		strSQL = strSQL & " @Name , "
		strSQL = strSQL & " @Description , "
		strSQL = strSQL & " @FileName , "
		strSQL = strSQL & " @StartUpMap , "
		strSQL = strSQL & " @Arguments , "
		strSQL = strSQL & " @Action , "
		strSQL = strSQL & " @InstallationFile , "
		strSQL = strSQL & " @InstallationKey , "
		strSQL = strSQL & " @PrivateItem , "
		strSQL = strSQL & " @UserID , "
		strSQL = strSQL & " @GroupID , "
		strSQL = strSQL & " @Sequence )"

		Dim InsertCommand As New System.Data.OleDb.OleDbCommand(strSQL, SqlConnection)

		' These parameters follow the column order of the Values list because OleDb binds them by
		' position.
		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("WindowProgramID", OleDb.OleDbType.Guid, 8, "WindowProgramID"))
		' With NoNewGuid, the caller's key is inserted as it is, which is how ImportDataView keeps
		' source keys. Otherwise a fresh Guid is both bound and written back to WindowProgramID,
		' so later Update, Delete or Fetch calls target the inserted row.
		If NoNewGuid Then
			InsertCommand.Parameters("WindowProgramID").Value = WindowProgramID
		Else
			Dim g As System.Guid = System.Guid.NewGuid()
			InsertCommand.Parameters("WindowProgramID").Value = g
			WindowProgramID = g
		End If
		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("Name").Size = 250
		If Name <> "" Then
			InsertCommand.Parameters("Name").Value = Name
		Else
			InsertCommand.Parameters("Name").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("Description").Size = 0
		If Description <> "" Then
			InsertCommand.Parameters("Description").Value = Description
		Else
			InsertCommand.Parameters("Description").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("FileName", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("FileName").Size = 250
		If FileName <> "" Then
			InsertCommand.Parameters("FileName").Value = FileName
		Else
			InsertCommand.Parameters("FileName").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("StartUpMap", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("StartUpMap").Size = 250
		If StartUpMap <> "" Then
			InsertCommand.Parameters("StartUpMap").Value = StartUpMap
		Else
			InsertCommand.Parameters("StartUpMap").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("Arguments", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("Arguments").Size = 100
		If Arguments <> "" Then
			InsertCommand.Parameters("Arguments").Value = Arguments
		Else
			InsertCommand.Parameters("Arguments").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("Action", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("Action").Size = 50
		If Action <> "" Then
			InsertCommand.Parameters("Action").Value = Action
		Else
			InsertCommand.Parameters("Action").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("InstallationFile", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("InstallationFile").Size = 250
		If InstallationFile <> "" Then
			InsertCommand.Parameters("InstallationFile").Value = InstallationFile
		Else
			InsertCommand.Parameters("InstallationFile").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("InstallationKey", OleDb.OleDbType.VarWChar))
		InsertCommand.Parameters("InstallationKey").Size = 50
		If InstallationKey <> "" Then
			InsertCommand.Parameters("InstallationKey").Value = InstallationKey
		Else
			InsertCommand.Parameters("InstallationKey").Value = DBNull.Value
		End If

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("PrivateItem", OleDb.OleDbType.Boolean))
		InsertCommand.Parameters("PrivateItem").Value = PrivateItem

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("UserID", OleDb.OleDbType.Guid, 8, "UserID"))
		InsertCommand.Parameters("UserID").Value = UserID

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("GroupID", OleDb.OleDbType.Guid, 8, "GroupID"))
		InsertCommand.Parameters("GroupID").Value = GroupID

		InsertCommand.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
		InsertCommand.Parameters("Sequence").Value = Sequence

		Try
			InsertCommand.ExecuteNonQuery()
			Return True
		Catch ex As System.Data.OleDb.OleDbException
			Dim tmp As String = ex.Message
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Loads the row with the given key into the properties. Clear runs first, so any column that
	''' is null in the row keeps its cleared value. Returns True only when exactly one row matches.
	''' Zero rows, several rows or an OleDbException give False, and a missing table falls through
	''' to the Boolean default False.
	''' </summary>
	Public Function Fetch(ByVal WindowProgramID As System.Guid) As Boolean
		Try
			Me.Clear()
			OpenConnection()

			Dim SelectCommand As New OleDb.OleDbCommand

			SelectCommand.Connection = SqlConnection
			SelectCommand.CommandType = CommandType.Text

			' The parameter WindowProgramID hides the property of the same name inside this
			' method, so the backing field is set directly here. The object keeps the requested
			' key even when no row is found.
			_WindowProgramID = WindowProgramID
			Dim strSQL As String = "Select * From WindowsProgram where " & vbTab _
				& "WindowProgramID = @WindowProgramID"
			SelectCommand = New System.Data.OleDb.OleDbCommand(strSQL, SqlConnection)

			SelectCommand.Parameters.Add(New OleDb.OleDbParameter("WindowProgramID", OleDb.OleDbType.Guid, 8, "WindowProgramID"))
			SelectCommand.Parameters("WindowProgramID").Value = WindowProgramID

			Dim sqlDa As New OleDb.OleDbDataAdapter(SelectCommand)
			Dim MyDataSet As New DataSet
			Dim Dvw As DataView
			sqlDa.Fill(MyDataSet)
			If MyDataSet.Tables.Count > 0 Then
				Dvw = MyDataSet.Tables(0).DefaultView
				If Dvw.Count = 1 Then
					If Not IsDBNull(Dvw(0)("WindowProgramID")) Then
						' GuidConverter turns the column value into text and New Guid parses it
						' back, which works whatever object type the provider returned, as long as
						' its text is a valid Guid.
						Dim TmpConverter1 As System.ComponentModel.TypeConverter = New System.ComponentModel.GuidConverter()
						' Because of the hiding parameter, this assigns only the local parameter;
						' the property already holds the key from the field assignment above.
						WindowProgramID = New System.Guid(TmpConverter1.ConvertToString(Dvw(0)("WindowProgramID")))
					End If
					If Not IsDBNull(Dvw(0)("Name")) Then
						Name = Convert.ToString(Dvw(0)("Name"))
					End If
					If Not IsDBNull(Dvw(0)("Description")) Then
						Description = Convert.ToString(Dvw(0)("Description"))
					End If
					If Not IsDBNull(Dvw(0)("FileName")) Then
						FileName = Convert.ToString(Dvw(0)("FileName"))
					End If
					If Not IsDBNull(Dvw(0)("StartUpMap")) Then
						StartUpMap = Convert.ToString(Dvw(0)("StartUpMap"))
					End If
					If Not IsDBNull(Dvw(0)("Arguments")) Then
						Arguments = Convert.ToString(Dvw(0)("Arguments"))
					End If
					If Not IsDBNull(Dvw(0)("Action")) Then
						Action = Convert.ToString(Dvw(0)("Action"))
					End If
					If Not IsDBNull(Dvw(0)("InstallationFile")) Then
						InstallationFile = Convert.ToString(Dvw(0)("InstallationFile"))
					End If
					If Not IsDBNull(Dvw(0)("InstallationKey")) Then
						InstallationKey = Convert.ToString(Dvw(0)("InstallationKey"))
					End If
					If Not IsDBNull(Dvw(0)("PrivateItem")) Then
						PrivateItem = Convert.ToBoolean(Dvw(0)("PrivateItem"))
					End If
					If Not IsDBNull(Dvw(0)("UserID")) Then
						Dim TmpConverter As System.ComponentModel.TypeConverter = New System.ComponentModel.GuidConverter()
						Me.UserID = New System.Guid(TmpConverter.ConvertToString(Dvw(0)("UserID")))
					End If
					If Not IsDBNull(Dvw(0)("GroupID")) Then
						Dim TmpConverter As System.ComponentModel.TypeConverter = New System.ComponentModel.GuidConverter()
						Me.GroupID = New System.Guid(TmpConverter.ConvertToString(Dvw(0)("GroupID")))
					End If
					If Not IsDBNull(Dvw(0)("Sequence")) Then
						Sequence = Convert.ToInt32(Dvw(0)("Sequence"))
					End If

					Dim EasyCrypto As New CommonLib.CryptoCore
					Return True

				Else
					Return False
				End If
			End If
		Catch ex As System.Data.OleDb.OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Checks string lengths against the sizes used for the parameters in AddNew and Update, and
	''' stops at the first broken rule with its message in ErrorMessage. Description has no limit.
	''' Example: with valid Name, FileName and StartUpMap, a 101-character Arguments fails at the
	''' 100-character rule, and the Action and installation checks never run.
	''' </summary>
	Public Function CheckData() As Boolean
		If Name.Length > 250 Then
			ErrorMessage = "Name can have maximum 250 characters"
			Return False
		End If

		If FileName.Length > 250 Then
			ErrorMessage = "FileName can have maximum 250 characters"
			Return False
		End If

		If StartUpMap.Length > 250 Then
			ErrorMessage = "StartUpMap can have maximum 250 characters"
			Return False
		End If

		If Arguments.Length > 100 Then
			ErrorMessage = "Arguments can have maximum 100 characters"
			Return False
		End If

		If Action.Length > 50 Then
			ErrorMessage = "Action can have maximum 50 characters"
			Return False
		End If

		If InstallationFile.Length > 250 Then
			ErrorMessage = "InstallationFile can have maximum 250 characters"
			Return False
		End If

		If InstallationKey.Length > 50 Then
			ErrorMessage = "InstallationKey can have maximum 50 characters"
			Return False
		End If


		Return True
	End Function

#End Region

#Region " Class Property Declarations "
	Public Property WindowProgramID() As System.Guid
		Get
			Return _WindowProgramID
		End Get
		Set(ByVal Value As System.Guid)
			_WindowProgramID = Value
		End Set
	End Property
	Public Property Name() As String
		Get
			' VB's = on strings treats Nothing and "" as equal, so this turns a Nothing passed to
			' the setter into "". Callers such as CheckData can then use Length without a null
			' check. The other string getters below follow the same rule.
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
	Public Property FileName() As String
		Get
			If _FileName = Nothing Then
				_FileName = ""
			End If
			Return _FileName
		End Get
		Set(ByVal Value As String)
			_FileName = Value
		End Set
	End Property
	Public Property StartUpMap() As String
		Get
			If _StartUpMap = Nothing Then
				_StartUpMap = ""
			End If
			Return _StartUpMap
		End Get
		Set(ByVal Value As String)
			_StartUpMap = Value
		End Set
	End Property
	Public Property Arguments() As String
		Get
			If _Arguments = Nothing Then
				_Arguments = ""
			End If
			Return _Arguments
		End Get
		Set(ByVal Value As String)
			_Arguments = Value
		End Set
	End Property
	Public Property Action() As String
		Get
			If _Action = Nothing Then
				_Action = ""
			End If
			Return _Action
		End Get
		Set(ByVal Value As String)
			_Action = Value
		End Set
	End Property
	Public Property InstallationFile() As String
		Get
			If _InstallationFile = Nothing Then
				_InstallationFile = ""
			End If
			Return _InstallationFile
		End Get
		Set(ByVal Value As String)
			_InstallationFile = Value
		End Set
	End Property
	Public Property InstallationKey() As String
		Get
			If _InstallationKey = Nothing Then
				_InstallationKey = ""
			End If
			Return _InstallationKey
		End Get
		Set(ByVal Value As String)
			_InstallationKey = Value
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
	Public Property UserID() As System.Guid
		Get
			Return _UserID
		End Get
		Set(ByVal Value As System.Guid)
			_UserID = Value
		End Set
	End Property
	Public Property GroupID() As System.Guid
		Get
			Return _GroupID
		End Get
		Set(ByVal Value As System.Guid)
			_GroupID = Value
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

	Public Function BeforeUpdate() As Boolean
		Dim TmpOk As Boolean = True
		Return TmpOk
	End Function

#End Region

#Region " Public Crud Methods "
	''' <summary>
	''' Removes every row of the table with no condition and returns True, or returns False with
	''' ErrorMessage set on an OleDbException. The cached GlDataView still lists the old rows until
	''' ResetList runs.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()

			Dim DeleteCommand As System.Data.OleDb.OleDbCommand
			Dim strSQL As String

			strSQL = "Delete * From WindowsProgram "
			DeleteCommand = New OleDb.OleDbCommand(strSQL, SqlConnection)
			DeleteCommand.ExecuteNonQuery()

			Return True
		Catch ex As System.Data.OleDb.OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try

	End Function

	''' <summary>
	''' Deletes the row matching the current WindowProgramID. Like Update, it returns True even if
	''' no row had that key, and the cached list is not reloaded.
	''' </summary>
	Public Function Delete() As Boolean
		Try
			OpenConnection()

			Dim DeleteCommand As System.Data.OleDb.OleDbCommand
			Dim strSQL As String

			strSQL = "Delete From WindowsProgram Where "
			strSQL = strSQL & " WindowProgramID = @WindowProgramID"
			DeleteCommand = New OleDb.OleDbCommand(strSQL, SqlConnection)
			DeleteCommand.Parameters.Add(New OleDb.OleDbParameter("WindowProgramID", OleDb.OleDbType.Guid, 8, "WindowProgramID"))
			DeleteCommand.Parameters("WindowProgramID").Value = WindowProgramID

			DeleteCommand.ExecuteNonQuery()

			Return True
		Catch ex As System.Data.OleDb.OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Any exception is swallowed, and the function then returns 0, the Long default, as it also
	''' does when the adapter yields no table.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()

			Dim SelectCommand As New OleDb.OleDbCommand

			SelectCommand.Connection = SqlConnection
			SelectCommand.CommandType = CommandType.Text

			Dim strSQL As String = "Select Max(WindowProgramID) as MaxID From WindowsProgram"
			SelectCommand = New System.Data.OleDb.OleDbCommand(strSQL, SqlConnection)

			Dim sqlDa As New OleDb.OleDbDataAdapter(SelectCommand)
			Dim MyDataSet As New DataSet
			Dim Dvw As DataView
			sqlDa.Fill(MyDataSet)
			If MyDataSet.Tables.Count > 0 Then
				Dvw = MyDataSet.Tables(0).DefaultView
				If Dvw.Count = 1 Then
					Return Convert.ToInt32(Dvw(0)("MaxID"))
				Else
					Return 0
				End If
			End If
		Catch
		End Try
	End Function

	''' <summary>
	''' Loads the first row of the cached list. When the list is empty, it applies defaults and
	''' inserts the current properties as a new row instead. Which row comes first follows the
	''' cached view's current sort. The key is read back as text and parsed into a Guid before
	''' Fetch.
	''' </summary>
	Public Function FetchFirst() As Boolean
		If DvwWindowsProgram.Count = 0 Then
			GetDefaulValues()
			Return AddNew()
		Else
			Return Fetch(New System.Guid(Convert.ToString(DvwWindowsProgram(0)("WindowProgramID"))))
		End If
	End Function

	''' <summary>
	''' Only Sequence has a default. Clear calls this last, so the default replaces the zero it just
	''' set, and AddNew later replaces Sequence again with GetNewSequence.
	''' </summary>
	Public Sub GetDefaulValues()

		' Set the default values, if any (From the Sql Table file)
		Sequence = Convert.ToInt32(0)

	End Sub

	''' <summary>
	''' Resets every property to its empty value (Guid.Empty, "", False, 0) before applying
	''' defaults. Fetch relies on this so that columns null in the row do not keep values from a
	''' previous record.
	''' </summary>
	Public Sub Clear()
		WindowProgramID = Guid.Empty

		Name = ""

		Description = ""

		FileName = ""

		StartUpMap = ""

		Arguments = ""

		Action = ""

		InstallationFile = ""

		InstallationKey = ""

		PrivateItem = False

		UserID = Guid.Empty

		GroupID = Guid.Empty

		Sequence = 0

		GetDefaulValues()

	End Sub

	Public Sub SaveAll()
	End Sub

	''' <summary>
	''' Forces a reload of the cached list with no criteria, still honouring SqlSpecial and the
	''' non-administrator filter in GetListWindowsProgram.
	''' </summary>
	Public Sub ResetList()
		GlDataView = GetListWindowsProgram("")
	End Sub

	''' <summary>
	''' Loads the list lazily on the first read, then returns the same cached view until ResetList
	''' or GetNewSequence replaces it. Assigning to it shows a message box and leaves the cache
	''' unchanged.
	''' </summary>
	Public Property DvwWindowsProgram() As DataView
		Get
			If GlDataView Is Nothing Then
				GlDataView = GetListWindowsProgram("")
			End If
			Return GlDataView
		End Get
		Set(ByVal Value As DataView)
			MsgBox("Unexpected")
		End Set
	End Property

	' Function provides the next sequence number possible in the Table for the field Sequence. This sequence does
	'  not relate to column WindowProgramID, it's a new column
	Private Function GetNewSequence() As Long
		' On any exception the message is shown in a message box, and the function falls through
		' to return 0, which AddNew then stores as the Sequence.
		Try
			ResetList()

			OpenConnection()

			' This sort stays on the cached view, so DvwWindowsProgram returns rows in
			' Sequence order afterwards. The highest Sequence is read from the whole table.
			GlDataView.Sort = "Sequence"
			Return NewSequence("WindowsProgram")
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns True when at least one row has exactly this Name. The parameter Name hides the Name
	''' property, so the value checked is the argument, with Nothing treated as "". Any exception is
	''' swallowed and returns the Boolean default False.
	''' </summary>
	Public Function ExistsName(ByVal Name As String) As Boolean
		Try
			OpenConnection()

			Dim SelectCommand As New OleDb.OleDbCommand

			SelectCommand.Connection = SqlConnection
			SelectCommand.CommandType = CommandType.Text

			Dim strSQL As String = "Select [Name] From WindowsProgram where Name = @Name"
			SelectCommand = New System.Data.OleDb.OleDbCommand(strSQL, SqlConnection)
			SelectCommand.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
			SelectCommand.Parameters("Name").Value = If(Name, "")
			Dim sqlDa As New OleDb.OleDbDataAdapter(SelectCommand)
			Dim MyDataSet As New DataSet
			sqlDa.Fill(MyDataSet)
			If MyDataSet.Tables(0).Rows.Count > 0 Then
				Return True
			Else
				Return False
			End If
		Catch
		End Try
	End Function

	''' <summary>
	''' Returns each group that has at least one program, once per group because of the Group By,
	''' ordered by GroupName. Returns Nothing if the adapter yields no table; exceptions propagate
	''' to the caller.
	''' </summary>
	Public Function GetGroupName() As DataView
		OpenConnection()

		Dim SelectCommand As New OleDb.OleDbCommand
		Dim HsUsers As New Hashtable
		SelectCommand.Connection = SqlConnection
		SelectCommand.CommandType = CommandType.Text
		Dim strSQL As String = " Select Groups.GroupID, GroupName From " _
			 & " Groups  " _
			& " Inner join  WindowsProgram " _
			& " on WindowsProgram.GroupID = Groups.GroupID " _
			 & " Group by Groups.GroupID, GroupName order by GroupName"
		SelectCommand = New System.Data.OleDb.OleDbCommand(strSQL, SqlConnection)

		' Executing the command and retrieving a DataAdapter
		Dim sqlDa As New OleDb.OleDbDataAdapter(SelectCommand)
		Dim MyDataSet As New DataSet
		Dim Dvw As DataView
		sqlDa.Fill(MyDataSet)
		If MyDataSet.Tables.Count > 0 Then
			Dvw = MyDataSet.Tables(0).DefaultView
			Return Dvw
		End If
	End Function

	''' <summary>
	''' Inserts each row of Dvw whose WindowProgramID is not yet in the table; rows already present
	''' are left unchanged, not updated. Every row must carry a WindowProgramID that the Guid
	''' constructor accepts. NoNewGuid is held True for the whole loop so AddNew keeps the
	''' source keys.
	''' </summary>
	Public Function ImportDataView(ByVal Dvw As DataView) As Object
		'---------------------------------------------
		Me.NoNewGuid = True
		' An exception on any row ends the whole import, but rows inserted before it stay in the
		' table, and Finally still resets NoNewGuid.
		Try
		Dim X As Integer
		For X = 0 To Dvw.Count - 1
			WindowProgramID = New System.Guid(Convert.ToString(Dvw(X)("WindowProgramID")))

			' Fetch clears the object first, so when the key is not found the properties start
			' empty and hold the key. Only columns present in Dvw and non-null in this row are
			' then copied over them, matched by FieldExist regardless of letter case.
			If Not Fetch(Me.WindowProgramID) Then
				If FieldExist("WindowProgramID", Dvw) Then
					If Not IsDBNull(Dvw(X)("WindowProgramID")) Then
						WindowProgramID = New System.Guid(Convert.ToString(Dvw(X)("WindowProgramID")))
					End If
				End If

				If FieldExist("Name", Dvw) Then
					If Not IsDBNull(Dvw(X)("Name")) Then
						Name = CType(Dvw(X)("Name"), String)
					End If
				End If

				If FieldExist("Description", Dvw) Then
					If Not IsDBNull(Dvw(X)("Description")) Then
						Description = CType(Dvw(X)("Description"), String)
					End If
				End If

				If FieldExist("FileName", Dvw) Then
					If Not IsDBNull(Dvw(X)("FileName")) Then
						FileName = CType(Dvw(X)("FileName"), String)
					End If
				End If

				If FieldExist("StartUpMap", Dvw) Then
					If Not IsDBNull(Dvw(X)("StartUpMap")) Then
						StartUpMap = CType(Dvw(X)("StartUpMap"), String)
					End If
				End If

				If FieldExist("Arguments", Dvw) Then
					If Not IsDBNull(Dvw(X)("Arguments")) Then
						Arguments = CType(Dvw(X)("Arguments"), String)
					End If
				End If

				If FieldExist("Action", Dvw) Then
					If Not IsDBNull(Dvw(X)("Action")) Then
						Action = CType(Dvw(X)("Action"), String)
					End If
				End If

				If FieldExist("InstallationFile", Dvw) Then
					If Not IsDBNull(Dvw(X)("InstallationFile")) Then
						InstallationFile = CType(Dvw(X)("InstallationFile"), String)
					End If
				End If

				If FieldExist("InstallationKey", Dvw) Then
					If Not IsDBNull(Dvw(X)("InstallationKey")) Then
						InstallationKey = CType(Dvw(X)("InstallationKey"), String)
					End If
				End If

				If FieldExist("PrivateItem", Dvw) Then
					If Not IsDBNull(Dvw(X)("PrivateItem")) Then
						PrivateItem = CType(Dvw(X)("PrivateItem"), Boolean)
					End If
				End If

				If FieldExist("UserID", Dvw) Then
					If Not IsDBNull(Dvw(X)("UserID")) Then
						UserID = New System.Guid(Convert.ToString(Dvw(X)("UserID")))
					End If
				End If

				If FieldExist("GroupID", Dvw) Then
					If Not IsDBNull(Dvw(X)("GroupID")) Then
						GroupID = New System.Guid(Convert.ToString(Dvw(X)("GroupID")))
					End If
				End If

				' AddNew replaces Sequence with GetNewSequence before inserting, so the imported
				' value set here does not reach the table.
				If FieldExist("Sequence", Dvw) Then
					If Not IsDBNull(Dvw(X)("Sequence")) Then
						Sequence = CType(Dvw(X)("Sequence"), Long)
					End If
				End If

				' The Boolean result is not checked. A row that fails CheckData or the insert is
				' not added, the loop moves on, and ErrorMessage holds only the most recent
				' failure.
				AddNew()
			End If
		Next
		Finally
		Me.NoNewGuid = False
		End Try
	End Function

	''' <summary>
	''' Compares upper-cased names against each column of the view's underlying table, so "name"
	''' matches a column "Name". Returns False when no column matches or the table has no columns.
	''' </summary>
	Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
		Dim X As Integer
		For X = 0 To dvw.Table.Columns.Count - 1
			If Name.ToUpper = dvw.Table.Columns(X).ColumnName.ToUpper Then
				Return True
			End If
		Next
		Return False
	End Function

	Dim _noNewguid As Boolean
	''' <summary>
	''' Read by AddNew: when True, the insert uses the current WindowProgramID instead of a fresh
	''' Guid. ImportDataView turns it on for its loop and off again in its Finally.
	''' </summary>
	Public Property NoNewGuid() As Boolean
		Get
			Return _noNewguid
		End Get
		Set(ByVal value As Boolean)
			_noNewguid = value
		End Set
	End Property
#End Region

End Class
