' Loads, checks, stores and lists rows of the RssFeed table through OLE DB, holding one record's
' columns in private fields that the properties expose. A caller sets the properties and calls
' AddNew or Update, which both run CheckData first, or calls Fetch to load one record by key;
' ErrorMessage carries the text of the last failure. Each method that builds its own command first
' takes a new SqlConnection through OpenConnection. GetListRssFeed builds the list query, which
' SqlSpecial may replace and which is rewritten by ClsCriteria for non-administrators, and caches
' the result in GlDataView; DvwRssFeed, FetchFirst and GetNewSequence all read that shared cache.
' ImportDataView copies rows from another view into the table, using the NoNewGuid flag so AddNew
' keeps their keys.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports JalsaTor
Public Class ClsRssFeed
    Public XmlFileName As String
	''' <summary>
	''' Cached result of the last GetListRssFeed call. DvwRssFeed fills it on first read, ResetList
	''' and GetNewSequence reload it, and GetNewSequence also sets its Sort to Sequence, which
	''' changes the row order that later readers of DvwRssFeed see.
	''' </summary>
	Private GlDataView As DataView


#Region "Field Definitions	"

	Private _RssFeedID As System.Guid
	Private _Name As String = ""
	Private _Url As String = ""
	Private _Website As String = ""
	Private _Description As String = ""
	Private _GroupID As System.Guid
	Private _NeverClose As Boolean
	Private _PrivateItem As Boolean
	Private _UserID As System.Guid
	Private _Sequence As Long
	Private _RefreshByOpen As Boolean
	Private _Refresh As Boolean
	Private _RefreshSeconds As Long
	Private _LastUpdate As String = ""

	

#End Region
    ''' <summary>
    ''' Replaced by OpenConnection at the start of each method that builds a command, so a
    ''' connection assigned from outside is not kept across those calls.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set to the message of an OleDbException caught by Update, AddNew, Fetch, Delete or
    ''' DeleteAll, or to the length message from CheckData. It is never cleared on success, so it is
    ''' meaningful only after a call has returned False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When not empty, GetListRssFeed uses this text in place of its own Select, but it still
    ''' appends any Criteria and still applies the non-administrator rewrite.
    ''' </summary>
    Private _SqlSpecial As String = ""

    ''' <summary>
    ''' Read by AddNew: True keeps the current RssFeedID as the key of the inserted row, False makes
    ''' AddNew generate a new key.
    ''' </summary>
    Private _noNewguid As Boolean

    ''' <summary>
    ''' Asks ClsGlobal.Query for at most one key. Returns True when a row comes back and False when
    ''' the query throws; with an empty table the function ends without a Return and so yields the
    ''' Boolean default, False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim dvw1 As DataView
            dvw1 = ClsGlobal.Query("Select Top 1 RssFeedID from RssFeed")
            If dvw1.Count > 0 Then Return True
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
	''' Builds the list query, fills a DataSet and caches the first table's view in GlDataView.
	''' Example: Criteria "RssFeed.PrivateItem = False" gives the base Select with the Groups join
	''' followed by " Where RssFeed.PrivateItem = False". Because Criteria is always added after a
	''' literal Where, a SqlSpecial text that already contains a Where cannot be combined with
	''' Criteria. Returns Nothing when the fill yields no table.
	''' </summary>
	Public Function GetListRssFeed(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
		Dim DvwList As DataView
		Dim StrSql As String
		
        DvwList = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            StrSql = "Select  RssFeed.* "
            ' The left join keeps feeds whose GroupID matches no group; for those rows
            ' GroupsGroupName comes back as DBNull.
            StrSql &= ", Groups.GroupName as GroupsGroupName "
            StrSql &= " From  RssFeed "
            StrSql &= " left join  Groups on RssFeed.GroupID = Groups.GroupID "
        Else
            StrSql = SqlSpecial
        End If

        If Criteria <> "" Then
            StrSql &= " Where " & Criteria
        End If

        ' For non-administrators the finished SQL, including the Where added above, is passed to
        ' ClsCriteria with the RssFeed table and the RssFeedID column, and its SqlOutput becomes
        ' the command text.
        If user.Administrator = False Then
            Dim lvCriteria As New ClsCriteria(StrSql)
            lvCriteria.AddWhere("RssFeed", "RssFeedID")
            StrSql = lvCriteria.SqlOutput
        End If
        SqlCommand.CommandText = StrSql
        Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim dSet As New DataSet()
		SqlDataAdapter.Fill(dSet)
		If dSet.Tables.Count > 0  Then
			DvwList = dSet.Tables(0).DefaultView
		End If
		GlDataView =  DvwList
		return DvwList
	End Function
	

	''' <summary>
	''' Takes a new connection from ClsGlobal.GetConnection on every call. Update, AddNew, Delete
	''' and DeleteAll call ExecuteNonQuery on it, which needs an open connection, whereas
	''' DataAdapter.Fill opens a closed connection by itself.
	''' </summary>
	Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
	End Sub

	''' <summary>
	''' Writes every column of the row whose key equals RssFeedID. Returns False with ErrorMessage
	''' set when CheckData rejects a length or the provider throws an OleDbException. A key that
	''' matches no row still gives True, because the affected-row count from ExecuteNonQuery is not
	''' checked.
	''' </summary>
	Public Function Update() As Boolean
		
		If  CheckData() = False Then
			return False
		End If
		
		Try
			Dim sqltxt As String
            Dim sqlcmd As OleDbCommand
            Dim security As New CommonLib.CryptoCore

			'  open connection to database
			OpenConnection()

			' OLE DB binds parameters by position, not by name, so the Add calls below must follow
			' the order of the placeholders in this text, with RssFeedID, used only in the Where,
			' added last.
			sqltxt = "Update RssFeed Set" 
			sqltxt += "[Name] = @Name," 
			sqltxt += "[Url] = @Url," 
			sqltxt += "[Website] = @Website," 
			sqltxt += "[Description] = @Description," 
			sqltxt += "[GroupID] = @GroupID," 
			sqltxt += "[NeverClose] = @NeverClose," 
			sqltxt += "[PrivateItem] = @PrivateItem," 
			sqltxt += "[UserID] = @UserID," 
			sqltxt += "[Sequence] = @Sequence," 
			sqltxt += "[RefreshByOpen] = @RefreshByOpen," 
			sqltxt += "[Refresh] = @Refresh," 
			sqltxt += "[RefreshSeconds] = @RefreshSeconds," 
			sqltxt += "[LastUpdate] = @LastUpdate" 
			sqltxt += " Where [RssFeedID] = @RssFeedID" 

			'  Define the update command for ole db 
			sqlcmd = New OleDbCommand( sqltxt , SqlConnection )        
			
			'  Add parameters to the update function
            sqlcmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
			sqlcmd.Parameters("Name").Size = 50
			' Empty strings are written as DBNull. Fetch leaves a DBNull column at the "" that
			' Clear sets, so an empty value reads back as empty.
			if Name <> "" Then
                sqlcmd.Parameters("Name").Value = Name
			Else
                sqlcmd.Parameters("Name").Value = DBNull.Value
			End If
            sqlcmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
			sqlcmd.Parameters("Url").Size = 250
			if Url <> "" Then
                sqlcmd.Parameters("Url").Value = Url
			Else
                sqlcmd.Parameters("Url").Value = DBNull.Value
			End If
            sqlcmd.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
			sqlcmd.Parameters("Website").Size = 250
			if Website <> "" Then
                sqlcmd.Parameters("Website").Value = Website
			Else
                sqlcmd.Parameters("Website").Value = DBNull.Value
			End If
            sqlcmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
			' Size 0 lets the length be taken from the value, which matches CheckData putting no
			' limit on Description.
			sqlcmd.Parameters("Description").Size = 0
			if Description <> "" Then
                sqlcmd.Parameters("Description").Value = Description
			Else
                sqlcmd.Parameters("Description").Value = DBNull.Value
			End If
            sqlcmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
			sqlcmd.Parameters("GroupID").Value = GroupID
            sqlcmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
			sqlcmd.Parameters("NeverClose").Value = NeverClose
            sqlcmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
			sqlcmd.Parameters("PrivateItem").Value = PrivateItem
            sqlcmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
			sqlcmd.Parameters("UserID").Value = UserID
            ' Sequence and RefreshSeconds are Long properties but are sent as OleDbType.Integer, a
            ' 32-bit type, and Fetch reads them back with Convert.ToInt32.
            sqlcmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
			sqlcmd.Parameters("Sequence").Value = Sequence
            sqlcmd.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
			sqlcmd.Parameters("RefreshByOpen").Value = RefreshByOpen
            sqlcmd.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
			sqlcmd.Parameters("Refresh").Value = Me.Refresh
            sqlcmd.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
			sqlcmd.Parameters("RefreshSeconds").Value = RefreshSeconds
            sqlcmd.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
			sqlcmd.Parameters("LastUpdate").Size = 100
			if LastUpdate <> "" Then
                sqlcmd.Parameters("LastUpdate").Value = LastUpdate
			Else
                sqlcmd.Parameters("LastUpdate").Value = DBNull.Value
			End If
            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
			sqlcmd.Parameters("RssFeedID").Value = RssFeedID				
			

			'  Execute the command 
			sqlcmd.ExecuteNonQuery()
			Return  True

		Catch ex As OleDbException         
			ErrorMessage = ex.Message
			Return  False
		End Try
		
	End Function


	''' <summary>
	''' Inserts the current field values as a new row. CheckData runs first; then Sequence is always
	''' set by GetNewSequence, replacing any value the caller or ImportDataView put there. Returns
	''' False with ErrorMessage set for a rejected length or an OleDbException.
	''' </summary>
	Public Function AddNew() As Boolean
		If  CheckData() = False Then
			Return  false
		End If
		
        Dim security As New CommonLib.CryptoCore
		OpenConnection()
		
        ' GetNewSequence reloads and sorts GlDataView, so this call also refreshes the list seen
        ' through DvwRssFeed; that list does not yet contain the row being inserted.
        Sequence = GetNewSequence

		Dim sqltxt As String
        sqltxt = "Insert Into RssFeed (  [RssFeedID]," 
		sqltxt += "  [Name]," 
		sqltxt += "  [Url]," 
		sqltxt += "  [Website]," 
		sqltxt += "  [Description]," 
		sqltxt += "  [GroupID]," 
		sqltxt += "  [NeverClose]," 
		sqltxt += "  [PrivateItem]," 
		sqltxt += "  [UserID]," 
		sqltxt += "  [Sequence]," 
		sqltxt += "  [RefreshByOpen]," 
		sqltxt += "  [Refresh]," 
		sqltxt += "  [RefreshSeconds]," 
		sqltxt += "  [LastUpdate])"
		sqltxt += "Values ( @RssFeedID ,  @Name ,  @Url ,  @Website ,  @Description ,  @GroupID ,  @NeverClose ,  @PrivateItem ,  @UserID ,  @Sequence ,  @RefreshByOpen ,  @Refresh ,  @RefreshSeconds ,  @LastUpdate )" 

        Dim sqlcmd As OleDbCommand
		sqlcmd = New OleDbCommand( sqltxt , SqlConnection )        
		
        ' RssFeedID is the first column in the Insert, so its parameter has to be added first for
        ' the positional OLE DB binding to line up with the Values list.
        sqlcmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
		If NoNewGuid Then
			sqlcmd.Parameters("RssFeedID").Value = RssFeedID
		    Else
            ' The generated key is also stored in RssFeedID, so after a successful AddNew the same
            ' object can be passed to Update or Delete for the new row.
            Dim x As New Guid
			x = Guid.NewGuid
			sqlcmd.Parameters("RssFeedID").Value = x
            RssFeedID = x
		End If 
		
        sqlcmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
		sqlcmd.Parameters("Name").Size = 50
		if Name <> "" Then
            sqlcmd.Parameters("Name").Value = Name
		Else
            sqlcmd.Parameters("Name").Value = DBNull.Value
		End If 
        sqlcmd.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
		sqlcmd.Parameters("Url").Size = 250
		if Url <> "" Then
            sqlcmd.Parameters("Url").Value = Url
		Else
            sqlcmd.Parameters("Url").Value = DBNull.Value
		End If 
        sqlcmd.Parameters.Add(New OleDbParameter("Website", OleDbType.VarWChar))
		sqlcmd.Parameters("Website").Size = 250
		if Website <> "" Then
            sqlcmd.Parameters("Website").Value = Website
		Else
            sqlcmd.Parameters("Website").Value = DBNull.Value
		End If 
        sqlcmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
		sqlcmd.Parameters("Description").Size = 0
		if Description <> "" Then
            sqlcmd.Parameters("Description").Value = Description
		Else
            sqlcmd.Parameters("Description").Value = DBNull.Value
		End If 
        sqlcmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
		sqlcmd.Parameters("GroupID").Value = GroupID
        sqlcmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))
		sqlcmd.Parameters("NeverClose").Value = NeverClose
        sqlcmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))
		sqlcmd.Parameters("PrivateItem").Value = PrivateItem
        sqlcmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
		sqlcmd.Parameters("UserID").Value = UserID
        sqlcmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
		sqlcmd.Parameters("Sequence").Value = Sequence
        sqlcmd.Parameters.Add(New OleDbParameter("RefreshByOpen", OleDbType.Boolean))
		sqlcmd.Parameters("RefreshByOpen").Value = RefreshByOpen
        sqlcmd.Parameters.Add(New OleDbParameter("Refresh", OleDbType.Boolean))
		sqlcmd.Parameters("Refresh").Value = Me.Refresh
        sqlcmd.Parameters.Add(New OleDbParameter("RefreshSeconds", OleDbType.Integer))
		sqlcmd.Parameters("RefreshSeconds").Value = RefreshSeconds
        sqlcmd.Parameters.Add(New OleDbParameter("LastUpdate", OleDbType.VarWChar))
		sqlcmd.Parameters("LastUpdate").Size = 100
		if LastUpdate <> "" Then
            sqlcmd.Parameters("LastUpdate").Value = LastUpdate
		Else
            sqlcmd.Parameters("LastUpdate").Value = DBNull.Value
		End If 
		
		' Only the execution is guarded; an exception raised while the command was being built
		' reaches the caller.
		Try
            sqlcmd.ExecuteNonQuery()
			Return  True
		Catch ex As OleDbException        
			ErrorMessage = ex.Message
			Return  False
		End Try
		
	End Function

    ''' <summary>
    ''' Loads the row with the given key into the fields. Clear runs first, so columns that are
    ''' DBNull in the row keep their cleared defaults. Returns True only when exactly one row
    ''' matches, False when none matches or an OleDbException is caught; when the fill yields no
    ''' table the function ends without a Return and gives False.
    ''' </summary>
    Public Function Fetch(ByVal RssFeedID As Guid) As Boolean
        Try
            Dim SqlCommand As OleDbCommand

            Clear()

            '  Open the connectio    
            OpenConnection()
            SqlCommand = New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' Clear has just set RssFeedID to Guid.Empty; the requested key is put back so the
            ' object keeps it even when no row is found.
            Me._RssFeedID = RssFeedID

            Dim strSql As String
            strSql = "Select * From RssFeed where 	RssFeedID = @RssFeedID"

            SqlCommand = New OleDbCommand(strSql, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
            SqlCommand.Parameters("RssFeedID").Value = RssFeedID

            Dim SqlDataAdapter As OleDbDataAdapter = New OleDbDataAdapter(SqlCommand)
            Dim dSet As DataSet = New DataSet()

            SqlDataAdapter.Fill(dSet)

            If dSet.Tables.Count > 0 Then
                Dim dvw1 As DataView
                dvw1 = dSet.Tables(0).DefaultView

                If dvw1.Count = 1 Then ' found
                    If IsDBNull(dvw1(0).Item("RssFeedID")) = False Then
                        Dim x As New System.ComponentModel.GuidConverter
                        ' The column value is converted to text by GuidConverter and parsed back
                        ' with New Guid; the GroupID and UserID columns below are read the same
                        ' way.
                        RssFeedID = New Guid(x.ConvertToString(dvw1(0).Item("RssFeedID")))
                    End If

                    If IsDBNull(dvw1(0).Item("Name")) = False Then
                        Me.Name = Convert.ToString(dvw1(0).Item("Name"))
                    End If
                    If IsDBNull(dvw1(0).Item("Url")) = False Then
                        Me.Url = Convert.ToString(dvw1(0).Item("Url"))
                    End If
                    If IsDBNull(dvw1(0).Item("Website")) = False Then
                        Me.Website = Convert.ToString(dvw1(0).Item("Website"))
                    End If
                    If IsDBNull(dvw1(0).Item("Description")) = False Then
                        Me.Description = Convert.ToString(dvw1(0).Item("Description"))
                    End If
                    If IsDBNull(dvw1(0).Item("GroupID")) = False Then
                        Dim x As New System.ComponentModel.GuidConverter
                        Me.GroupID = New Guid(x.ConvertToString(dvw1(0).Item("GroupID")))
                    End If
                    If IsDBNull(dvw1(0).Item("NeverClose")) = False Then
                        Me.NeverClose = Convert.ToBoolean(dvw1(0).Item("NeverClose"))
                    End If
                    If IsDBNull(dvw1(0).Item("PrivateItem")) = False Then
                        Me.PrivateItem = Convert.ToBoolean(dvw1(0).Item("PrivateItem"))
                    End If
                    If IsDBNull(dvw1(0).Item("UserID")) = False Then
                        Dim x As New System.ComponentModel.GuidConverter
                        Me.UserID = New Guid(x.ConvertToString(dvw1(0).Item("UserID")))
                    End If
                    If IsDBNull(dvw1(0).Item("Sequence")) = False Then
                        Me.Sequence = Convert.ToInt32(dvw1(0).Item("Sequence"))
                    End If
                    If IsDBNull(dvw1(0).Item("RefreshByOpen")) = False Then
                        Me.RefreshByOpen = Convert.ToBoolean(dvw1(0).Item("RefreshByOpen"))
                    End If
                    If IsDBNull(dvw1(0).Item("Refresh")) = False Then
                        Me.Refresh = Convert.ToBoolean(dvw1(0).Item("Refresh"))
                    End If
                    If IsDBNull(dvw1(0).Item("RefreshSeconds")) = False Then
                        Me.RefreshSeconds = Convert.ToInt32(dvw1(0).Item("RefreshSeconds"))
                    End If
                    If IsDBNull(dvw1(0).Item("LastUpdate")) = False Then
                        Me.LastUpdate = Convert.ToString(dvw1(0).Item("LastUpdate"))
                    End If

                    Dim security As New CommonLib.CryptoCore

                    Return True
                Else
                    Return False
                End If

            End If

        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function


	''' <summary>
	''' Checks string lengths against the parameter sizes used by Update and AddNew: Name 50, Url
	''' and Website 250, LastUpdate 100. It stops at the first limit exceeded, so a 51-character
	''' Name returns False with the Name message even when Url is also too long. Description is not
	''' checked.
	''' </summary>
	Public Function CheckData() As Boolean
		If  Name.Length > 50 Then
			ErrorMessage = "Name can have maximum 50 characters"
			Return  false
		End If
		If  Url.Length > 250 Then
			ErrorMessage = "Url can have maximum 250 characters"
			Return  false
		End If
		If  Website.Length > 250 Then
			ErrorMessage = "Website can have maximum 250 characters"
			Return  false
		End If
		If  LastUpdate.Length > 100 Then
			ErrorMessage = "LastUpdate can have maximum 100 characters"
			Return  false
		End If
		Return true
	End Function

#Region "Public properties derived from the Database Fields "

	Public Property RssFeedID() As System.Guid
	Get
		Return _RssFeedID
	End Get
	Set (Value As System.Guid)
		_RssFeedID = value
	End Set
	End Property
	Public Property Name() As String
	Get
		' Nothing is turned into "" on read, so CheckData can take Length without a null test and
		' the <> "" tests in Update and AddNew treat Nothing as empty.
		If _Name = Nothing Then
			_Name = ""
		End If
		Return _Name
	End Get
	Set(Value As String)
		_Name = value
	End Set
	End Property

	Public Property Url() As String
	Get
		If _Url = Nothing Then
			_Url = ""
		End If
		Return _Url
	End Get
	Set(Value As String)
		_Url = value
	End Set
	End Property

	Public Property Website() As String
	Get
		If _Website = Nothing Then
			_Website = ""
		End If
		Return _Website
	End Get
	Set(Value As String)
		_Website = value
	End Set
	End Property

	Public Property Description() As String
	Get
		If _Description = Nothing Then
			_Description = ""
		End If
		Return _Description
	End Get
	Set(Value As String)
		_Description = value
	End Set
	End Property

	Public Property GroupID() As System.Guid
	Get
		Return _GroupID
	End Get
	Set (Value As System.Guid)
		_GroupID = value
	End Set
	End Property
	Public Property NeverClose() As Boolean
	Get
		Return _NeverClose
	End Get
	Set (Value As Boolean)
		_NeverClose = value
	End Set
	End Property
	Public Property PrivateItem() As Boolean
	Get
		Return _PrivateItem
	End Get
	Set (Value As Boolean)
		_PrivateItem = value
	End Set
	End Property
	Public Property UserID() As System.Guid
	Get
		Return _UserID
	End Get
	Set (Value As System.Guid)
		_UserID = value
	End Set
	End Property
	Public Property Sequence() As Long
	Get
		Return _Sequence
	End Get
	Set (Value As Long)
		_Sequence = value
	End Set
	End Property
	Public Property RefreshByOpen() As Boolean
	Get
		Return _RefreshByOpen
	End Get
	Set (Value As Boolean)
		_RefreshByOpen = value
	End Set
	End Property
	Public Property Refresh() As Boolean
	Get
		Return _Refresh
	End Get
	Set (Value As Boolean)
		_Refresh = value
	End Set
	End Property
	Public Property RefreshSeconds() As Long
	Get
		Return _RefreshSeconds
	End Get
	Set (Value As Long)
		_RefreshSeconds = value
	End Set
	End Property
	Public Property LastUpdate() As String
	Get
		If _LastUpdate = Nothing Then
			_LastUpdate = ""
		End If
		Return _LastUpdate
	End Get
	Set(Value As String)
		_LastUpdate = value
	End Set
	End Property

#End Region

    Public Function BeforeUpdate() As Boolean
        Dim Succesful As Boolean = True
        Return Succesful
    End Function

	''' <summary>
	''' Removes every row of RssFeed, with no filter for the user or any Criteria. GlDataView is
	''' left as it was, so DvwRssFeed still shows the old rows until ResetList runs.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			' open connection 			
			OpenConnection()

			dim sqltxt as string
			sqltxt = "Delete * From RssFeed "

			' Create the command object
			dim sqlcmd as OleDbCommand
			sqlcmd = New OleDbCommand( sqltxt , SqlConnection )        

			' execute the command object
			sqlcmd.ExecuteNonQuery()
			Return  True
				
		Catch ex As OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function


	''' <summary>
	''' Deletes the row whose key is the current RssFeedID. The fields and GlDataView are left
	''' unchanged, and True is returned even when no row had that key.
	''' </summary>
	Public Function  Delete() As Boolean	
		Try
			' open connection 			
			OpenConnection()

			dim sqltxt as string
			sqltxt = "Delete From RssFeed Where " 
			sqltxt += " RssFeedID = @RssFeedID"

			' Create the command object
			dim sqlcmd as OleDbCommand
			sqlcmd = New OleDbCommand( sqltxt , SqlConnection )        

			'  Add parameter for RssFeedID
            sqlcmd.Parameters.Add(New OleDbParameter("RssFeedID", OleDbType.Guid, 8, "RssFeedID"))
			sqlcmd.Parameters("RssFeedID").Value = RssFeedID


			' execute the command object
			sqlcmd.ExecuteNonQuery()
			Return  True
				
		Catch ex As OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try
	End Function
	

    Private Function GetNewId() As Long
        Dim intId As Long
        ' Any exception from the query or the conversion is swallowed, leaving intId at 0 as the
        ' result.
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            Dim DvwList As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim strSql As String
            strSql = "Select Max(RssFeedID) as MaxID From RssFeed"
            SqlCommand = New OleDbCommand(strSql, SqlConnection)
            Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim dSet As New DataSet()

            SqlDataAdapter.Fill(dSet)
            If dSet.Tables.Count > 0 Then
                DvwList = dSet.Tables(0).DefaultView
                If DvwList.Count = 1 Then
                    intId = Convert.ToInt32(DvwList.Item(0).Item("MaxID"))
                Else
                    intId = 0
                End If
            End If
        Catch
        End Try
        Return intId
    End Function


    ''' <summary>
    ''' Works from the cached list. When it is empty, GetDefaulValues is applied on top of the
    ''' current fields, these are inserted through AddNew, and AddNew's result is returned.
    ''' Otherwise the first row of the view is loaded; which row that is depends on the view's
    ''' order, Sequence once GetNewSequence has sorted it, otherwise the order the query returned.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwRssFeed.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(New Guid(DvwRssFeed.Item(0).Item("RssFeedID").ToString()))
        End If

    End Function

    ''' <summary>
    ''' Sets Sequence and RefreshSeconds to 0 and RefreshByOpen to True. Clear and FetchFirst both
    ''' apply it.
    ''' </summary>
    Public Sub GetDefaulValues()
        Me.Sequence = Convert.ToInt32(0)
        Me.RefreshByOpen = True
        Me.RefreshSeconds = Convert.ToInt32(0)
    End Sub

    Public Sub Clear()
        Me.RssFeedID = Guid.Empty
        Me.Name = ""
        Me.Url = ""
        Me.Website = ""
        Me.Description = ""
        Me.GroupID = Guid.Empty
        Me.NeverClose = False
        Me.PrivateItem = False
        Me.UserID = Guid.Empty
        ' Nothing assigned to a Long becomes 0.
        Me.Sequence = Nothing
        Me.RefreshByOpen = False
        Me.Refresh = False
        Me.RefreshSeconds = Nothing
        Me.LastUpdate = ""

        ' Runs last, so its RefreshByOpen = True overrides the False set above and a cleared
        ' record has RefreshByOpen True.
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Re-runs GetListRssFeed with no Criteria. GetListRssFeed already stores its view in
    ''' GlDataView, so this assignment stores the same object again.
    ''' </summary>
    Public Sub ResetList()
        Me.GlDataView = Me.GetListRssFeed("")
    End Sub
''' <summary>
''' On first read, loads the list with no Criteria, then returns the cached view until ResetList or
''' GetNewSequence reloads it. The setter ignores its value and only shows a message box.
''' </summary>
Public Property DvwRssFeed() As DataView
    Get 
        If Me.GlDataView Is Nothing Then
            Me.GlDataView = Me.GetListRssFeed("")
        End If
        Return Me.GlDataView
    End Get
    Set 
        MsgBox("Unexpected")      
    End Set
End Property

    ''' <summary>
    ''' Reloads the list and returns one more than the largest Sequence in it. Example: sequences 1,
    ''' 4 and 2 sorted ascending end at 4, giving 5; an empty list gives 1. For non-administrators
    ''' the list is the one rewritten by ClsCriteria, so the maximum is taken over the rows that
    ''' list returns. On an exception the message is shown in a message box and the function returns
    ''' the Long default, 0.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                Return 1
            End If
            GlDataView.Sort = "Sequence"
            Dim lastsequence As Long
            lastsequence = Convert.ToInt64(GlDataView.Item(GlDataView.Count - 1).Item("Sequence"))
            lastsequence += 1
            Return lastsequence
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' True when any row has exactly this Name; Nothing is searched as "". The parameter hides the
    ''' Name property inside this method, and the record being edited is not excluded, so an
    ''' existing row's own name counts as a match. If the query throws, the error is swallowed and
    ''' the function returns False by default.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Dim SqlCommand As OleDbCommand
        Try
            OpenConnection()
            SqlCommand = New OleDbCommand
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Dim strSql As String
            strSql = "Select [Name] From RssFeed where Name = @Name"
            SqlCommand = New OleDbCommand(strSql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            If Name Is Nothing Then
                SqlCommand.Parameters("Name").Value = ""
            Else
                SqlCommand.Parameters("Name").Value = Name
            End If
            Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim dSet As New DataSet()

            SqlDataAdapter.Fill(dSet)
            If dSet.Tables(0).Rows().Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Lists each group that at least one feed refers to, once, ordered by GroupName. The inner
    ''' join drops groups that have no feed, and the Group By collapses groups that have several
    ''' feeds. The result is neither cached nor rewritten for non-administrators.
    ''' </summary>
    Public Function GetGroupName() As DataView

        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        Dim DvwList As DataView
        Dim StrSql As String
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        StrSql = " Select Groups.GroupID, GroupName From  Groups  "
        StrSql &= " Inner join  RssFeed  on RssFeed.GroupID = Groups.GroupID "
        StrSql &= " Group by Groups.GroupID, GroupName order by GroupName"
        SqlCommand = New OleDbCommand(StrSql, SqlConnection)
        Dim SqlDataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim dSet As New DataSet()
        SqlDataAdapter.Fill(dSet)
        If dSet.Tables.Count > 0 Then
            DvwList = dSet.Tables(0).DefaultView
        End If
        Return DvwList
    End Function

    ''' <summary>
    ''' Copies rows from Dvw into the table. Each row whose key Fetch does not find is inserted with
    ''' that key; rows whose key already exists are skipped, not updated. Because Fetch has just
    ''' cleared the fields, values from the previous row do not carry over, and columns that are
    ''' missing from Dvw or hold DBNull keep the defaults from Clear. The result of AddNew is not
    ''' checked, so ErrorMessage reflects only the last failure.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' AddNew must keep the imported keys instead of creating new ones. The flag is set back
        ' also when an exception leaves the loop.
        NoNewGuid = True
        Try
        For X As Integer = 0 To Dvw.Count - 1
            ' Every row must carry a readable RssFeedID: the key is parsed before any FieldExist
            ' or DBNull test, and a value New Guid cannot parse throws, which ends the import
            ' after the earlier rows have been inserted.
            Me.RssFeedID = New Guid(Convert.ToString(Dvw(X).Item("RssFeedID")))
            If Fetch(RssFeedID) = False Then
                If FieldExist("RssFeedID", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("RssFeedID")) Then
                        Me.RssFeedID = New Guid(Convert.ToString(Dvw(X).Item("RssFeedID")))
                    End If
                End If
                If FieldExist("Name", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Name")) Then
                        ' These values are assigned as Object and converted implicitly to the
                        ' property type, so a value that does not convert throws and ends the
                        ' import.
                        Me.Name = Dvw(X).Item("Name")
                    End If
                End If
                If FieldExist("Url", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Url")) Then
                        Me.Url = Dvw(X).Item("Url")
                    End If
                End If
                If FieldExist("Website", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Website")) Then
                        Me.Website = Dvw(X).Item("Website")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Description")) Then
                        Me.Description = Dvw(X).Item("Description")
                    End If
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("GroupID")) Then
                        Me.GroupID = New Guid(Convert.ToString(Dvw(X).Item("GroupID")))
                    End If
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("NeverClose")) Then
                        Me.NeverClose = Dvw(X).Item("NeverClose")
                    End If
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("PrivateItem")) Then
                        Me.PrivateItem = Dvw(X).Item("PrivateItem")
                    End If
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("UserID")) Then
                        Me.UserID = New Guid(Convert.ToString(Dvw(X).Item("UserID")))
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Sequence")) Then
                        Me.Sequence = Dvw(X).Item("Sequence")
                    End If
                End If
                If FieldExist("RefreshByOpen", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("RefreshByOpen")) Then
                        Me.RefreshByOpen = Dvw(X).Item("RefreshByOpen")
                    End If
                End If
                If FieldExist("Refresh", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("Refresh")) Then
                        Me.Refresh = Dvw(X).Item("Refresh")
                    End If
                End If
                If FieldExist("RefreshSeconds", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("RefreshSeconds")) Then
                        Me.RefreshSeconds = Dvw(X).Item("RefreshSeconds")
                    End If
                End If
                If FieldExist("LastUpdate", Dvw) Then
                    If Not IsDBNull(Dvw(X).Item("LastUpdate")) Then
                        Me.LastUpdate = Dvw(X).Item("LastUpdate")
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
    ''' Compares names without regard to case through ToUpper, so "rssfeedid" matches a column named
    ''' RssFeedID. It scans the columns of the view's underlying table and returns False only after
    ''' checking all of them.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For cnt As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(cnt).ColumnName.ToUpper Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
