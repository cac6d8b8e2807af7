' Maps one row of the Contacts table onto this class's properties and moves it to and from the
' database through OLE DB commands. Fetch loads a row by its ContactID. AddNew inserts the current
' property values, Update writes them over the row with the same ContactID, and Delete removes it.
' AddNew and Update first pass CheckData, which rejects strings longer than the sizes their
' parameters declare. GetListContacts builds a DataView of contacts joined to their view title and
' group name and caches it in GlDataView, which DvwContacts, FetchFirst and GetNewSequence reuse;
' every database method calls OpenConnection first, and failures come back as False with the text
' in ErrorMessage.
Imports Crm.ClsGlobal
Imports System.data.OleDb
Public Class ClsContacts
Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list loaded by GetListContacts; DvwContacts fills it lazily, and ResetList
    ''' and GetNewSequence reload it.
    ''' </summary>
    Private GlDataView As DataView
#Region " Base Class Properties"
	''' <summary>
	''' Backing fields for one Contacts row; Clear resets them all and Fetch then overwrites only
	''' the columns that are not NULL.
	''' </summary>
	Private _ContactID As System.Guid
	Private _Name As String=""
	Private _Description As String=""
	Private _CloudWebSite As String=""
	Private _ViewWebCloud As Int64
	Private _Startpage As String=""
    Private _GroupId As System.Guid
    Private _GuidSender As System.Guid
    Private _GuidReceiver As System.Guid
    Private _Sequence As Int64
    Private _ExcludeCloudWebsite As Boolean
#End Region

#Region " Public Properties other variables"
	''' <summary>
	''' OpenConnection overwrites this before every database call, so the instance created here is
	''' replaced the first time any query runs.
	''' </summary>
	Public sqlconnection As New system.data.OleDb.OleDbConnection
	''' <summary>
	''' Set by failing database methods and by CheckData but never cleared on success, so it only
	''' describes the latest failure when read right after a False return.
	''' </summary>
	Public ErrorMessage As String
    Public TheConnectionString As String
#End Region
    ''' <summary>
    ''' When non-empty, GetListContacts uses this text in place of its built-in join query and still
    ''' appends any criteria after " Where ".
    ''' </summary>
    Private _SqlSpecial As String = ""
    Private _noNewguid As Boolean
#Region "AllRoutines"

    ''' <summary>
    ''' True when the one-row probe returns a row; any exception is swallowed and reported as False,
    ''' so a failing query looks the same as an empty table.
    ''' </summary>
    Function HasItems() As Boolean
        Try
            Dim dvwTemp As DataView = Query("Select Top 1 ContactID from Contacts")
            If dvwTemp.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    Property SqlSpecial() As String

        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
#Region "Methods needed for Lists"
    ''' <summary>
    ''' Criteria is raw SQL placed after WHERE and runs against the joined query, so columns present
    ''' in more than one table, such as GroupId, must be qualified, e.g. "Contacts.GroupId = ...".
    ''' </summary>
    Public Function GetListContacts(Optional ByVal Criteria As String = "") As DataView
        Dim SqlCommand As New OleDbCommand
        Dim dvwTemp As DataView = Nothing
        Dim dtsTemp As DataSet
        Dim dtaTemp As OleDbDataAdapter
        Dim SqlQuery As String
        OpenConnection()

        SqlCommand.Connection = sqlconnection
        SqlCommand.CommandType = CommandType.Text
        ' The parentheses around the first join are the form Access SQL needs when two joins are
        ' chained.
        If SqlSpecial = "" Then
            sqlQuery = "Select  Contacts.* "
            sqlquery += ", ContactView.TitleView as ContactViewTitleView "
            sqlquery += ", Groups.GroupName as GroupsGroupName "
            sqlquery += " From ( Contacts "
            ' Left joins keep contacts with no matching ContactView number or group, leaving
            ' ContactViewTitleView or GroupsGroupName NULL for them.
            sqlquery += " left join  ContactView on Contacts.ViewWebCloud = ContactView.Number "
            sqlquery += ") "
            sqlquery += " left join  Groups on Contacts.GroupId = Groups.GroupID "
        Else
            sqlquery = SqlSpecial
        End If
        If Criteria <> "" Then
            sqlQuery += " Where " & Criteria
        End If
        SqlCommand.CommandText = sqlQuery
        dtaTemp = New OleDbDataAdapter(SqlCommand)
        dtsTemp = New DataSet
        dtaTemp.Fill(dtsTemp)
        ' If the fill produced no table, dvwTemp stays Nothing, and that Nothing is cached and
        ' returned.
        If dtsTemp.Tables.Count > 0 Then
            dvwTemp = dtsTemp.Tables(0).DefaultView
        End If
        ' Because the result is cached here, DvwContacts and FetchFirst see the filtered list from
        ' the latest call, not necessarily the whole table.
        GlDataview = dvwTemp
        Return dvwTemp
    End Function
