' Maps one row of the RssFeedItem table onto properties and moves it to and from an OLE DB
' database reached through ClsGlobal. Fetch loads a row by ID into the properties. AddNew and
' Update write the properties back through positional parameters, but only after CheckData passes,
' and Delete removes the row with the current RssFeedItemID. Methods that build their own commands
' first call OpenConnection, which replaces SqlConnection. GetListRssFeedItem returns a DataView
' of rows and caches it in GlDataView, and DvwRssFeedItem and FetchFirst read that cache. Most
' methods report an OleDbException by returning False and leaving its text in ErrorMessage.
Option Explicit On

Public Class ClsRssFeedItem
	Public XmlFileName As String
	''' <summary>
	''' Cache of the last view returned by GetListRssFeedItem. DvwRssFeedItem fills it on first
	''' read, and ResetList refreshes it.
	''' </summary>
	Private GlDataView As DataView
	Private _RssFeedItemID As Long
	Private _RssFeedRootID As Long
	Private _Read As Boolean
	Private _title As String = ""
	Private _link As String = ""
	Private _description As String = ""
	Private _author As String = ""
	Private _category As String = ""
	Private _comments As String = ""
	Private _enclosure As String = ""
	Private _guid As String = ""
	Private _pubDate As String = ""
	Private _source As String = ""
	Private _exists As Boolean
	Private _Keep As Boolean
	Private _CvDate As Date
    Private _CVTime As Date
    ''' <summary>
    ''' The instance created here is replaced by ClsGlobal.GetConnection() each time OpenConnection
    ''' runs, so commands use whatever connection that call returns.
    ''' </summary>
    Public SqlConnection As New System.Data.OleDb.OleDbConnection()
	''' <summary>
	''' Set by CheckData and by the catch blocks. No method clears it on success, so after a
	''' successful call it may still hold an earlier message.
	''' </summary>
	Public ErrorMessage As String
	Public TheConnectionString As String

    Public Function HasItems() As Boolean
        Try
            ' Top 1 is enough because only the presence of a row matters. When the table is empty,
            ' control reaches End Function without a Return, and the Boolean default False is
            ' returned.
            Dim MyView As DataView = ClsGlobal.Query("Select Top 1 RssFeedItemID from RssFeedItem")

            If MyView.Count > 0 Then
                Return True
            End If
        Catch
            ' The bare Catch turns any exception, not only OLE DB ones, into False.
            Return False
        End Try
    End Function

    'Support for special SQL
    Private _SqlSpecial As String = ""
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property


    ''' <summary>
    ''' Builds the default select or uses SqlSpecial, then appends Criteria as a raw WHERE clause.
    ''' For example, Criteria "RssFeedRootID = 3" gives "Select  RssFeedItem.* From RssFeedItem
    ''' Where RssFeedRootID = 3". The result may be Nothing if the fill yields no table.
    ''' </summary>
    Public Function GetListRssFeedItem(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()
		Dim MyCommand As New System.Data.OleDb.OleDbCommand
		Dim MyResult As DataView = Nothing
		Dim SqlSelect As String
		MyCommand.Connection = SqlConnection
		MyCommand.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			SqlSelect = "Select  RssFeedItem.* "
			SqlSelect = SqlSelect & "From RssFeedItem "
		Else
			' Criteria is still appended after this text, so a SqlSpecial that is used together
			' with Criteria must end where a WHERE clause can follow.
			SqlSelect = SqlSpecial
		End If
		If Criteria <> "" Then
			SqlSelect = SqlSelect & " Where " & Criteria
		End If
		MyCommand.CommandText = SqlSelect
		Dim MyDataAdapter As New OleDb.OleDbDataAdapter(MyCommand)
		Dim MyDataSet As New DataSet()
		MyDataAdapter.Fill(MyDataSet)
		If MyDataSet.Tables.Count > 0 Then
			MyResult = MyDataSet.Tables(0).DefaultView
		End If
		' The cache is overwritten even for a filtered call, so DvwRssFeedItem and FetchFirst
		' afterwards see this filtered list.
		GlDataView = MyResult
		Return MyResult
	End Function

	Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
	End Sub

	''' <summary>
	''' Writes every column of the row whose ID equals the current RssFeedItemID. If no row matches,
	''' ExecuteNonQuery changes nothing and the method still returns True. Only an OleDbException is
	''' caught.
	''' </summary>
	Public Function Update() As Boolean
		If Not CheckData() Then Return False
		Try
			Dim MyCrypto As New CommonLib.CryptoCore
			OpenConnection()
			Dim SqlUpdate As String
			SqlUpdate = "Update RssFeedItem Set"
			SqlUpdate = SqlUpdate & "[RssFeedRootID] = @RssFeedRootID,"
			SqlUpdate = SqlUpdate & "[Read] = @Read,"
			SqlUpdate = SqlUpdate & "[title] = @title,"
			SqlUpdate = SqlUpdate & "[link] = @link,"
			SqlUpdate = SqlUpdate & "[description] = @description,"
			SqlUpdate = SqlUpdate & "[author] = @author,"
			SqlUpdate = SqlUpdate & "[category] = @category,"
			SqlUpdate = SqlUpdate & "[comments] = @comments,"
			SqlUpdate = SqlUpdate & "[enclosure] = @enclosure,"
			SqlUpdate = SqlUpdate & "[guid] = @guid,"
			SqlUpdate = SqlUpdate & "[pubDate] = @pubDate,"
			SqlUpdate = SqlUpdate & "[source] = @source,"
			SqlUpdate = SqlUpdate & "[exists] = @exists,"
			SqlUpdate = SqlUpdate & "[Keep] = @Keep,"
			SqlUpdate = SqlUpdate & "[CvDate] = @CvDate,"
			SqlUpdate = SqlUpdate & "[CVTime] = @CVTime"
			SqlUpdate = SqlUpdate & " Where [RssFeedItemID] = @RssFeedItemID"
			Dim MyCommand As New OleDb.OleDbCommand(sqlupdate, SqlConnection)
			' OLE DB binds text-command parameters by position, not by name, so parameters are
			' added in the same order as the @ placeholders in SqlUpdate. RssFeedItemID comes last
			' to match the WHERE clause.
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Integer))
			MyCommand.Parameters("RssFeedRootID").Value = RssFeedRootID
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("Read", OleDb.OleDbType.Boolean))
			MyCommand.Parameters("Read").Value = Read
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("title").Size = 250
			' An empty string is stored as NULL. Fetch skips NULL columns and leaves the "" set by
			' Clear, so "" survives a save-and-load round trip.
			If title <> "" Then
				MyCommand.Parameters("title").Value = title
			Else
				MyCommand.Parameters("title").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("link").Size = 250
			If link <> "" Then
				MyCommand.Parameters("link").Value = link
			Else
				MyCommand.Parameters("link").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
			' Description has no 250-character check in CheckData, and size 0 leaves its length to
			' the value supplied.
			MyCommand.Parameters("description").Size = 0
			If description <> "" Then
				MyCommand.Parameters("description").Value = description
			Else
				MyCommand.Parameters("description").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("author", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("author").Size = 250
			If author <> "" Then
				MyCommand.Parameters("author").Value = author
			Else
				MyCommand.Parameters("author").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("category").Size = 250
			If category <> "" Then
				MyCommand.Parameters("category").Value = category
			Else
				MyCommand.Parameters("category").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("comments", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("comments").Size = 250
			If comments <> "" Then
				MyCommand.Parameters("comments").Value = comments
			Else
				MyCommand.Parameters("comments").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("enclosure", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("enclosure").Size = 250
			If enclosure <> "" Then
				MyCommand.Parameters("enclosure").Value = enclosure
			Else
				MyCommand.Parameters("enclosure").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("guid", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("guid").Size = 250
			If guid <> "" Then
				MyCommand.Parameters("guid").Value = guid
			Else
				MyCommand.Parameters("guid").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("pubDate").Size = 250
			If pubDate <> "" Then
				MyCommand.Parameters("pubDate").Value = pubDate
			Else
				MyCommand.Parameters("pubDate").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("source", OleDb.OleDbType.VarWChar))
			MyCommand.Parameters("source").Size = 250
			If source <> "" Then
				MyCommand.Parameters("source").Value = source
			Else
				MyCommand.Parameters("source").Value = DBNull.Value
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("exists", OleDb.OleDbType.Boolean))
			MyCommand.Parameters("exists").Value = exists
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("Keep", OleDb.OleDbType.Boolean))
			MyCommand.Parameters("Keep").Value = Keep
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("CvDate", OleDb.OleDbType.Date, 8, "CvDate"))
			' For a Date, Nothing is the default value 01/01/0001 00:00, which is what Clear sets.
			' Update stores that unset value as NULL.
			If CvDate = Nothing Then
				MyCommand.Parameters("CvDate").Value = DBNull.Value
			Else
				MyCommand.Parameters("CvDate").Value = CvDate
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("CVTime", OleDb.OleDbType.Date, 8, "CVTime"))
			If CVTime = Nothing Then
				MyCommand.Parameters("CVTime").Value = DBNull.Value
			Else
				MyCommand.Parameters("CVTime").Value = CVTime
			End If
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("RssFeedItemID", OleDb.OleDbType.Integer))
			MyCommand.Parameters("RssFeedItemID").Value = RssFeedItemID
			MyCommand.ExecuteNonQuery()
			Return True
		Catch e As OleDb.OleDbException
			ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' CheckData runs before the connection is touched. Only the execution steps sit inside the
	''' Try, and only an OleDbException is caught there.
	''' </summary>
	Public Function AddNew() As Boolean
		If Not CheckData() Then Return False
		Dim MyCrypto As New CommonLib.CryptoCore
		OpenConnection()
		Dim SqlInsert As String
		' Insert does not supply RssFeedItemID. The new ID is read back afterwards with @@IDENTITY.
		SqlInsert = "Insert Into RssFeedItem (" & _
			"  [RssFeedRootID]," & _
			"  [Read]," & _
			"  [title]," & _
			"  [link]," & _
			"  [description]," & _
			"  [author]," & _
			"  [category]," & _
			"  [comments]," & _
			"  [enclosure]," & _
			"  [guid]," & _
			"  [pubDate]," & _
			"  [source]," & _
			"  [exists]," & _
			"  [Keep]," & _
			"  [CvDate]," & _
			"  [CVTime])"
		SqlInsert = SqlInsert & "Values (" & _
			" @RssFeedRootID ," & _
			"  @Read ," & _
			"  @title ," & _
			"  @link ," & _
			"  @description ," & _
			"  @author ," & _
			"  @category ," & _
			"  @comments ," & _
			"  @enclosure ," & _
			"  @guid ," & _
			"  @pubDate ," & _
			"  @source ," & _
			"  @exists ," & _
			"  @Keep ," & _
			"  @CvDate ," & _
			"  @CVTime )"
		Dim MyCommand As New OleDb.OleDbCommand(SqlInsert, SqlConnection)
		' Parameters are positional, so they are added in the same order as the column list and
		' the VALUES placeholders above.
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("RssFeedRootID", OleDb.OleDbType.Integer))
		MyCommand.Parameters("RssFeedRootID").Value = RssFeedRootID
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("Read", OleDb.OleDbType.Boolean))
		MyCommand.Parameters("Read").Value = Read
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("title", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("title").Size = 250
		If title <> "" Then
			MyCommand.Parameters("title").Value = title
		Else
			MyCommand.Parameters("title").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("link", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("link").Size = 250
		If link <> "" Then
			MyCommand.Parameters("link").Value = link
		Else
			MyCommand.Parameters("link").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("description", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("description").Size = 0
		If description <> "" Then
			MyCommand.Parameters("description").Value = description
		Else
			MyCommand.Parameters("description").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("author", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("author").Size = 250
		If author <> "" Then
			MyCommand.Parameters("author").Value = author
		Else
			MyCommand.Parameters("author").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("category", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("category").Size = 250
		If category <> "" Then
			MyCommand.Parameters("category").Value = category
		Else
			MyCommand.Parameters("category").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("comments", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("comments").Size = 250
		If comments <> "" Then
			MyCommand.Parameters("comments").Value = comments
		Else
			MyCommand.Parameters("comments").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("enclosure", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("enclosure").Size = 250
		If enclosure <> "" Then
			MyCommand.Parameters("enclosure").Value = enclosure
		Else
			MyCommand.Parameters("enclosure").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("guid", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("guid").Size = 250
		If guid <> "" Then
			MyCommand.Parameters("guid").Value = guid
		Else
			MyCommand.Parameters("guid").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("pubDate", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("pubDate").Size = 250
		If pubDate <> "" Then
			MyCommand.Parameters("pubDate").Value = pubDate
		Else
			MyCommand.Parameters("pubDate").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("source", OleDb.OleDbType.VarWChar))
		MyCommand.Parameters("source").Size = 250
		If source <> "" Then
			MyCommand.Parameters("source").Value = source
		Else
			MyCommand.Parameters("source").Value = DBNull.Value
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("exists", OleDb.OleDbType.Boolean))
		MyCommand.Parameters("exists").Value = exists
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("Keep", OleDb.OleDbType.Boolean))
		MyCommand.Parameters("Keep").Value = Keep
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("CvDate", OleDb.OleDbType.Date, 8, "CvDate"))
		' Nothing and Date.MinValue are the same Date value, so an unset date is sent as
		' Date.MinValue here, whereas Update sends NULL for the same case.
		If CvDate = Nothing Then
			MyCommand.Parameters("CvDate").Value = Date.MinValue
		Else
			MyCommand.Parameters("CvDate").Value = CvDate
		End If
		MyCommand.Parameters.Add(New OleDb.OleDbParameter("CVTime", OleDb.OleDbType.Date, 8, "CVTime"))
		If CVTime = Nothing Then
			MyCommand.Parameters("CVTime").Value = Date.MinValue
		Else
			MyCommand.Parameters("CVTime").Value = CVTime
		End If
		Try
			MyCommand.ExecuteNonQuery()
			' The new row's ID is read back on the same connection right after the insert.
			MyCommand.Parameters.Clear()
			MyCommand.CommandText = "Select @@IDENTITY"
			' Storing the new ID makes later Update, Delete or Fetch calls target the inserted
			' row.
			RssFeedItemID = Convert.ToInt64(MyCommand.ExecuteScalar())
			Return True
		Catch e As OleDb.OleDbException
			Dim tm As String = e.Message
			ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns True only when exactly one row matches. With zero rows, or when the fill produces no
	''' table, the result is False and the properties stay as Clear left them.
	''' </summary>
	Public Function Fetch(ByVal RssFeedItemID As Long) As Boolean
		Try
			' Clearing first means any column that comes back NULL keeps its cleared default
			' instead of a value from a previously loaded record.
			Clear()
			OpenConnection()
			Dim MyCommand As New System.Data.OleDb.OleDbCommand
			Dim MyResult As DataView
			MyCommand.Connection = SqlConnection
			MyCommand.CommandType = CommandType.Text

			' Inside this method the name RssFeedItemID refers to the ByVal parameter, so the
			' backing field is assigned directly to give the property the requested ID.
			_RssFeedItemID = RssFeedItemID
			Dim sqlupdate As String
			sqlupdate = "Select * From RssFeedItem where 	RssFeedItemID = @RssFeedItemID"
			MyCommand = New OleDb.OleDbCommand(sqlupdate, SqlConnection)
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("@RssFeedItemID", OleDb.OleDbType.Double, 0, "RssFeedItemID"))
			MyCommand.Parameters("@RssFeedItemID").Value = RssFeedItemID
			Dim MyDataAdapter As New OleDb.OleDbDataAdapter(MyCommand)
			Dim MyDataSet As New DataSet()
			MyDataAdapter.Fill(MyDataSet)
			If MyDataSet.Tables.Count > 0 Then
				MyResult = MyDataSet.Tables(0).DefaultView
				If MyResult.Count = 1 Then
					If Not IsDBNull(MyResult(0)("RssFeedItemID")) Then
						RssFeedItemID = CInt(MyResult(0)("RssFeedItemID"))
					End If
					If Not IsDBNull(MyResult(0)("RssFeedRootID")) Then
						RssFeedRootID = CInt(MyResult(0)("RssFeedRootID"))
					End If
					If Not IsDBNull(MyResult(0)("Read")) Then
						Read = CBool(MyResult(0)("Read"))
					End If
					If Not IsDBNull(MyResult(0)("title")) Then
						title = CStr(MyResult(0)("title"))
					End If
					If Not IsDBNull(MyResult(0)("link")) Then
						link = CStr(MyResult(0)("link"))
					End If
					If Not IsDBNull(MyResult(0)("description")) Then
						description = CStr(MyResult(0)("description"))
					End If
					If Not IsDBNull(MyResult(0)("author")) Then
						author = CStr(MyResult(0)("author"))
					End If
					If Not IsDBNull(MyResult(0)("category")) Then
						category = CStr(MyResult(0)("category"))
					End If
					If Not IsDBNull(MyResult(0)("comments")) Then
						comments = CStr(MyResult(0)("comments"))
					End If
					If Not IsDBNull(MyResult(0)("enclosure")) Then
						enclosure = CStr(MyResult(0)("enclosure"))
					End If
					If Not IsDBNull(MyResult(0)("guid")) Then
						guid = CStr(MyResult(0)("guid"))
					End If
					If Not IsDBNull(MyResult(0)("pubDate")) Then
						pubDate = CStr(MyResult(0)("pubDate"))
					End If
					If Not IsDBNull(MyResult(0)("source")) Then
						source = CStr(MyResult(0)("source"))
					End If
					If Not IsDBNull(MyResult(0)("exists")) Then
						exists = CBool(MyResult(0)("exists"))
					End If
					If Not IsDBNull(MyResult(0)("Keep")) Then
						Keep = CBool(MyResult(0)("Keep"))
					End If
					If Not IsDBNull(MyResult(0)("CvDate")) Then
						CvDate = CDate(MyResult(0)("CvDate"))
					End If
					If Not IsDBNull(MyResult(0)("CVTime")) Then
						CVTime = CDate(MyResult(0)("CVTime"))
					End If
					Dim MyCrypto As New CommonLib.CryptoCore
					Return True
				Else
					Return False
				End If
			End If
		Catch e As OleDb.OleDbException
			ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Stops at the first field that is too long, so ErrorMessage names only that field. For
	''' example, a 251-character title with a 300-character link reports only the title. The string
	''' getters turn Nothing into "", so the Length calls here never see Nothing.
	''' </summary>
	Public Function CheckData() As Boolean
		If title.Length > 250 Then
			ErrorMessage = "title can have maximum 250 characters"
			Return False
		End If
		If link.Length > 250 Then
			ErrorMessage = "link can have maximum 250 characters"
			Return False
		End If
		If author.Length > 250 Then
			ErrorMessage = "author can have maximum 250 characters"
			Return False
		End If
		If category.Length > 250 Then
			ErrorMessage = "category can have maximum 250 characters"
			Return False
		End If
		If comments.Length > 250 Then
			ErrorMessage = "comments can have maximum 250 characters"
			Return False
		End If
		If enclosure.Length > 250 Then
			ErrorMessage = "enclosure can have maximum 250 characters"
			Return False
		End If
		If guid.Length > 250 Then
			ErrorMessage = "guid can have maximum 250 characters"
			Return False
		End If
		If pubDate.Length > 250 Then
			ErrorMessage = "pubDate can have maximum 250 characters"
			Return False
		End If
		If source.Length > 250 Then
			ErrorMessage = "source can have maximum 250 characters"
			Return False
		End If
		Return True
	End Function

	Property RssFeedItemID() As Long
		Get
			Return _RssFeedItemID
		End Get
		Set(ByVal Value As Long)
			_RssFeedItemID = Value
		End Set
	End Property

	Property RssFeedRootID() As Long
		Get
			Return _RssFeedRootID
		End Get
		Set(ByVal Value As Long)
			_RssFeedRootID = Value
		End Set
	End Property

	Property Read() As Boolean
		Get
			Return _Read
		End Get
		Set(ByVal Value As Boolean)
			_Read = Value
		End Set
	End Property

	Property title() As String
		Get
			' VB string equality treats Nothing and "" as equal, so this test is true for both,
			' and the getter always returns a non-Nothing string. The other string properties
			' below follow the same pattern.
			If _title = Nothing Then _title = ""
			Return _title
		End Get
		Set(ByVal Value As String)
			_title = Value
		End Set
	End Property

	Property link() As String
		Get
			If _link = Nothing Then _link = ""
			Return _link
		End Get
		Set(ByVal Value As String)
			_link = Value
		End Set
	End Property

	Property description() As String
		Get
			If _description = Nothing Then _description = ""
			Return _description
		End Get
		Set(ByVal Value As String)
			_description = Value
		End Set
	End Property

	Property author() As String
		Get
			If _author = Nothing Then _author = ""
			Return _author
		End Get
		Set(ByVal Value As String)
			_author = Value
		End Set
	End Property

	Property category() As String
		Get
			If _category = Nothing Then _category = ""
			Return _category
		End Get
		Set(ByVal Value As String)
			_category = Value
		End Set
	End Property

	Property comments() As String
		Get
			If _comments = Nothing Then _comments = ""
			Return _comments
		End Get
		Set(ByVal Value As String)
			_comments = Value
		End Set
	End Property

	Property enclosure() As String
		Get
			If _enclosure = Nothing Then _enclosure = ""
			Return _enclosure
		End Get
		Set(ByVal Value As String)
			_enclosure = Value
		End Set
	End Property

	Property guid() As String
		Get
			If _guid = Nothing Then _guid = ""
			Return _guid
		End Get
		Set(ByVal Value As String)
			_guid = Value
		End Set
	End Property

	Property pubDate() As String
		Get
			If _pubDate = Nothing Then _pubDate = ""
			Return _pubDate
		End Get
		Set(ByVal Value As String)
			_pubDate = Value
		End Set
	End Property

	Property source() As String
		Get
			If _source = Nothing Then _source = ""
			Return _source
		End Get
		Set(ByVal Value As String)
			_source = Value
		End Set
	End Property

	Property exists() As Boolean
		Get
			Return _exists
		End Get
		Set(ByVal Value As Boolean)
			_exists = Value
		End Set
	End Property

	Property Keep() As Boolean
		Get
			Return _Keep
		End Get
		Set(ByVal Value As Boolean)
			_Keep = Value
		End Set
	End Property

	''' <summary>
	''' An unset value is the Date default. Update writes it as NULL, AddNew writes it as
	''' Date.MinValue, and Fetch overwrites it only when the column is not NULL.
	''' </summary>
	Property CvDate() As Date
		Get
			Return _CvDate
		End Get
		Set(ByVal Value As Date)
			_CvDate = Value
		End Set
	End Property

	Property CVTime() As Date
		Get
			Return _CVTime
		End Get
		Set(ByVal Value As Date)
			_CVTime = Value
		End Set
	End Property

	Public Function BeforeUpdate() As Boolean
		Return True
	End Function

	''' <summary>
	''' Has no WHERE clause, so every row of RssFeedItem is removed. The object's properties and the
	''' cached GlDataView are left as they were.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()
			Dim MyCommand As OleDb.OleDbCommand
			Dim SqlDelete As String
			SqlDelete = "Delete * From RssFeedItem "
			MyCommand = New OleDb.OleDbCommand(SqlDelete, SqlConnection)
			MyCommand.ExecuteNonQuery()
			Return True
		Catch e As OleDb.OleDbException
			ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Deletes by the current RssFeedItemID. The properties keep their values afterwards, and a
	''' missing row still yields True.
	''' </summary>
	Public Function Delete() As Boolean
		Try
			OpenConnection()
			Dim MyCommand As OleDb.OleDbCommand
			Dim SqlDelete As String
			SqlDelete = "Delete From RssFeedItem Where "
			SqlDelete = SqlDelete & " RssFeedItemID = @RssFeedItemID"
			MyCommand = New OleDb.OleDbCommand(SqlDelete, SqlConnection)
			MyCommand.Parameters.Add(New OleDb.OleDbParameter("RssFeedItemID", OleDb.OleDbType.Double, 0, "RssFeedItemID"))
			MyCommand.Parameters("RssFeedItemID").Value = RssFeedItemID
			MyCommand.ExecuteNonQuery()
			Return True
		Catch e As OleDb.OleDbException
			ErrorMessage = e.Message
			Return False
		End Try
	End Function

	''' <summary>
	''' Reads the highest existing ID. On an empty table Max returns NULL, CInt then throws, and the
	''' bare Catch lets the function end with the Long default 0. If the fill produces no table, the
	''' result is also 0.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()
			Dim MyCommand As New System.Data.OleDb.OleDbCommand
			Dim MyResult As DataView
			MyCommand.Connection = SqlConnection
			MyCommand.CommandType = CommandType.Text
			Dim sqlupdate As String
			sqlupdate = "Select Max(RssFeedItemID) as MaxID From RssFeedItem"
			MyCommand = New OleDb.OleDbCommand(sqlupdate, SqlConnection)
			Dim MyDataAdapter As New OleDb.OleDbDataAdapter(MyCommand)
			Dim MyDataSet As New DataSet()
			MyDataAdapter.Fill(MyDataSet)
			If MyDataSet.Tables.Count > 0 Then
				MyResult = MyDataSet.Tables(0).DefaultView
				If MyResult.Count = 1 Then
					' CInt converts to a 32-bit Integer before widening to the Long return type.
					Return CInt(MyResult(0)("MaxID"))
				Else
					Return 0
				End If
			End If
		Catch
		End Try
	End Function

	''' <summary>
	''' With no rows, this inserts a record built from the cleared defaults; otherwise it loads the
	''' first row of the cached list. The result is that of the insert or the load.
	''' </summary>
	Public Function FetchFirst() As Boolean
		' Counts the cached view, which may be a filtered list from an earlier GetListRssFeedItem
		' call rather than the whole table.
		If DvwRssFeedItem.Count = 0 Then
			' AddNew is not preceded by Clear here, so whatever values the properties hold at this
			' moment are what get inserted.
			GetDefaulValues()
			Return AddNew()
		Else
			' The first row is taken in the order the cached view returns, since neither the
			' default select nor the view applies a sort.
			Return Fetch(CType(DvwRssFeedItem(0)("RssFeedItemID"), Integer))
		End If
	End Function

	''' <summary>
	''' Empty. Clear and FetchFirst call it after resetting values, so defaults set here would apply
	''' on both paths.
	''' </summary>
	Public Sub GetDefaulValues()
	End Sub

	''' <summary>
	''' Assigning Nothing sets Long properties to 0, Boolean properties to False and Date properties
	''' to 01/01/0001 00:00. String properties are set to "", matching what their getters return for
	''' Nothing.
	''' </summary>
	Public Sub Clear()
		RssFeedItemID = Nothing
		RssFeedRootID = Nothing
		Read = Nothing
		title = ""
		link = ""
		description = ""
		author = ""
		category = ""
		comments = ""
		enclosure = ""
		guid = ""
		pubDate = ""
		source = ""
		exists = Nothing
		Keep = Nothing
		CvDate = Nothing
		CVTime = Nothing
		GetDefaulValues()
	End Sub

	Public Sub SaveAll()
	End Sub

	Public Sub ResetList()
		' GetListRssFeedItem already stores its result in GlDataView, so this reloads the
		' unfiltered list and replaces any filtered list cached earlier.
		GlDataView = GetListRssFeedItem("")
	End Sub

	''' <summary>
	''' Loads the unfiltered list on first read and then keeps returning the cached view until
	''' GetListRssFeedItem or ResetList replaces it.
	''' </summary>
	Public Property DvwRssFeedItem() As DataView
		Get
			If GlDataView Is Nothing Then
				GlDataView = GetListRssFeedItem("")
			End If
			Return GlDataView
		End Get
		Set(ByVal Value As DataView)
			' Assignment only shows a message box. The value passed in is discarded, and the cache
			' is left unchanged.
			MsgBox("Unexpected")
		End Set
	End Property

	Dim _noNewguid As Boolean
	Property NoNewGuid() As Boolean
		Get
			Return _noNewguid
		End Get
		Set(ByVal Value As Boolean)
			_noNewguid = Value
		End Set
	End Property

End Class
