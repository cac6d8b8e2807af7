''' <summary>
''' Holds one row of the MapSpecial table in memory and reads, inserts, updates and deletes it
''' through an OleDb connection that is fetched again from ClsGlobal.GetConnection before each
''' command. Fetch loads a row by ID into the private fields, AddNew and Update write those fields
''' back only after CheckData passes, and Delete removes the row matching the current MapSpecialID.
''' A cached DataView of the table (GlDataView) is filled lazily by DvwMapSpecial and replaced by
''' GetListMapSpecial or ResetList; FetchFirst uses it to load the first row, or to insert a default
''' row when the list is empty. Caught OleDbException failures return False and leave the text in
''' ErrorMessage.
''' </summary>
Public Class ClsMapSpecial
	Public XmlFileName As String
	Private GlDataView As DataView
	Private _MapSpecialID As Long
	Private _NameSpecialMap As String = ""
	Private _Folder As String = ""
	Private _Sequence As Long
	Public SqlConnection As New OleDb.OleDbConnection
	Public ErrorMessage As String
	Public TheConnectionString As String
	Private _SqlSpecial As String = ""
	Private _noNewguid As Boolean

	''' <summary>
	''' Probes for a single row; on an empty table the If is skipped and the default False is
	''' returned, and any exception also yields False.
	''' </summary>
	Public Function HasItems() As Boolean
		Try
			Dim ds As DataView
			ds = ClsGlobal.Query("Select Top 1 MapSpecialID from MapSpecial")
			If ds.Count > 0 Then
				HasItems = True
				Exit Function
			End If
		Catch
			HasItems = False
		End Try
	End Function

	''' <summary>
	''' Replaces the base SELECT used by GetListMapSpecial; any Criteria is still appended after it
	''' with " Where ", so the custom text must end where a WHERE clause can follow.
	''' </summary>
	Property SqlSpecial() As String
		Get
			SqlSpecial = _SqlSpecial
		End Get
		Set(ByVal Value As String)
			_SqlSpecial = Value
		End Set
	End Property
	''' <summary>
	''' Example: Criteria "Sequence &gt; 2" with no SqlSpecial gives "Select  MapSpecial.* From
	''' MapSpecial  Where Sequence &gt; 2". The result is also cached in GlDataView, so
	''' DvwMapSpecial returns it afterwards.
	''' </summary>
	Public Function GetListMapSpecial(Optional ByVal Criteria As String = "") As DataView

		Dim TheView As DataView = Nothing
		OpenConnection()
		Dim Cmd As New OleDb.OleDbCommand
		Cmd.Connection = SqlConnection
		Cmd.CommandType = CommandType.Text
		Dim SqlStr As String
		If SqlSpecial = "" Then
			SqlStr = "Select  MapSpecial.* "
			SqlStr &= "From MapSpecial "

		Else
			SqlStr = SqlSpecial
		End If
		If Criteria <> "" Then
			SqlStr = SqlStr & " Where " & Criteria
		End If
		Cmd.CommandText = SqlStr
		Dim da As New OleDb.OleDbDataAdapter(Cmd)
		Dim ds = New DataSet
		da.Fill(ds)
		' With no table returned, Nothing is cached, so the next DvwMapSpecial access queries
		' again.
		If ds.Tables.Count > 0 Then
			TheView = ds.Tables(0).DefaultView
		End If
	    GlDataview = TheView
		Return TheView
	End Function
	Private Sub OpenConnection()
		SqlConnection = ClsGlobal.GetConnection
	End Sub
	''' <summary>
	''' OleDb binds parameters by position, not by name, so the parameters are added in the order
	''' their placeholders appear in SqlStr; reordering either side shifts the values into the wrong
	''' columns.
	''' </summary>
	Public Function Update() As Boolean
		If CheckData() = False Then
			Return False
		End If
		Try
			
			Dim ccore As New CommonLib.CryptoCore
			OpenConnection()
			
			Dim SqlStr = "Update MapSpecial Set"
			SqlStr &= "[NameSpecialMap] = @NameSpecialMap,"
			SqlStr &= "[Folder] = @Folder,"
			SqlStr &= "[Sequence] = @Sequence"
			SqlStr &= " Where [MapSpecialID] = @MapSpecialID"
			Dim Cmd As New OleDb.OleDbCommand(SqlStr, SqlConnection)
			Cmd.Parameters.Add(New OleDb.OleDbParameter("NameSpecialMap", OleDb.OleDbType.VarWChar))
			Cmd.Parameters("NameSpecialMap").Size = 50
			' An empty name is written as NULL rather than as an empty string; Folder follows the
			' same rule.
			If NameSpecialMap <> "" Then
				Cmd.Parameters("NameSpecialMap").Value = NameSpecialMap
			Else
				Cmd.Parameters("NameSpecialMap").Value = DBNull.Value
			End If
			Cmd.Parameters.Add(New OleDb.OleDbParameter("Folder", OleDb.OleDbType.VarWChar))
			Cmd.Parameters("Folder").Size = 250
			If Folder <> "" Then
				Cmd.Parameters("Folder").Value = Folder
			Else
				Cmd.Parameters("Folder").Value = DBNull.Value
			End If
			Cmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
			Cmd.Parameters("Sequence").Value = Sequence
			Cmd.Parameters.Add(New OleDb.OleDbParameter("MapSpecialID", OleDb.OleDbType.Integer))
			Cmd.Parameters("MapSpecialID").Value = MapSpecialID
			Cmd.ExecuteNonQuery()
			Update = True
		Catch ex As OleDb.OleDbException
			Update = False
			ErrorMessage = ex.Message
		End Try
	End Function
	''' <summary>
	''' The row is inserted with the MapSpecialID currently set on the object; no ID is generated
	''' here, so the caller must set one that does not already exist.
	''' </summary>
	Public Function AddNew() As Boolean
		If CheckData() = False Then
			Return False
		End If
		Dim ccore As New CommonLib.CryptoCore
		OpenConnection()
		Dim SqlStr As String
		SqlStr = "Insert Into MapSpecial (  [MapSpecialID],  [NameSpecialMap],  [Folder],  [Sequence])"
		SqlStr &= "Values ( @MapSpecialID ,  @NameSpecialMap ,  @Folder ,  @Sequence )"

		Dim Cmd As New OleDb.OleDbCommand(SqlStr, SqlConnection)
		Cmd.Parameters.Add(New OleDb.OleDbParameter("MapSpecialID", OleDb.OleDbType.Integer))
		Cmd.Parameters("MapSpecialID").Value = MapSpecialID
		Cmd.Parameters.Add(New OleDb.OleDbParameter("NameSpecialMap", OleDb.OleDbType.VarWChar))
		Cmd.Parameters("NameSpecialMap").Size = 50
		If NameSpecialMap <> "" Then
			Cmd.Parameters("NameSpecialMap").Value = NameSpecialMap
		Else
			Cmd.Parameters("NameSpecialMap").Value = DBNull.Value
		End If
		Cmd.Parameters.Add(New OleDb.OleDbParameter("Folder", OleDb.OleDbType.VarWChar))
		Cmd.Parameters("Folder").Size = 250
		If Folder <> "" Then
			Cmd.Parameters("Folder").Value = Folder
		Else
			Cmd.Parameters("Folder").Value = DBNull.Value
		End If
		Cmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
		Cmd.Parameters("Sequence").Value = Sequence
		' Only the execution is inside the Try; an error while building the command or opening the
		' connection reaches the caller.
		Try
			Cmd.ExecuteNonQuery()
			AddNew = True
		Catch ex As OleDb.OleDbException
			Dim str As String
			str = ex.Message
			AddNew = False
			ErrorMessage = ex.Message
		End Try
	End Function
	Public Function Fetch(MapSpecialID As Long) As Boolean
		Try
			' Clearing first means a column that is NULL in the row leaves its default ("" or 0)
			' instead of a value from an earlier fetch.
			Clear()
			OpenConnection()
			Dim Cmd As New OleDb.OleDbCommand
			Cmd.Connection = SqlConnection
			Cmd.CommandType = CommandType.Text
			' The requested ID is stored in the field before the query, so the object holds it
			' even when no row is found.
			_MapSpecialID = MapSpecialID
			Dim SqlStr As String
			SqlStr = "Select * From MapSpecial"
			SqlStr = SqlStr & " where " & _
				"	MapSpecialID = @MapSpecialID"
			Cmd = New OleDb.OleDbCommand(SqlStr, SqlConnection)
			Cmd.Parameters.Add(New OleDb.OleDbParameter("@MapSpecialID", OleDb.OleDbType.Double, 0, "MapSpecialID"))
			Cmd.Parameters("@MapSpecialID").Value = MapSpecialID
			Dim da As New OleDb.OleDbDataAdapter(Cmd)
			Dim ds = New DataSet
			da.Fill(ds)
			If ds.Tables.Count > 0 Then
				Dim drv As DataView
				drv = ds.Tables(0).DefaultView
				' Exactly one row must match; zero rows returns False with the fields already
				' cleared.
				If drv.Count = 1 Then
					If Not IsDBNull(drv(0)("MapSpecialID")) Then _
						MapSpecialID = CInt(drv(0)("MapSpecialID"))
					If Not IsDBNull(drv(0)("NameSpecialMap")) Then _
						NameSpecialMap = CType(drv(0)("NameSpecialMap"), String)
					If Not IsDBNull(drv(0)("Folder")) Then _
						Folder = CType(drv(0)("Folder"), String)
					If Not IsDBNull(drv(0)("Sequence")) Then _
						Sequence = CInt(drv(0)("Sequence"))
					Dim ccore As New CommonLib.CryptoCore
					Fetch = True
				Else
					Fetch = False
				End If
			End If
		Catch ex As OleDb.OleDbException
			ErrorMessage = ex.Message
			Fetch = False
		End Try

	End Function
	''' <summary>
	''' The limits match the parameter sizes 50 and 250 used by AddNew and Update. Example: a
	''' 51-character name sets ErrorMessage and returns False before any database call.
	''' </summary>
	Public Function CheckData() As Boolean
		If NameSpecialMap.Length > 50 Then
			ErrorMessage = "NameSpecialMap can have maximum 50 characters"
			Return False
		End If
		If Folder.Length > 250 Then
			ErrorMessage = "Folder can have maximum 250 characters"
			Return False
		End If
		Return True
	End Function

	Public Property MapSpecialID() As Long
		Get
			MapSpecialID = _MapSpecialID
		End Get
		Set(ByVal Value As Long)
			_MapSpecialID = Value
		End Set
	End Property

	Public Property NameSpecialMap() As String
		Get
			' Nothing is turned into "" so CheckData can read Length and the writers can compare
			' with "" without a null reference.
			If _NameSpecialMap = Nothing Then _NameSpecialMap = ""
			NameSpecialMap = _NameSpecialMap
		End Get
		Set(ByVal Value As String)
			_NameSpecialMap = Value
		End Set
	End Property

	Public Property Folder() As String
		Get
			If _Folder = Nothing Then _Folder = ""
			Folder = _Folder
		End Get
		Set(ByVal Value As String)
			_Folder = Value
		End Set
	End Property

	Public Property Sequence() As Long
		Get
			Sequence = _Sequence
		End Get
		Set(ByVal Value As Long)
			_Sequence = Value
		End Set
	End Property

	Public Function BeforeUpdate() As Boolean
		Dim retval As Boolean = True
		Return retval
	End Function
	''' <summary>
	''' Removes every row of MapSpecial; no criteria are applied.
	''' </summary>
	Public Function DeleteAll() As Boolean

		Try
			OpenConnection()
			Dim SqlStr As String
			SqlStr = "Delete * From MapSpecial "

			Dim Cmd As New OleDb.OleDbCommand(SqlStr, SqlConnection)

			Cmd.ExecuteNonQuery()
			DeleteAll = True
		Catch ex As OleDb.OleDbException
			DeleteAll = False
			ErrorMessage = ex.Message
		End Try

	End Function
	''' <summary>
	''' Targets whatever MapSpecialID the object holds at the time of the call, whether or not Fetch
	''' was used.
	''' </summary>
	Public Function Delete() As Boolean
		Try

			OpenConnection()
			Dim SqlStr = "Delete From MapSpecial Where "
			SqlStr &= " MapSpecialID = @MapSpecialID"
			Dim Cmd As New OleDb.OleDbCommand(SqlStr, SqlConnection)
			Cmd.Parameters.Add(New OleDb.OleDbParameter("MapSpecialID", OleDb.OleDbType.Double, 0, "MapSpecialID"))
			Cmd.Parameters("MapSpecialID").Value = MapSpecialID
			Cmd.ExecuteNonQuery()
			Delete = True
		Catch ex As OleDb.OleDbException
			Delete = False
			ErrorMessage = ex.Message
		End Try
	End Function
	''' <summary>
	''' Returns the largest existing MapSpecialID. On an empty table MAX yields NULL, CInt throws,
	''' the empty Catch swallows it and the function returns its default 0.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()
			Dim cmd As New OleDb.OleDbCommand
			cmd.Connection = SqlConnection
			cmd.CommandType = CommandType.Text

			Dim SqlStr As String
			SqlStr = "Select Max(MapSpecialID) as MaxID From MapSpecial"

			cmd = New OleDb.OleDbCommand(SqlStr, SqlConnection)
			Dim da As New OleDb.OleDbDataAdapter(cmd)

			Dim ds = New DataSet
			da.Fill(ds)

			If ds.Tables.Count > 0 Then
				Dim drv As DataView
				drv = ds.Tables(0).DefaultView
				If drv.Count = 1 Then
					GetNewId = CInt(drv(0)("MaxID"))
				Else
					GetNewId = 0
				End If
			End If

		Catch

		End Try

	End Function
	''' <summary>
	''' With an empty list, defaults are set, a row with ID 0 and Sequence 0 is inserted using the
	''' name and folder the object already holds, and the cache is refreshed so the new row is
	''' visible. Otherwise the first row in the query's order is loaded.
	''' </summary>
	Public Function FetchFirst() As Boolean
		If DvwMapSpecial.Count = 0 Then
			GetDefaulValues()
			FetchFirst = AddNew()
			ResetList()
		Else
			FetchFirst = Fetch(CInt(DvwMapSpecial(0)("MapSpecialID")))
		End If

	End Function
	Public Sub GetDefaulValues()
		MapSpecialID = CInt(0)
		Sequence = CInt(0)

	End Sub
	Public Sub Clear()

		' Assigning Nothing to the Long properties gives 0, and GetDefaulValues then sets both to
		' 0 again.
		MapSpecialID = Nothing
		NameSpecialMap = ""
		Folder = ""
		Sequence = Nothing

		GetDefaulValues()


	End Sub
	Public Sub SaveAll()

	End Sub


	''' <summary>
	''' Re-runs the list with the current SqlSpecial and no criteria.
	''' </summary>
	Public Sub ResetList()
		GlDataView = GetListMapSpecial()
	End Sub

	Public Property DvwMapSpecial() As DataView
		Get
			' The list is loaded on first access only; later changes to the table are not seen
			' until ResetList or GetListMapSpecial runs.
			If GlDataView Is Nothing Then
				GlDataView = GetListMapSpecial()
			End If
			DvwMapSpecial = GlDataView
		End Get
		Set(ByVal Value As DataView)
			' Assignment does not replace the cache; it only shows a message box.
			MsgBox("Unexpected")
		End Set
	End Property
	Public Property NoNewGuid() As Boolean
		Get
			NoNewGuid = _noNewguid
		End Get
		Set(ByVal Value As Boolean)
			_noNewguid = Value
		End Set
	End Property


End Class