#End Region

    ''' <summary>
    ''' Every database method calls this before building its command, so each command runs on
    ''' whatever GetConnection returns at that moment.
    ''' </summary>
    Private Sub OpenConnection()
        sqlConnection = ClsGlobal.GetConnection
    End Sub
    ''' <summary>
    ''' Writes the current properties over the row keyed by ContactID; returns False with
    ''' ErrorMessage set when CheckData fails or an OleDbException is raised, while other exception
    ''' types propagate.
    ''' </summary>
    Public Function Update() As Boolean
        Dim SqlQuery As String
        Dim sqlDatacommand As OleDbCommand
        If CheckData() = False Then Return False
        Try
            Dim CCore As New CommonLib.CryptoCore
            OpenConnection()
            SqlQuery = "Update Contacts Set"
            SqlQuery = SqlQuery & "[Name] = @Name,"
            SqlQuery = SqlQuery & "[Description] = @Description,"
            SqlQuery = SqlQuery & "[CloudWebSite] = @CloudWebSite,"
            SqlQuery = SqlQuery & "[ViewWebCloud] = @ViewWebCloud,"
            SqlQuery = SqlQuery & "[Startpage] = @Startpage,"
            SqlQuery = SqlQuery & "[GroupId] = @GroupId,"
            SqlQuery = SqlQuery & "[GuidSender] = @GuidSender,"
            SqlQuery = SqlQuery & "[GuidReceiver] = @GuidReceiver,"
            SqlQuery = SqlQuery & "[Sequence] = @Sequence,"
            SqlQuery = SqlQuery & "[ExcludeCloudWebsite] = @ExcludeCloudWebsite"

            ' OleDb binds parameters by position, not by their @names, so the Add calls below must
            ' follow the placeholder order in this text, with ContactID added last to match the
            ' Where clause.
            SqlQuery = SqlQuery & " Where [ContactID] = @ContactID"
            sqlDatacommand = new OleDbCommand(SqlQuery, sqlconnection)
			
			' Empty strings are sent as DBNull, so a blank field is stored as NULL; Fetch skips
			' NULL columns after Clear has set them to "", so the round trip gives "" again.
			sqlDatacommand.Parameters.add(New OleDbParameter("Name",OleDbType.VarWChar)) 
			sqlDatacommand.Parameters("Name").size=100
            If Name <> "" Then
                sqlDatacommand.Parameters("Name").Value = Name
            Else
                sqlDatacommand.Parameters("Name").Value = DBNull.Value
            End If
			sqlDatacommand.Parameters.add(New OleDbParameter("Description",OleDbType.VarWChar)) 
			' A size of 0 sets no fixed length for Description, matching CheckData, which imposes
			' no limit on it.
			sqlDatacommand.Parameters("Description").size=0
            If Description <> "" Then
                sqlDatacommand.Parameters("Description").Value = Description
            Else
                sqlDatacommand.Parameters("Description").Value = DBNull.Value
            End If
			sqlDatacommand.Parameters.add(New OleDbParameter("CloudWebSite",OleDbType.VarWChar)) 
			sqlDatacommand.Parameters("CloudWebSite").size=250
            If CloudWebSite <> "" Then
                sqlDatacommand.Parameters("CloudWebSite").Value = CloudWebSite
            Else
                sqlDatacommand.Parameters("CloudWebSite").Value = DBNull.Value
            End If
			sqlDatacommand.Parameters.add(New OleDbParameter("ViewWebCloud",OleDbType.Integer)) 
			sqlDatacommand.Parameters("ViewWebCloud").Value = ViewWebCloud
			sqlDatacommand.Parameters.add(New OleDbParameter("Startpage",OleDbType.VarWChar)) 
			sqlDatacommand.Parameters("Startpage").size=250
            If Startpage <> "" Then
                sqlDatacommand.Parameters("Startpage").Value = Startpage
            Else
                sqlDatacommand.Parameters("Startpage").Value = DBNull.Value
            End If
            ' Guid, integer and Boolean values have no NULL mapping: an unset Guid is written as
            ' Guid.Empty, and ViewWebCloud and Sequence as 0.
            sqlDatacommand.Parameters.add(New OleDbParameter("GroupId", OleDbType.Guid, 8, "GroupId"))
            sqlDatacommand.Parameters("GroupId").Value = GroupId
            sqlDatacommand.Parameters.add(New OleDbParameter("GuidSender", OleDbType.Guid, 8, "GuidSender"))
            sqlDatacommand.Parameters("GuidSender").Value = GuidSender
            sqlDatacommand.Parameters.add(New OleDbParameter("GuidReceiver", OleDbType.Guid, 8, "GuidReceiver"))
            sqlDatacommand.Parameters("GuidReceiver").Value = GuidReceiver
            sqlDatacommand.Parameters.add(New OleDbParameter("Sequence", OleDbType.Integer))
            sqlDatacommand.Parameters("Sequence").Value = Sequence
            sqlDatacommand.Parameters.add(New OleDbParameter("ExcludeCloudWebsite", OleDbType.Boolean))
            sqlDatacommand.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite

			sqlDatacommand.Parameters.add(New OleDbParameter("ContactID",OleDbType.Guid,8,"ContactID")) 
			sqlDatacommand.Parameters("ContactID").Value = ContactID
			' Success means only that no OleDbException was raised; the affected-row count is
			' ignored, so updating a ContactID that has no row still returns True.
			sqlDatacommand.ExecuteNonQuery()
            Return True
        Catch SqlError As OleDbException
            ErrorMessage = SqlError.Message
            Return False
        End Try
    End Function
    Public Function AddNew() As Boolean
        Dim SqlQuery As String
		Dim sqlDatacommand As OleDbCommand
        If CheckData() = False Then Return False
        Dim CCore As New CommonLib.CryptoCore
        OpenConnection()
        ' Any Sequence the caller set is replaced with one more than the highest stored Sequence,
        ' so the new row sorts last.
        Sequence = GetNewSequence()

        SqlQuery = "Insert Into Contacts ("
        SqlQuery += "  [ContactID]"
        SqlQuery += ",  [Name]"
        SqlQuery += ",  [Description]"
        SqlQuery += ",  [CloudWebSite]"
        SqlQuery += ",  [ViewWebCloud]"
        SqlQuery += ",  [Startpage]"
        SqlQuery += ",  [GroupId]"
        SqlQuery += ",  [GuidSender]"
        SqlQuery += ",  [GuidReceiver]"
        SqlQuery += ",  [Sequence]"
        SqlQuery += ",  [ExcludeCloudWebsite])"

        ' The values list follows the same order as the column list and the Add calls below,
        ' because OleDb binds by position.
        SqlQuery = SqlQuery & "Values ( @ContactID ,  @Name ,  @Description ,  @CloudWebSite ,  @ViewWebCloud ,  @Startpage ,  @GroupId ,  @GuidSender ,  @GuidReceiver ,  @Sequence ,  @ExcludeCloudWebsite )"

        sqlDatacommand = New OleDbCommand(SqlQuery, sqlconnection)
        sqlDatacommand.Parameters.Add(New OleDbParameter("ContactID", OleDbType.Guid, 8, "ContactID"))
        ' With NoNewGuid the caller's ContactID is inserted as is; otherwise a fresh Guid is
        ' generated and written back to ContactID, so later Update, Delete or Fetch calls on this
        ' instance target the new row.
        If NoNewGuid = True Then
            SqlDataCommand.Parameters("ContactID").Value = ContactID
        Else
            Dim myguid As Guid = guid.NewGuid
            SqlDataCommand.Parameters("ContactID").Value = myguid
            ' The new key is stored before the insert runs, so it stays in ContactID even if
            ' ExecuteNonQuery fails.
            ContactID = myguid
        End If
        sqlDatacommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        sqlDatacommand.Parameters("Name").Size = 100
        If Name <> "" Then
            SqlDataCommand.Parameters("Name").Value = Name
        Else
            SqlDataCommand.Parameters("Name").Value = DBNull.Value
        End If
        sqlDatacommand.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        sqlDatacommand.Parameters("Description").Size = 0
        If Description <> "" Then
            SqlDataCommand.Parameters("Description").Value = Description
        Else
            SqlDataCommand.Parameters("Description").Value = DBNull.Value
        End If
        sqlDatacommand.Parameters.Add(New OleDbParameter("CloudWebSite", OleDbType.VarWChar))
        sqlDatacommand.Parameters("CloudWebSite").Size = 250
        If CloudWebSite <> "" Then
            SqlDataCommand.Parameters("CloudWebSite").Value = CloudWebSite
        Else
            SqlDataCommand.Parameters("CloudWebSite").Value = DBNull.Value
        End If
        sqlDatacommand.Parameters.Add(New OleDbParameter("ViewWebCloud", OleDbType.Integer))
        SqlDataCommand.Parameters("ViewWebCloud").Value = ViewWebCloud
        sqlDatacommand.Parameters.Add(New OleDbParameter("Startpage", OleDbType.VarWChar))
        sqlDatacommand.Parameters("Startpage").Size = 250
        If Startpage <> "" Then
            SqlDataCommand.Parameters("Startpage").Value = Startpage
        Else
            SqlDataCommand.Parameters("Startpage").Value = DBNull.Value
        End If
        sqlDatacommand.Parameters.Add(New OleDbParameter("GroupId", OleDbType.Guid, 8, "GroupId"))
        SqlDataCommand.Parameters("GroupId").Value = GroupId
        sqlDatacommand.Parameters.Add(New OleDbParameter("GuidSender", OleDbType.Guid, 8, "GuidSender"))
        SqlDataCommand.Parameters("GuidSender").Value = GuidSender
        sqlDatacommand.Parameters.Add(New OleDbParameter("GuidReceiver", OleDbType.Guid, 8, "GuidReceiver"))
        SqlDataCommand.Parameters("GuidReceiver").Value = GuidReceiver
        sqlDatacommand.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        SqlDataCommand.Parameters("Sequence").Value = Sequence
        sqlDatacommand.Parameters.Add(New OleDbParameter("ExcludeCloudWebsite", OleDbType.Boolean))
        SqlDataCommand.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite


		' Only the execute is guarded here; GetNewSequence handles its own errors, and exceptions
		' that are not OleDbException propagate.
		Try
			sqlDatacommand.ExecuteNonQuery()
			Return True
			Catch SqlError As OleDbException
            Dim Myerror As String = SqlError.Message
			ErrorMessage = SqlError.Message
			Return False
		End Try
    End Function


    ''' <summary>
    ''' Loads the row with the given key into the properties; returns True only when exactly one row
    ''' matches.
    ''' </summary>
    Public Function Fetch(ByVal ContactID As Guid) As Boolean
        Try
            ' Clearing first means a column that is NULL in the database leaves its Clear default
            ' ("", 0, Guid.Empty or False) rather than a value from the previously loaded record.
            Clear()
			OpenConnection()
			Dim dvwTemp As DataView
			Dim SqlCommand As New OleDbCommand
			Dim dtsTemp As DataSet
			SqlCommand.Connection = sqlconnection
			SqlCommand.CommandType = CommandType.Text
			' The key is stored before the query, so after a miss the object is blank except for
			' the requested ContactID.
			_ContactID=ContactID
			dim strquery as string = "Select * From Contacts where 	ContactID = @ContactID"
            sqlCommand = New OleDbCommand(strQuery, sqlconnection)
			sqlCommand.Parameters.add(New OleDbParameter("ContactID",OleDbType.Guid,8,"ContactID"))
			sqlCommand.Parameters("ContactID").Value = ContactID
			Dim dtaTemp As New OleDbDataAdapter(SqlCommand)
			dtsTemp = New DataSet
			dtaTemp.Fill(dtsTemp)
            If dtsTemp.Tables.Count > 0 Then
                dvwTemp = dtsTemp.Tables(0).DefaultView
                ' Zero rows returns False, and so does more than one.
                If dvwTemp.Count = 1 Then
                    If Not IsDBNull(dvwTemp(0).Item("ContactID")) Then
						Dim getdata2 As New ComponentModel.GuidConverter()
						' GUID columns are turned into text with GuidConverter and parsed back
						' with New Guid to get a Guid whatever object the provider returned.
						ContactID = New Guid(getdata2.ConvertToString(dvwTemp(0).Item("ContactID")))
					End If
                    If Not IsDBNull(dvwTemp(0).Item("Name")) Then
                        Name = Convert.ToString(dvwTemp(0).Item("Name"))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("Description")) Then
                        Description = Convert.ToString(dvwTemp(0).Item("Description"))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("CloudWebSite")) Then
                        CloudWebSite = Convert.ToString(dvwTemp(0).Item("CloudWebSite"))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("ViewWebCloud")) Then
                        ViewWebCloud = Convert.ToInt32(dvwTemp(0).Item("ViewWebCloud"))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("Startpage")) Then
                        Startpage = Convert.ToString(dvwTemp(0).Item("Startpage"))
                    End If

                    If Not IsDBNull(dvwTemp(0).Item("GroupId")) Then
                        Dim getdata2 As New ComponentModel.GuidConverter()
                        GroupId = new guid(getdata2.ConvertToString(dvwTemp(0).Item("GroupId")))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("GuidSender")) Then
                        Dim getdata2 As New ComponentModel.GuidConverter()
                        GuidSender = New Guid(getdata2.ConvertToString(dvwTemp(0).Item("GuidSender")))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("GuidReceiver")) Then
                        Dim getdata2 As New ComponentModel.GuidConverter()
                        GuidReceiver = New Guid(getdata2.ConvertToString(dvwTemp(0).Item("GuidReceiver")))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt32(dvwTemp(0).Item("Sequence"))
                    End If
                    If Not IsDBNull(dvwTemp(0).Item("ExcludeCloudWebsite")) Then
                        ExcludeCloudWebsite = Convert.ToBoolean(dvwTemp(0).Item("ExcludeCloudWebsite"))
                    End If
                    Dim CCore as new CommonLib.CryptoCore

                    Return True
                Else
                    Return False
                End If
            End If
        catch SqlError As OleDbException
            ErrorMessage = SqlError.Message
            Return False
		End Try
    End Function
#Region " Data Object Property Overrides"
    ''' <summary>
    ''' The limits match the parameter sizes Update and AddNew declare (100, 250, 250). Checks run
    ''' in this order and report only the first failure: a 120-character Name together with a
    ''' 300-character Startpage reports only the Name message. Len of an empty string is 0, so unset
    ''' fields pass.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Len(Name) > 100 Then
            ErrorMessage = "Name can have maximum 100 characters"
            Return False
        End If
        If Len(CloudWebSite) > 250 Then
            ErrorMessage = "CloudWebSite can have maximum 250 characters"
            Return False
        End If
        If Len(Startpage) > 250 Then
            ErrorMessage = "Startpage can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
	Public Property ContactID() As System.Guid
		Get
			Return _ContactID
		End Get
		Set(ByVal Value As System.Guid)
			_ContactID = Value
		End Set
	End Property
	Public Property Name() As String 
		Get
			' VB compares Nothing and "" as equal, so this also reassigns "" to an empty field;
			' either way the getter never returns Nothing.
			If _Name=Nothing Then _Name= ""
			Return _Name
		End Get
		Set(ByVal Value As String)
			_Name = Value
		End Set
	End Property
	Public Property Description() As String 
		Get
			If _Description=Nothing Then _Description= ""
			Return _Description
		End Get
		Set(ByVal Value As String)
			_Description = Value
		End Set
	End Property
	Public Property CloudWebSite() As String 
		Get
			If _CloudWebSite=Nothing Then _CloudWebSite= ""
			Return _CloudWebSite
		End Get
		Set(ByVal Value As String)
			_CloudWebSite = Value
		End Set
	End Property
	''' <summary>
	''' Matched against ContactView.Number in the GetListContacts join; Fetch reads it back through
	''' Convert.ToInt32.
	''' </summary>
	Public Property ViewWebCloud() As Int64 
		Get
			Return _ViewWebCloud
		End Get
		Set(ByVal Value As Int64)
			_ViewWebCloud = Value
		End Set
	End Property
	Public Property Startpage() As String 
		Get
			If _Startpage=Nothing Then _Startpage= ""
			Return _Startpage
		End Get
		Set(ByVal Value As String)
			_Startpage = Value
		End Set
	End Property
    Public Property GroupId() As System.Guid
        Get
            Return _GroupId
        End Get
        Set(ByVal Value As System.Guid)
            _GroupId = Value
        End Set
    End Property
    Public Property GuidSender() As System.Guid
        Get
            Return _GuidSender
        End Get
        Set(ByVal Value As System.Guid)
            _GuidSender = Value
        End Set
    End Property
    Public Property GuidReceiver() As System.Guid
        Get
            Return _GuidReceiver
        End Get
        Set(ByVal Value As System.Guid)
            _GuidReceiver = Value
        End Set
    End Property
    Public Property Sequence() As Int64
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Int64)
            _Sequence = Value
        End Set
    End Property
    Public Property ExcludeCloudWebsite() As Boolean
        Get
            Return _ExcludeCloudWebsite
        End Get
        Set(ByVal Value As Boolean)
            _ExcludeCloudWebsite = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Return True
    End Function
