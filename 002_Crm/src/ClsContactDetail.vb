''' <summary>
''' Maps one row of the ContactDetail table to an in-memory object and reads and writes it through
''' OleDb commands on a connection that each data method fetches again from ClsGlobal. Fetch and
''' Clear load or reset the fields. CheckData guards AddNew and Update, which turn empty strings
''' into database nulls. A cached DataView, filled lazily by the list query, serves FetchFirst and
''' the computation of the next Sequence value. Failures usually surface as a False return with the
''' provider message left in ErrorMessage, so callers should read ErrorMessage after any False
''' result.
''' </summary>
Public Class ClsContactDetail
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list shared by GetListContactDetail, ResetList, DvwContactDetail and GetNewSequence;
    ''' whichever of them runs last decides its rows and sort order.
    ''' </summary>
    Private GlDataView As DataView
    '-- Fields 
    Private _ContactDetailID As System.Guid
    Private _Name As String = ""
    Private _DetailUrl As String = ""
    Private _DetailType As Long
    Private _Description As String = ""
    Private _ContactID As System.Guid
    Private _Sequence As Long
    Private _GroupName As String = ""
    Private _ExcludeCloudWebsite As Boolean
    Private _ImageUrl As String = ""
    '-- Variables
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Holds the provider message or validation text from the most recent failing call; it is never
    ''' cleared on success, so it is meaningful only right after a False return.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' When non-empty, GetListContactDetail uses this text as its whole base query instead of the
    ''' default join.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Backing field for NoNewGuid, which AddNew reads to decide whether to keep the current
    ''' ContactDetailID.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Function HasItems() As Boolean
        Try
            Dim DvwHas As DataView
            ' Asks only for one row, so the answer costs the same whatever the table size.
            DvwHas = ClsGlobal.Query("Select Top 1 ContactDetailID from ContactDetail")
            If DvwHas.Count > 0 Then
                Return True
            End If
        Catch
            ' Any error during the query is reported as False rather than thrown; when no row
            ' comes back the function reaches its end and returns the Boolean default False.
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
    ''' Criteria is raw SQL text appended after a Where keyword, e.g. "ContactID = '...'" gives "...
    ''' From ContactDetail left join ... Where ContactID = '...'"; an empty Criteria returns every
    ''' row.
    ''' </summary>
    Public Function GetListContactDetail(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim objCmd As New OleDb.OleDbCommand
        Dim strSQL As String
        Dim ObjDst As DataSet
        Dim objAdp As OleDb.OleDbDataAdapter
        Dim dvw As DataView = Nothing
        '-- Pass the connection to the select command object

        objCmd.Connection = SqlConnection

        '-- Specify the command type as "Text"
        objCmd.CommandType = CommandType.Text

        ' The default query adds the link type text as ContactLinkTypeLinkType; the left join
        ' keeps details whose DetailType has no matching ContactLinkType row, with that column
        ' null.
        If SqlSpecial = "" Then
            strSQL = "Select  ContactDetail.* "
            strSQL += ", ContactLinkType.LinkType as ContactLinkTypeLinkType "
            strSQL += " From  ContactDetail "
            strSQL += " left join  ContactLinkType on ContactDetail.DetailType = ContactLinkType.ContactLinkTypeID "
        Else
            strSQL = SqlSpecial
        End If
        '-- Specify the select query
        If Criteria <> "" Then
            ' The same Where is appended to SqlSpecial, so a custom query must be written to
            ' accept a trailing Where clause.
            strSQL = strSQL & " Where " & Criteria
        End If
        '
        objCmd.CommandText = strSQL
        objAdp = New OleDb.OleDbDataAdapter(objCmd)

        ObjDst = New DataSet()
        objAdp.Fill(ObjDst)

        If ObjDst.Tables.Count > 0 Then
            ' If the adapter produced no table, dvw stays Nothing and both the cache and the
            ' return value become Nothing.
            dvw = ObjDst.Tables(0).DefaultView
        End If
        ' Storing the result here means a filtered call also replaces the cached list that
        ' DvwContactDetail and FetchFirst later read.
        GlDataView = dvw
        GetListContactDetail = dvw

    End Function
    Private Sub OpenConnection()
        ' Replaces the connection object on every call, so commands always use whatever ClsGlobal
        ' currently hands out.
        SqlConnection = ClsGlobal.GetConnection
    End Sub
    Public Function Update() As Boolean

        ' Validation runs before any connection work; a too-long field returns False with
        ' ErrorMessage set and nothing is sent.
        If CheckData() = False Then Return False

        Try
            Dim crypt As CommonLib.CryptoCore = New CommonLib.CryptoCore
            OpenConnection()

            Dim strSQL As String, objCmd As OleDb.OleDbCommand
            strSQL = "Update ContactDetail Set"

            strSQL = strSQL & "[Name] = @Name,"
            strSQL = strSQL & "[DetailUrl] = @DetailUrl,"
            strSQL = strSQL & "[DetailType] = @DetailType,"
            strSQL = strSQL & "[Description] = @Description,"
            strSQL = strSQL & "[ContactID] = @ContactID,"
            strSQL = strSQL & "[Sequence] = @Sequence,"
            strSQL = strSQL & "[GroupName] = @GroupName,"
            strSQL = strSQL & "[ExcludeCloudWebsite] = @ExcludeCloudWebsite,"
            strSQL = strSQL & "[ImageUrl] = @ImageUrl"

            strSQL = strSQL & " Where [ContactDetailID] = @ContactDetailID"
            ' OleDb binds parameters by position, not by name, so the Add calls below must stay in
            ' the same order as the placeholders: the nine Set columns first, then ContactDetailID
            ' for the Where.
            objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)

            objCmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
            objCmd.Parameters("Name").Size = 50
            If Name <> "" Then
                objCmd.Parameters("Name").Value = Name
            Else
                ' An empty string is stored as a database null, and the property getters turn a
                ' null read back by Fetch into "" again.
                objCmd.Parameters("Name").Value = DBNull.Value
            End If

            objCmd.Parameters.Add(New OleDb.OleDbParameter("DetailUrl", OleDb.OleDbType.VarWChar))
            objCmd.Parameters("DetailUrl").Size = 250
            If DetailUrl <> "" Then
                objCmd.Parameters("DetailUrl").Value = DetailUrl
            Else
                objCmd.Parameters("DetailUrl").Value = DBNull.Value
            End If

            objCmd.Parameters.Add(New OleDb.OleDbParameter("DetailType", OleDb.OleDbType.Integer))
            objCmd.Parameters("DetailType").Value = DetailType

            objCmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
            ' Size 0 leaves the length unset, which matches CheckData placing no limit on
            ' Description.
            objCmd.Parameters("Description").Size = 0
            If Description <> "" Then
                objCmd.Parameters("Description").Value = Description
            Else
                objCmd.Parameters("Description").Value = DBNull.Value
            End If

            ' Guid parameters take the value as given; an Empty ContactID is written as the
            ' all-zero Guid rather than a null.
            objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))

            objCmd.Parameters("ContactID").Value = ContactID

            objCmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
            objCmd.Parameters("Sequence").Value = Sequence

            objCmd.Parameters.Add(New OleDb.OleDbParameter("GroupName", OleDb.OleDbType.VarWChar))
            objCmd.Parameters("GroupName").Size = 100
            If GroupName <> "" Then
                objCmd.Parameters("GroupName").Value = GroupName
            Else
                objCmd.Parameters("GroupName").Value = DBNull.Value
            End If

            objCmd.Parameters.Add(New OleDb.OleDbParameter("ExcludeCloudWebsite", OleDb.OleDbType.Boolean))

            objCmd.Parameters("ExcludeCloudWebsite").Value = ExcludeCloudWebsite

            objCmd.Parameters.Add(New OleDb.OleDbParameter("ImageUrl", OleDb.OleDbType.VarWChar))
            objCmd.Parameters("ImageUrl").Size = 250
            If ImageUrl <> "" Then
                objCmd.Parameters("ImageUrl").Value = ImageUrl
            Else
                objCmd.Parameters("ImageUrl").Value = DBNull.Value
            End If

            objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactDetailID", OleDb.OleDbType.Guid, 8, "ContactDetailID"))

            ' The row is located by the current ContactDetailID, so Fetch or AddNew must have set
            ' it; if no row matches, the command affects nothing and the method still returns
            ' True.
            objCmd.Parameters("ContactDetailID").Value = ContactDetailID

            objCmd.ExecuteNonQuery()

            Return True

        Catch objException As OleDb.OleDbException
            ' Sql exception

            ErrorMessage = objException.Message
            ' Only OleDbException is caught here; any other exception propagates to the caller.
            Return False
        End Try

    End Function
    Public Function AddNew() As Boolean
        If Me.CheckData() = False Then
            Return False
        End If
        Dim crypt As CommonLib.CryptoCore = New CommonLib.CryptoCore
        OpenConnection()

        ' Sequence is assigned before the insert and overwrites whatever the caller set; this call
        ' also reloads and re-sorts the cached list.
        Me.Sequence = GetNewSequence()

        Dim strSQL As String, objCmd As OleDb.OleDbCommand
        strSQL = "Insert Into ContactDetail (  [ContactDetailID],  [Name],  [DetailUrl],  [DetailType],  [Description],  [ContactID],  [Sequence],  [GroupName],  [ExcludeCloudWebsite],  [ImageUrl])"
        strSQL = strSQL & "Values ( @ContactDetailID ,  @Name ,  @DetailUrl ,  @DetailType ,  @Description ,  @ContactID ,  @Sequence ,  @GroupName ,  @ExcludeCloudWebsite ,  @ImageUrl )"
        objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)
        objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactDetailID", OleDb.OleDbType.Guid, 8, "ContactDetailID"))
        ' With NoNewGuid True, the caller's ContactDetailID is inserted unchanged, which lets a
        ' record be copied in with its existing key.
        If Me.NoNewGuid = True Then
            objCmd.Parameters("ContactDetailID").Value = Me.ContactDetailID
        Else
            Dim newGuid As System.Guid = System.Guid.NewGuid()
            objCmd.Parameters("ContactDetailID").Value = newGuid
            ' The generated key is written back before the insert runs, so the object keeps it
            ' even if the insert then fails.
            Me.ContactDetailID = newGuid
        End If
        ' The parameter order from here on mirrors the column list in the Insert statement, as
        ' positional OleDb binding requires.
        objCmd.Parameters.Add(New OleDb.OleDbParameter("Name", OleDb.OleDbType.VarWChar))
        objCmd.Parameters("Name").Size = 50
        If Me.Name <> "" Then
            objCmd.Parameters("Name").Value = Me.Name
        Else
            objCmd.Parameters("Name").Value = DBNull.Value
        End If
        objCmd.Parameters.Add(New OleDb.OleDbParameter("DetailUrl", OleDb.OleDbType.VarWChar))
        objCmd.Parameters("DetailUrl").Size = 250
        If Me.DetailUrl <> "" Then
            objCmd.Parameters("DetailUrl").Value = Me.DetailUrl
        Else
            objCmd.Parameters("DetailUrl").Value = DBNull.Value
        End If
        objCmd.Parameters.Add(New OleDb.OleDbParameter("DetailType", OleDb.OleDbType.Integer))
        objCmd.Parameters("DetailType").Value = Me.DetailType
        objCmd.Parameters.Add(New OleDb.OleDbParameter("Description", OleDb.OleDbType.VarWChar))
        objCmd.Parameters("Description").Size = 0
        If Me.Description <> "" Then
            objCmd.Parameters("Description").Value = Me.Description
        Else
            objCmd.Parameters("Description").Value = DBNull.Value
        End If
        objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactID", OleDb.OleDbType.Guid, 8, "ContactID"))
        objCmd.Parameters("ContactID").Value = Me.ContactID
        objCmd.Parameters.Add(New OleDb.OleDbParameter("Sequence", OleDb.OleDbType.Integer))
        objCmd.Parameters("Sequence").Value = Me.Sequence
        objCmd.Parameters.Add(New OleDb.OleDbParameter("GroupName", OleDb.OleDbType.VarWChar))
        objCmd.Parameters("GroupName").Size = 100
        If Me.GroupName <> "" Then
            objCmd.Parameters("GroupName").Value = Me.GroupName
        Else
            objCmd.Parameters("GroupName").Value = DBNull.Value
        End If
        objCmd.Parameters.Add(New OleDb.OleDbParameter("ExcludeCloudWebsite", OleDb.OleDbType.Boolean))
        objCmd.Parameters("ExcludeCloudWebsite").Value = Me.ExcludeCloudWebsite
        objCmd.Parameters.Add(New OleDb.OleDbParameter("ImageUrl", OleDb.OleDbType.VarWChar))
        objCmd.Parameters("ImageUrl").Size = 250
        If Me.ImageUrl <> "" Then
            objCmd.Parameters("ImageUrl").Value = Me.ImageUrl
        Else
            objCmd.Parameters("ImageUrl").Value = DBNull.Value
        End If
        ' Only the execution is guarded; exceptions while building the command or computing the
        ' sequence are not caught here.
        Try
            objCmd.ExecuteNonQuery()
            Return True
        Catch objException As OleDb.OleDbException
            Dim strError As String
            strError = objException.Message
            ErrorMessage = objException.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when exactly one row matches; zero or several rows give False with the
    ''' fields already reset by Clear.
    ''' </summary>
    Public Function Fetch(ByVal ContactDetailID As System.Guid) As Boolean
        Try

            Dim objDsv As DataView
            ' Resetting first means any column that is null in the row leaves its property at the
            ' Clear default instead of a value from an earlier record.
            Clear()

            OpenConnection()
            Dim objCmd As New OleDb.OleDbCommand
            objCmd.Connection = SqlConnection

            '-- Specify the command type as "Text"
            objCmd.CommandType = CommandType.Text
            ' The requested key is kept even when no row is found, so a later Update or Delete
            ' targets that key.
            Me._ContactDetailID = ContactDetailID


            Dim strSQL As String, objDst As DataSet
            Dim objAdp As OleDb.OleDbDataAdapter
            ' Selects every column, so each of the columns read below must exist in the table or
            ' the indexer throws.
            strSQL = "Select * From ContactDetail where 	ContactDetailID = @ContactDetailID"
            objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)
            objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactDetailID", OleDb.OleDbType.Guid, 8, "ContactDetailID"))
            objCmd.Parameters("ContactDetailID").Value = ContactDetailID

            objAdp = New OleDb.OleDbDataAdapter(objCmd)

            objDst = New DataSet()
            objAdp.Fill(objDst)

            If objDst.Tables.Count > 0 Then
                objDsv = objDst.Tables(0).DefaultView
                If objDsv.Count = 1 Then
                    If Not IsDBNull(objDsv(0)("ContactDetailID")) Then
                        Dim Converter As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter
                        ' The provider value is converted to its string form and parsed back into
                        ' a Guid.
                        Me.ContactDetailID = New System.Guid(Converter.ConvertToString(objDsv(0)("ContactDetailID")))
                    End If
                    If Not IsDBNull(objDsv(0)("Name")) Then
                        Me.Name = Convert.ToString(objDsv(0)("Name"))
                    End If
                    If Not IsDBNull(objDsv(0)("DetailUrl")) Then
                        Me.DetailUrl = Convert.ToString(objDsv(0)("DetailUrl"))
                    End If
                    If Not IsDBNull(objDsv(0)("DetailType")) Then
                        ' DetailType and Sequence are read as Int32 and widened to the Long
                        ' properties.
                        Me.DetailType = Convert.ToInt32(objDsv(0)("DetailType"))
                    End If
                    If Not IsDBNull(objDsv(0)("Description")) Then
                        Me.Description = Convert.ToString(objDsv(0)("Description"))
                    End If
                    If Not IsDBNull(objDsv(0)("ContactID")) Then
                        Dim Converter As System.ComponentModel.GuidConverter = New System.ComponentModel.GuidConverter
                        Me.ContactID = New System.Guid(Converter.ConvertToString(objDsv(0)("ContactID")))
                    End If
                    If Not IsDBNull(objDsv(0)("Sequence")) Then
                        Me.Sequence = Convert.ToInt32(objDsv(0)("Sequence"))
                    End If
                    If Not IsDBNull(objDsv(0)("GroupName")) Then
                        Me.GroupName = Convert.ToString(objDsv(0)("GroupName"))
                    End If
                    If Not IsDBNull(objDsv(0)("ExcludeCloudWebsite")) Then
                        Me.ExcludeCloudWebsite = Convert.ToBoolean(objDsv(0)("ExcludeCloudWebsite"))
                    End If
                    If Not IsDBNull(objDsv(0)("ImageUrl")) Then
                        Me.ImageUrl = Convert.ToString(objDsv(0)("ImageUrl"))
                    End If
                    Dim objCrypt As New CommonLib.CryptoCore
                    Return True
                Else
                    ' When no table comes back at all, control reaches the end of the Try and the
                    ' function returns the default False.
                    Return False
                End If
            End If
        Catch objException As OleDb.OleDbException
            ' Sql exception
            Me.ErrorMessage = objException.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Limits match the parameter sizes used by AddNew and Update; checks run in order and stop at
    ''' the first failure, so a 60-character Name reports only the Name message even if DetailUrl is
    ''' also too long.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Me.Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Me.DetailUrl.Length > 250 Then
            ErrorMessage = "DetailUrl can have maximum 250 characters"
            Return False
        End If
        If Me.GroupName.Length > 100 Then
            ErrorMessage = "GroupName can have maximum 100 characters"
            Return False
        End If
        If Me.ImageUrl.Length > 250 Then
            ErrorMessage = "ImageUrl can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
    Public Property ContactDetailID() As System.Guid
        Get
            Return _ContactDetailID
        End Get
        Set(ByVal Value As System.Guid)
            _ContactDetailID = Value
        End Set
    End Property
    Public Property Name() As String
        Get

            ' For VB strings, Nothing compares equal to "", so this normalises a Nothing value and
            ' lets CheckData call Length without a null check.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Public Property DetailUrl() As String
        Get

            If _DetailUrl = Nothing Then
                _DetailUrl = ""
            End If
            Return _DetailUrl
        End Get
        Set(ByVal Value As String)
            _DetailUrl = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Long but sent as an Integer parameter and read back with Convert.ToInt32, so values
    ''' must fit in 32 bits.
    ''' </summary>
    Public Property DetailType() As Long
        Get
            Return _DetailType
        End Get
        Set(ByVal Value As Long)
            _DetailType = Value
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
    Public Property ContactID() As System.Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal Value As System.Guid)
            _ContactID = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by AddNew through GetNewSequence; Update writes back whatever value the object holds.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get

            If _GroupName = Nothing Then
                _GroupName = ""
            End If
            Return _GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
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
    Public Property ImageUrl() As String
        Get

            If _ImageUrl = Nothing Then
                _ImageUrl = ""
            End If
            Return _ImageUrl
        End Get
        Set(ByVal Value As String)
            _ImageUrl = Value
        End Set
    End Property
    ''' <summary>
    ''' Always returns True; nothing in this class calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim Result As Boolean = True
        Return Result
    End Function

    Public Function DeleteAll() As Boolean
        Try

            OpenConnection()
            Dim strSQL As String, objCmd As OleDb.OleDbCommand
            ' No Where clause: every ContactDetail row is deleted, whatever the contact.
            strSQL = "Delete * From ContactDetail "
            objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)

            objCmd.ExecuteNonQuery()

            Return True
        Catch objException As OleDb.OleDbException
            ' Sql exception

            ErrorMessage = objException.Message
            Return False
        End Try

    End Function

    Public Function Delete() As Boolean
        Try

            OpenConnection()
            Dim strSQL As String, objCmd As OleDb.OleDbCommand
            ' Deletes by the current ContactDetailID; a key with no matching row still returns
            ' True.
            strSQL = "Delete From ContactDetail Where "
            strSQL = strSQL & " ContactDetailID = @ContactDetailID"
            objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)
            objCmd.Parameters.Add(New OleDb.OleDbParameter("ContactDetailID", OleDb.OleDbType.Guid, 8, "ContactDetailID"))
            objCmd.Parameters("ContactDetailID").Value = ContactDetailID
            objCmd.ExecuteNonQuery()

            Return True
        Catch objException As OleDb.OleDbException
            ' Sql exception

            ErrorMessage = objException.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The empty Catch below swallows any error, after which the function returns the Long default
    ''' 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try

            OpenConnection()

            Dim objCmd As New OleDb.OleDbCommand
            'We Pass the connection to the select command object
            objCmd.Connection = SqlConnection

            '-- Specify the command type as "Text"
            objCmd.CommandType = CommandType.Text

            Dim strSQL As String, objDst As DataSet, objDsv As DataView
            Dim objAdp As OleDb.OleDbDataAdapter

            strSQL = "Select Max(ContactDetailID) as MaxID From ContactDetail"
            objCmd = New OleDb.OleDbCommand(strSQL, SqlConnection)

            objAdp = New OleDb.OleDbDataAdapter(objCmd)

            objDst = New DataSet()
            objAdp.Fill(objDst)

            If objDst.Tables.Count > 0 Then
                objDsv = objDst.Tables(0).DefaultView
                If objDsv.Count = 1 Then
                    Return Convert.ToInt32(objDsv(0)("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
        End Try
    End Function
    Public Function FetchFirst() As Boolean
        ' Reading the property loads the cached list on first use; a list filtered by an earlier
        ' GetListContactDetail call is reused as is.
        If Me.DvwContactDetail.Count = 0 Then
            Me.GetDefaulValues()
            ' With no rows, the object gets default DetailType and Sequence and is inserted as a
            ' new record; the other fields keep their current values.
            Return Me.AddNew()

        Else
            ' Loads the first row of the cached view, whose order depends on any Sort set earlier,
            ' e.g. by GetNewSequence.
            Return Me.Fetch(New System.Guid(DvwContactDetail(0)("ContactDetailID").ToString()))
        End If
    End Function
    ''' <summary>
    ''' Called at the end of Clear, so both values are reset to 0 whenever Clear runs.
    ''' </summary>
    Public Sub GetDefaulValues()
        Me.DetailType = Convert.ToInt32(0)
        Me.Sequence = Convert.ToInt32(0)
    End Sub
    ''' <summary>
    ''' Restores every field to its empty value, with Empty Guids for both keys.
    ''' </summary>
    Public Sub Clear()
        Me.ContactDetailID = System.Guid.Empty
        Me.Name = ""
        Me.DetailUrl = ""
        Me.DetailType = 0
        Me.Description = ""
        Me.ContactID = System.Guid.Empty
        Me.Sequence = 0
        Me.GroupName = ""
        Me.ExcludeCloudWebsite = False
        Me.ImageUrl = ""
        Me.GetDefaulValues()
    End Sub
    Public Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Runs the list query without criteria, so the cache again covers every row returned by the
    ''' default or SqlSpecial query.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListContactDetail()
    End Sub
    ''' <summary>
    ''' Lazy accessor: the first read runs the full list query and later reads return the cached
    ''' view until ResetList or GetListContactDetail refreshes it.
    ''' </summary>
    Public Property DvwContactDetail() As DataView


        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListContactDetail()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assigning a view does not change the cache; it only shows a message box.
            MsgBox("Unexpected")
        End Set

    End Property
    ''' <summary>
    ''' Takes the largest Sequence over the whole list, not per ContactID; e.g. stored values 1, 3
    ''' and 7 give 8, and an empty table gives 1.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ' Reloads the list first so rows added since the cache was filled are counted.
            ResetList()

            OpenConnection()
            If GlDataView.Count = 0 Then
                Return 1
            End If

            ' Sorting ascending puts the highest Sequence last; this Sort stays on the cached view
            ' and changes the row order later seen through DvwContactDetail.
            GlDataView.Sort = "Sequence"
            'We select the last sequence in the resultset
            Dim lSeq As Long = Convert.ToInt64(GlDataView(Me.GlDataView.Count - 1)("Sequence"))

            'Add up n
            lSeq = lSeq + 1
            Return lSeq


        Catch objException As Exception
            ' Errors are shown in a message box instead of going into ErrorMessage, and the
            ' function then returns the Long default 0, which AddNew would store.
            MsgBox(objException.Message)

        End Try
    End Function
    ''' <summary>
    ''' Read only by AddNew: True inserts the current ContactDetailID, False makes AddNew generate a
    ''' new Guid and assign it to the object.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return Me._noNewguid
        End Get
        Set(ByVal Value As Boolean)
            Me._noNewguid = Value
        End Set
    End Property
End Class
