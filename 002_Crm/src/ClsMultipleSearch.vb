' Maps one row of the MultipleSearch table onto properties and reads and writes it through OleDb
' commands, taking a fresh connection before each database call. Callers load a row with Fetch or
' FetchFirst and change properties before calling Update, or they fill properties and call AddNew,
' which assigns the next Sequence and either a new key or the current one when NoNewGuid is set.
' The row list can be narrowed by criteria or replaced by SqlSpecial, and for non-administrators
' it is passed through ClsCriteria; it is cached in GlDataView, exposed by DvwMultipleSearch and
' reloaded by AddNew through GetNewSequence. ImportDataView copies rows from another view and
' inserts only those whose key is not already stored. Fetch, Update, AddNew, Delete and DeleteAll
' report OleDb failures as a False result with the message in ErrorMessage.
Option Strict Off
Option Explicit On 
Imports System.Data.OleDb
Public Class ClsMultipleSearch
    Public XmlFileName As String
    ''' <summary>
    ''' Cache of the last list query, filled by GetListMultipleSearch and read by DvwMultipleSearch
    ''' and GetNewSequence; Nothing until the first load, and Nothing again if a query produces no
    ''' table.
    ''' </summary>
    Dim GlDataView As DataView
    'local variable(s) to hold property value(s)
    Private _MultipeSearchID As Guid 'local property value to hold primary key value
    Private _Name As String = ""
    Private _Description As String = ""
    Private _GroupID As Guid
    Private _NeverClose As Boolean
    Private _PrivateItem As Boolean
    Private _UserID As Guid
    ''' <summary>
    ''' Held as Long but written as an OleDb Integer and read back through Convert.ToInt32, so
    ''' stored values must fit in 32 bits.
    ''' </summary>
    Private _Sequence As Long
    Private _RemoveTabs As Boolean
    ''' <summary>
    ''' OpenConnection replaces this with the result of ClsGlobal.GetConnection before each database
    ''' call, so the instance created here is swapped out on first use.
    ''' </summary>
    Public SqlConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Set on a validation or OleDb failure; no method here clears it, so after a later success it
    ''' can still hold an earlier message.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When not empty, this replaces the whole base SELECT in GetListMultipleSearch.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' While True, AddNew inserts the current MultipeSearchID instead of generating a key;
    ''' ImportDataView turns it on for the length of an import.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' Asks for at most one key: any row gives True, an empty table falls through to the Boolean
    ''' default False, and any exception also gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim Dvw As DataView = ClsGlobal.Query("Select Top 1 MultipeSearchID from MultipleSearch")
            If Dvw.Count > 0 Then
                HasItems = True
                Exit Function
            End If
        Catch
            Return False
        End Try
    End Function
    Public Property SqlSpecial() As String
        Get
            SqlSpecial = _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Criteria is a bare condition without the Where keyword and is appended as is, e.g.
    ''' "NeverClose = True" gives "... left join Groups ... Where NeverClose = True". The left join
    ''' keeps rows whose GroupID matches no group, with GroupsGroupName null. Exceptions are not
    ''' caught here.
    ''' </summary>
    Public Function GetListMultipleSearch(Optional ByVal Criteria As String = "") As DataView
        Dim Sql As String
        Dim Dvw As DataView
        Dim SqlCmd As New OleDbCommand
        OpenConnection()
        Dvw = Nothing
        SqlCmd.Connection = SqlConnection
        SqlCmd.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            Sql = "Select  MultipleSearch.* "
            Sql = Sql & ", Groups.GroupName as GroupsGroupName "
            Sql = Sql & " From  MultipleSearch "
            Sql = Sql & " left join  Groups on MultipleSearch.GroupID = Groups.GroupID "
        Else
            Sql = SqlSpecial
        End If
        If Criteria <> "" Then
            Sql = Sql & " Where " & Criteria
        End If
        ' For non-administrators the finished SQL, criteria included, goes through ClsCriteria
        ' with the table and key column names, and its SqlOutput is what runs.
        If Not user.Administrator Then
            Dim clscrit As New ClsCriteria(Sql)
            clscrit.AddWhere("MultipleSearch", "MultipeSearchID")
            Sql = clscrit.SqlOutput
        End If
        SqlCmd.CommandText = Sql
        Dim DtAdapter As New OleDbDataAdapter(SqlCmd)
        Dim DtSet As New DataSet
        DtAdapter.Fill(DtSet)
        ' If the fill produces no table, the view stays Nothing and that Nothing is also cached.
        If DtSet.Tables.Count > 0 Then
            Dvw = DtSet.Tables(0).DefaultView
        End If
        ' Each call overwrites the shared cache, so DvwMultipleSearch then reflects the latest
        ' criteria rather than the full list.
        GlDataView = Dvw
        GetListMultipleSearch = Dvw

    End Function

    ''' <summary>
    ''' Every database method calls this first, so each one works on whatever connection
    ''' ClsGlobal.GetConnection returns at that moment.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection
    End Sub


    ''' <summary>
    ''' Writes the eight stored fields back to the row whose key equals MultipeSearchID; Sequence is
    ''' written as held and is not renumbered. A failed CheckData returns False with ErrorMessage
    ''' set. Only OleDbException is caught, and success is reported even if no row matched, because
    ''' the affected-row count is ignored.
    ''' </summary>
    Public Function Update() As Boolean

        If Not CheckData() Then
            Update = False
            Exit Function
        End If
        Try
            Dim EnC As New CommonLib.CryptoCore
            Dim Sql As String
            OpenConnection()

            Sql = "Update MultipleSearch Set"
            Sql = Sql & "[Name] = @Name,"
            Sql = Sql & "[Description] = @Description,"
            Sql = Sql & "[GroupID] = @GroupID,"
            Sql = Sql & "[NeverClose] = @NeverClose,"
            Sql = Sql & "[PrivateItem] = @PrivateItem,"
            Sql = Sql & "[UserID] = @UserID,"
            Sql = Sql & "[Sequence] = @Sequence,"
            Sql = Sql & "[RemoveTabs] = @RemoveTabs"
            Sql = Sql & " Where [MultipeSearchID] = @MultipeSearchID"
            ' OleDb binds parameters by position, not by name, so the Add calls below must follow
            ' the order of the @ placeholders: the eight fields first, then the key for the Where
            ' clause.
            Dim sqlcmd As New OleDbCommand(Sql, SqlConnection)

            'For the command to work you have to add parameters
            'For each of the parameters identified in your SQL
            'statement, add a corresponding parameter to the
            'command object's Parameters collection

            '-----Field [Name] - type=VarWChar (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            ' Size 50 matches the limit that CheckData enforces on Name.
            sqlcmd.Parameters("Name").Size = 50
            ' An empty Name is stored as NULL, and Fetch leaves Name as "" when it reads NULL, so
            ' empty and NULL come back as the same value.
            If Not Name = "" Then
                '31.Note that for strings, size parameter has to be specified
                sqlcmd.Parameters("Name").Value = Name
            Else
                sqlcmd.Parameters("Name").Value = DBNull.Value
            End If


            '-----Field [Description] - type=VarWChar (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            sqlcmd.Parameters("Description").Size = 0
            If Not Description = "" Then
                '31.Note that for strings, size parameter has to be specified
                sqlcmd.Parameters("Description").Value = Description
            Else
                sqlcmd.Parameters("Description").Value = DBNull.Value
            End If


            '-----Field [GroupID] - type=Guid (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID")) : sqlcmd.Parameters("GroupID").Value = GroupID


            '-----Field [NeverClose] - type=Boolean (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean)) : sqlcmd.Parameters("NeverClose").Value = NeverClose


            '-----Field [PrivateItem] - type=Boolean (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean)) : sqlcmd.Parameters("PrivateItem").Value = PrivateItem


            '-----Field [UserID] - type=Guid (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID")) : sqlcmd.Parameters("UserID").Value = UserID


            '-----Field [Sequence] - type=Integer (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer)) : sqlcmd.Parameters("Sequence").Value = Sequence


            '-----Field [RemoveTabs] - type=Boolean (custom type=)
            sqlcmd.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean)) : sqlcmd.Parameters("RemoveTabs").Value = RemoveTabs


            ' The key is added last, matching the Where placeholder at the end of the statement.
            sqlcmd.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID")) : sqlcmd.Parameters("MultipeSearchID").Value = MultipeSearchID
            sqlcmd.ExecuteNonQuery()
            Update = True
        Catch myException As System.Data.OleDb.OleDbException
            Update = False
            ErrorMessage = myException.Message
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current property values as a new row. Sequence is replaced by GetNewSequence
    ''' before the insert, so a value set beforehand, including one copied by ImportDataView, is not
    ''' kept. Only the execute step is guarded; earlier errors propagate, or show a message box when
    ''' they happen inside GetNewSequence.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            AddNew = False
            Exit Function
        End If
        Dim EnC As New CommonLib.CryptoCore
        OpenConnection()
        ' As a side effect, GetNewSequence also reloads the cached list and sorts it by Sequence.
        Sequence = GetNewSequence() 
        'SQL for INSERT
        Dim sql As String

        sql = "Insert Into MultipleSearch (  [MultipeSearchID],  [Name],  [Description],  [GroupID],  [NeverClose],  [PrivateItem],  [UserID],  [Sequence],  [RemoveTabs])"
        sql = sql & "Values ( @MultipeSearchID ,  @Name ,  @Description ,  @GroupID ,  @NeverClose ,  @PrivateItem ,  @UserID ,  @Sequence ,  @RemoveTabs )"
        'end of SQL for INSERT
        Dim SqlCmd As New OleDbCommand(sql, SqlConnection)

        'For the command to work you have to add parameters
        'For each of the parameters identified in your SQL
        'statement, add a corresponding parameter to the
        'command object's Parameters collection

        '-----Field [MultipeSearchID] - type=Guid (custom type=)
        SqlCmd.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
        ' With NoNewGuid the caller's key is inserted unchanged. Otherwise a new Guid is generated
        ' and written back to MultipeSearchID, so the caller can Update or Delete the new row
        ' afterwards.
        If NoNewGuid Then
            SqlCmd.Parameters("MultipeSearchID").Value = MultipeSearchID
        Else
            Dim Tmp_MultipeSearchID As Guid
            Tmp_MultipeSearchID = Guid.NewGuid
            SqlCmd.Parameters("MultipeSearchID").Value = Tmp_MultipeSearchID
            MultipeSearchID = Tmp_MultipeSearchID
        End If

        '-----Field [Name] - type=VarWChar ()
        SqlCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        SqlCmd.Parameters("Name").Size = 50
        If Not Name = "" Then
            '31.Note that for strings, size parameter has to be specified
            SqlCmd.Parameters("Name").Value = Name
        Else
            SqlCmd.Parameters("Name").Value = DBNull.Value
        End If

        '-----Field [Description] - type=VarWChar ()
        SqlCmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        SqlCmd.Parameters("Description").Size = 0
        If Not Description = "" Then
            '31.Note that for strings, size parameter has to be specified
            SqlCmd.Parameters("Description").Value = Description
        Else
            SqlCmd.Parameters("Description").Value = DBNull.Value
        End If

        '-----Field [GroupID] - type=Guid ()
        SqlCmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID")) : SqlCmd.Parameters("GroupID").Value = GroupID

        '-----Field [NeverClose] - type=Boolean ()
        SqlCmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean)) : SqlCmd.Parameters("NeverClose").Value = NeverClose

        '-----Field [PrivateItem] - type=Boolean ()
        SqlCmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean)) : SqlCmd.Parameters("PrivateItem").Value = PrivateItem

        '-----Field [UserID] - type=Guid ()
        SqlCmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID")) : SqlCmd.Parameters("UserID").Value = UserID

        '-----Field [Sequence] - type=Integer ()
        SqlCmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer)) : SqlCmd.Parameters("Sequence").Value = Sequence

        '-----Field [RemoveTabs] - type=Boolean ()
        SqlCmd.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean)) : SqlCmd.Parameters("RemoveTabs").Value = RemoveTabs

        Try

            SqlCmd.ExecuteNonQuery()
            AddNew = True
        Catch myException As System.Data.OleDb.OleDbException
            Dim MsgError As String
            MsgError = myException.Message
            AddNew = False
            ErrorMessage = myException.Message
        End Try
    End Function
    ''' <summary>
    ''' Clears all fields first, so a column that is NULL in the row keeps its cleared default
    ''' instead of a value left from a previously loaded row. Returns True only when exactly one row
    ''' matches. Zero rows give False with the fields cleared, and an OleDbException gives False
    ''' with ErrorMessage set.
    ''' </summary>
    Public Function Fetch(ByVal MultipeSearchID As Guid) As Boolean
        Try
            Clear()
            'SQL for SELECT

            OpenConnection()

            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text
            ' The requested key is stored before the query, so it stays in MultipeSearchID even
            ' when no row is found; ImportDataView relies on this.
            _MultipeSearchID = MultipeSearchID

            Dim sql As String
            sql = "Select * From MultipleSearch where 	MultipeSearchID = @MultipeSearchID"
            SqlCmd = New OleDbCommand(sql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID")) : SqlCmd.Parameters("MultipeSearchID").Value = MultipeSearchID
            Dim DtAdapter As New OleDbDataAdapter(SqlCmd)
            Dim DtSet As New DataSet
            DtAdapter.Fill(DtSet)
            'Checks if there are any records retrieved
            If DtSet.Tables.Count > 0 Then
                Dim Dvw As DataView 
                Dvw = DtSet.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw(0)("MultipeSearchID")) Then
                        Dim GuidConverter1 As New System.ComponentModel.GuidConverter 'converts string to guid 
                        ' The converter turns the column value into its string form, and the Guid
                        ' constructor parses that string back.
                        _MultipeSearchID = New Guid(GuidConverter1.ConvertToString(Dvw(0)("MultipeSearchID")))
                    End If
                    If Not IsDBNull(Dvw(0)("Name")) Then _Name = Convert.ToString(Dvw(0)("Name"))
                    If Not IsDBNull(Dvw(0)("Description")) Then _Description = Convert.ToString(Dvw(0)("Description"))
                    If Not IsDBNull(Dvw(0)("GroupID")) Then
                        Dim GuidConverter1 As New System.ComponentModel.GuidConverter 'converts string to guid 
                        GroupID = New Guid(GuidConverter1.ConvertToString(Dvw(0)("GroupID")))
                    End If
                    If Not IsDBNull(Dvw(0)("NeverClose")) Then _NeverClose = Convert.ToBoolean(Dvw(0)("NeverClose"))
                    If Not IsDBNull(Dvw(0)("PrivateItem")) Then _PrivateItem = Convert.ToBoolean(Dvw(0)("PrivateItem"))
                    If Not IsDBNull(Dvw(0)("UserID")) Then
                        Dim GuidConverter1 As New System.ComponentModel.GuidConverter 'converts string to guid 
                        UserID = New Guid(GuidConverter1.ConvertToString(Dvw(0)("UserID")))
                    End If
                    ' Converted to Int32 and then widened into the Long field.
                    If Not IsDBNull(Dvw(0)("Sequence")) Then _Sequence = Convert.ToInt32(Dvw(0)("Sequence"))
                    If Not IsDBNull(Dvw(0)("RemoveTabs")) Then _RemoveTabs = Convert.ToBoolean(Dvw(0)("RemoveTabs"))

                    Dim NotUsed As New CommonLib.CryptoCore

                    Fetch = True
                Else
                    Fetch = False
                End If
            End If
        Catch myException As System.Data.OleDb.OleDbException
            ErrorMessage = myException.Message
            Fetch = False
        End Try
    End Function

    ''' <summary>
    ''' Name length is the only rule checked: a 51-character Name fails with the message set, and a
    ''' 50-character one passes. The Name getter turns Nothing into "", so a Nothing name passes
    ''' with length 0.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If


        Return True
    End Function
    Public Property MultipeSearchID() As Guid
        Get
            MultipeSearchID = _MultipeSearchID
        End Get
        Set(ByVal Value As Guid)
            _MultipeSearchID = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter replaces a Nothing backing value with "", so CheckData, Update and AddNew never
    ''' see Nothing here.
    ''' </summary>
    Public Property Name() As String
        Get
            If _Name Is Nothing Then
                _Name = ""
            End If
            Name = _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            If _Description Is Nothing Then
                _Description = ""
            End If
            Description = _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    Public Property GroupID() As Guid
        Get
            GroupID = _GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            NeverClose = _NeverClose
        End Get
        Set(ByVal Value As Boolean)
            _NeverClose = Value
        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            PrivateItem = _PrivateItem
        End Get
        Set(ByVal Value As Boolean)
            _PrivateItem = Value
        End Set
    End Property

    Public Property UserID() As Guid
        Get
            UserID = _UserID
        End Get
        Set(ByVal Value As Guid)
            _UserID = Value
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

    Public Property RemoveTabs() As Boolean
        Get
            RemoveTabs = _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)
            _RemoveTabs = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row of the table, applies no ClsCriteria restriction and leaves the cached
    ''' view as it is.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try

            OpenConnection()
            Dim sql As String
            sql = "Delete * From MultipleSearch "
            Dim sqlcmd As New OleDbCommand(sql, SqlConnection)

            sqlcmd.ExecuteNonQuery()
            Return True
        Catch myException As System.Data.OleDb.OleDbException
            DeleteAll = False
            ErrorMessage = myException.Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row whose key equals the current MultipeSearchID, so that key must already be
    ''' set. With Guid.Empty from Clear it matches no row but still returns True, because the
    ''' affected-row count is not checked. The cache is not refreshed; call ResetList afterwards.
    ''' </summary>
    Public Function Delete() As Boolean
        Try

            OpenConnection()
            Dim sql As String
            sql = "Delete From MultipleSearch Where "
            sql = sql & " MultipeSearchID = @MultipeSearchID"
            Dim SqlCmd As New OleDbCommand(sql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID")) : SqlCmd.Parameters("MultipeSearchID").Value = MultipeSearchID
            SqlCmd.ExecuteNonQuery()
            Return True
        Catch myException As System.Data.OleDb.OleDbException
            Delete = False
            ErrorMessage = myException.Message
        End Try
    End Function


    ''' <summary>
    ''' Any exception is swallowed without a message, leaving the Long default of 0; a result with
    ''' other than exactly one row also gives 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            Dim Dvw As DataView
            OpenConnection()
            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text

            Dim DtAdapter As OleDbDataAdapter
            Dim DtSet As DataSet

            Dim sql As String
            sql = "Select Max(MultipeSearchID) as MaxID From MultipleSearch"
            SqlCmd = New OleDbCommand(sql, SqlConnection)
            DtAdapter = New OleDbDataAdapter(SqlCmd)
            DtSet = New DataSet
            DtAdapter.Fill(DtSet)
            If DtSet.Tables.Count > 0 Then
                Dvw = DtSet.Tables(0).DefaultView
                If Dvw.Count = 1 Then
                    GetNewId = Convert.ToInt32(Dvw.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' With an empty list it resets Sequence through GetDefaulValues (AddNew then overwrites it),
    ''' inserts a row from the current field values and returns AddNew's result. Otherwise it loads
    ''' the first row of the cached view, whose order is the query's own unless GetNewSequence has
    ''' sorted it by Sequence.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwMultipleSearch.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(New Guid(DvwMultipleSearch(0)("MultipeSearchID").ToString()))
        End If

    End Function
    ''' <summary>
    ''' Sets only Sequence; Clear calls this last, so any default set here wins over the cleared
    ''' value.
    ''' </summary>
    Public Sub GetDefaulValues()

        Sequence = Convert.ToInt32(0)
    End Sub

    ''' <summary>
    ''' Resets each stored field through its setter; NoNewGuid, SqlSpecial, ErrorMessage and the
    ''' cached view are left unchanged.
    ''' </summary>
    Public Sub Clear()
        MultipeSearchID = System.Guid.Empty
        Name = ""
        Description = ""
        GroupID = System.Guid.Empty
        NeverClose = False
        PrivateItem = False
        UserID = System.Guid.Empty
        Sequence = 0
        RemoveTabs = False
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Reloads the cache with no criteria, which restores the full list after a filtered
    ''' GetListMultipleSearch call.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMultipleSearch()
    End Sub

    ''' <summary>
    ''' Loads the list on first read and afterwards returns the same cached view, including any sort
    ''' or filter that other calls left on it.
    ''' </summary>
    Public Property DvwMultipleSearch() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListMultipleSearch()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' Assignments are refused: the value is discarded and a message box is shown.
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' Returns one more than the highest Sequence in the table, or 1 when the table is empty. For example, stored sequences 1, 3 and 7 give 8. On any exception it shows a
    ''' message box and returns 0, the default for Long.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ' The reload comes first so the view includes rows inserted since the last load.
            ResetList()
            OpenConnection()
            GlDataView.Sort = "Sequence"
            Return NewSequence("MultipleSearch")
        Catch myException As System.Exception
            MsgBox(myException.Message)
        End Try
    End Function
    ''' <summary>
    ''' Exact match on Name through a parameter, with a Nothing argument sent as "". The parameter
    ''' hides the Name property, so the given value is checked, not the loaded one. Any exception is
    ''' swallowed and gives False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()

            Dim SqlCmd As New OleDbCommand
            SqlCmd.Connection = SqlConnection
            SqlCmd.CommandType = CommandType.Text

            Dim sql As String
            sql = "Select [Name] From MultipleSearch where Name = @Name"
            SqlCmd = New OleDbCommand(sql, SqlConnection)
            SqlCmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar)) : SqlCmd.Parameters("Name").Value = If(Name, "")
            Dim DtAdapter As New OleDbDataAdapter(SqlCmd)
            Dim DtSet As New DataSet
            DtAdapter.Fill(DtSet)
            If DtSet.Tables(0).Rows.Count > 0 Then
                ExistsName = True
                Exit Function
            End If
            ExistsName = False
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Lists each group used by at least one MultipleSearch row, once each and ordered by
    ''' GroupName; the inner join drops rows without a matching group. No ClsCriteria restriction is
    ''' applied and the cache is not touched. Returns Nothing if no table is produced.
    ''' </summary>
    Public Function GetGroupName() As DataView
        Dim Sql As String
        Dim Dvw As DataView
        Dim SqlCmd As New OleDbCommand
        Dim MyHShTable As New Hashtable

        OpenConnection()
        SqlCmd.Connection = SqlConnection
        SqlCmd.CommandType = CommandType.Text
        Sql = " Select Groups.GroupID, GroupName From  Groups  "
        Sql = Sql & " Inner join  MultipleSearch  on MultipleSearch.GroupID = Groups.GroupID "
        Sql = Sql & " Group by Groups.GroupID, GroupName order by GroupName"
        SqlCmd = New OleDbCommand(Sql, SqlConnection)
        Dim DtAdapter As New OleDbDataAdapter(SqlCmd)
        Dim DtSet As New DataSet
        DtAdapter.Fill(DtSet)
        If DtSet.Tables.Count > 0 Then
            Dvw = DtSet.Tables(0).DefaultView
        End If

        GetGroupName = Dvw
    End Function

    ''' <summary>
    ''' Copies rows from another view into the table and keeps their keys. A row whose key already
    ''' exists is skipped, not updated. NoNewGuid is on for the loop and is turned off in Finally,
    ''' even when an exception escapes.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)

        NoNewGuid = True
        Try
        Dim Ctr As Integer
        For Ctr = 0 To Dvw.Count - 1
            ' The key column is read here, before any FieldExist check, so the source view must
            ' contain it and each value must parse as a Guid.
            MultipeSearchID = New Guid(Convert.ToString(Dvw(Ctr)("MultipeSearchID")))
            ' A failed Fetch has already cleared the fields and left this key in MultipeSearchID,
            ' so only the columns below that exist and are not NULL override the defaults.
            If Fetch(MultipeSearchID) Then
                Continue For
            Else
                If FieldExist("MultipeSearchID", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("MultipeSearchID")) Then MultipeSearchID = New Guid(Convert.ToString(Dvw(Ctr)("MultipeSearchID")))
                End If
                If FieldExist("Name", Dvw) Then
                    ' With Option Strict Off, these assignments convert the cell value to the
                    ' property type implicitly.
                    If Not IsDBNull(Dvw(Ctr)("Name")) Then Name = Dvw(Ctr)("Name")
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("Description")) Then Description = Dvw(Ctr)("Description")
                End If
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("GroupID")) Then GroupID = New Guid(Convert.ToString(Dvw(Ctr)("GroupID")))
                End If
                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("NeverClose")) Then NeverClose = Dvw(Ctr)("NeverClose")
                End If
                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("PrivateItem")) Then PrivateItem = Dvw(Ctr)("PrivateItem")
                End If
                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("UserID")) Then UserID = New Guid(Convert.ToString(Dvw(Ctr)("UserID")))
                End If
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("Sequence")) Then Sequence = Dvw(Ctr)("Sequence")
                End If
                If FieldExist("RemoveTabs", Dvw) Then
                    If Not IsDBNull(Dvw(Ctr)("RemoveTabs")) Then RemoveTabs = Dvw(Ctr)("RemoveTabs")
                End If

                ' The result is ignored: a failing row leaves its message in ErrorMessage and the
                ' loop goes on. AddNew also assigns its own Sequence, so a copied Sequence is not
                ' kept.
                AddNew()
            End If
        Next
        Finally
        NoNewGuid = False
        End Try
    End Function

    ''' <summary>
    ''' Compares column names without regard to case by upper-casing both, so "name" matches a
    ''' column called "Name"; a view with no columns gives False.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        Dim Ctr As Integer
        For Ctr = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(Ctr).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Property NoNewGuid() As Boolean
        Get
            NoNewGuid = _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property


End Class
'Class End