#End Region

#Region " Unchanged Data Object Method Overrides"
	''' <summary>
	''' Removes every row with no condition; GlDataView is not refreshed, so ResetList is needed
	''' before DvwContacts reflects the empty table.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Dim SqlQuery As String
		Dim sqlDatacommand As OleDbCommand
		Try
			OpenConnection()
			sqlQuery = "Delete * From Contacts "
			sqlDatacommand = new OleDbCommand(SqlQuery, sqlconnection)
			sqlDatacommand.ExecuteNonQuery()
			Return True
			Catch SqlError As OleDbException
			ErrorMessage = SqlError.Message
			Return False
		End Try
    End Function
    ''' <summary>
    ''' Deletes by the current ContactID property, so Fetch or set ContactID first; returns True
    ''' even when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim SqlQuery As String
        Dim SqlDataCommand As OleDbCommand
        Try
            OpenConnection()
            SqlQuery = "Delete From Contacts Where "
            SqlQuery = SqlQuery & " ContactID = @ContactID"
            sqlDatacommand = new OleDbCommand(SqlQuery, sqlconnection)
			sqlDatacommand.Parameters.add(New OleDbParameter("ContactID",OleDbType.Guid,8,"ContactID")) 
			sqlDatacommand.Parameters("ContactID").Value = ContactID
            SqlDataCommand.ExecuteNonQuery()
            Return True
        Catch SqlError As OleDbException
            ErrorMessage = SqlError.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' On an empty table MAX yields one NULL row, Convert.ToInt32 throws on DBNull, the empty Catch
    ''' swallows it, and the function returns its default 0.
    ''' </summary>
    Private Function GetNewId() As Int64
        Dim dvwTemp As DataView
        Dim SqlCommand As New OleDbCommand
        Dim dtsTemp As DataSet

        Try
            OpenConnection()
            SqlCommand.Connection = sqlconnection
            SqlCommand.CommandType = CommandType.Text
            Dim strquery As String = "Select Max(ContactID) as MaxID From Contacts"
            SqlCommand = New oleDbcommand(strquery, sqlconnection)
            Dim dtaTemp As New OleDbDataAdapter(SqlCommand)
            dtsTemp = New DataSet
            dtaTemp.Fill(dtsTemp)
            If dtsTemp.Tables.Count > 0 Then
                dvwTemp = dtsTemp.Tables(0).DefaultView
                If dvwTemp.Count = 1 Then
                    Return Convert.ToInt32(dvwTemp(0).Item("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Loads the first row of the cached list, or inserts a new row when that list is empty, so a
    ''' True return means the object holds a stored contact.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        ' DvwContacts may hold a filtered list from an earlier GetListContacts call, so an empty
        ' filter result also triggers the insert.
        If DvwContacts.Count = 0 Then
            ' Only ViewWebCloud and Sequence are reset here; the other properties keep their
            ' current values and are inserted as they stand.
            GetDefaulValues()
            Return Addnew()
        Else
            ' The key is read as text and parsed into a Guid before calling Fetch.
            Return Fetch(New Guid(Convert.ToString(DvwContacts(0).Item("ContactID"))))
        End If
    End Function
    ''' <summary>
    ''' Defaults for a new record; Clear calls this last, so these values override its own resets.
    ''' </summary>
    Public Sub GetDefaulValues()
        ViewWebCloud = Convert.ToInt32(0)
        Sequence = Convert.ToInt32(0)
    End Sub
    Public Sub Clear()
		ContactID = system.guid.empty
		Name = ""
		Description = ""
		CloudWebSite = ""
		ViewWebCloud = 0
		Startpage = ""
        GroupId = system.guid.empty
        GuidSender = system.guid.empty
        GuidReceiver = system.guid.empty
        Sequence = 0
        ExcludeCloudWebsite = False
		GetDefaulValues()
    End Sub
    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Reloads with no criteria, but a non-empty SqlSpecial still replaces the base query.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = Me.GetListContacts("")
    End Sub
    ''' <summary>
    ''' Loads the list on first read; after that it returns whatever GetListContacts, ResetList or
    ''' GetNewSequence cached most recently.
    ''' </summary>
    Public Property DvwContacts() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = Me.GetListContacts("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning never changes the cache; it only shows a message box.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Returns one more than the largest stored Sequence, or 1 for an empty list: with stored
    ''' values 3, 7 and 5, the view sorted on Sequence ends with 7, so 8 is returned.
    ''' </summary>
    Private Function GetNewSequence() As Int64
        Try
            ' Reloading first makes the maximum include rows added since the cache was filled, and
            ' leaves DvwContacts holding this freshly loaded list.
            Me.ResetList()
            OpenConnection()

            If GlDataView.Count = 0 Then
                Return 1
            End If
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1).Item("Sequence"))
            GetNewSequence = GetNewSequence + 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists each group that has at least one contact, once, ordered by GroupName: the inner join
    ''' drops groups without contacts and Group by merges the repeats produced by several contacts
    ''' in one group. The result is not cached in GlDataView.
    ''' </summary>
    Public Function GetGroupName() As DataView
        OpenConnection()
        Dim dvwTemp As DataView
        Dim SqlCommand As New OleDbCommand
        Dim table As New Hashtable()
        Dim dtsTemp As DataSet
        SqlCommand.Connection = sqlconnection
        SqlCommand.CommandType = CommandType.Text
        Dim strquery As String = " Select Groups.GroupID, GroupName From  Groups  "
        strquery += " Inner join  Contacts  on Contacts.GroupID = Groups.GroupID "
        strquery += " Group by Groups.GroupID, GroupName order by GroupName"
        SqlCommand = New oleDbcommand(strquery, sqlconnection)
        Dim dtaTemp As New OleDbDataAdapter(SqlCommand)
        dtsTemp = New DataSet
        dtaTemp.Fill(dtsTemp)
        If dtsTemp.Tables.Count > 0 Then
            dvwTemp = dtsTemp.Tables(0).DefaultView
        End If
        Return dvwTemp
    End Function
    ''' <summary>
    ''' Read only by AddNew: True keeps the caller's ContactID for the insert, and False, the
    ''' initial value, makes AddNew generate a new one.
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
#End Region
End Class
