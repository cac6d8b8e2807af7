' Keeps one row of the Map table in memory as properties and moves it to and from an OLE DB
' database: Fetch fills the properties from a row, AddNew and Update write them back, and Delete
' and DeleteAll remove rows. GetListMap builds the list query, joining the MapSpecial and Groups
' names, and caches its view in GlDataView, which DvwMap, ResetList, FetchFirst and GetNewSequence
' share. Each database method first calls OpenConnection, so SqlConnection is replaced before
' every command. Most failures are reported as a False return with the text left in ErrorMessage.
' ImportDataView copies rows from another view, inserting only those whose key is not yet stored.
Option Strict Off
Option Explicit On
Imports CommonLib
Imports System.Data.OleDb
Imports System.ComponentModel

Public Class ClsMap
    Public XmlFileName As String
    ''' <summary>
    ''' Cached result of the last GetListMap. DvwMap loads it on first read, ResetList reloads it,
    ''' and GetNewSequence sorts it by Sequence in place.
    ''' </summary>
    Private GlDataView As DataView

''' <summary>
''' Backing fields for the row's columns; the text fields start as "" so the properties and
''' CheckData can compare them and take their Length at once.
''' </summary>
Private _MapID As Guid
Private _Name As String = ""
Private _Description As String = ""
Private _Map As String = ""
''' <summary>
''' Held as Long but sent with OleDbType.Integer and read back with Convert.ToInt32, so values must
''' fit in 32 bits; the same holds for _Sequence.
''' </summary>
Private _SpecialMapID As Long
Private _UseSpecialMap As Boolean
Private _GroupID As Guid
Private _NeverClose As Boolean
Private _PrivateItem As Boolean
Private _UserID As Guid
Private _Sequence As Long

    ''' <summary>
    ''' OpenConnection replaces this at the start of every database method, so the instance created
    ''' here is used only until the first such call.
    ''' </summary>
    Public SqlConnection As OleDbConnection = New OleDbConnection()
    ''' <summary>
    ''' Written only when a method fails and never cleared by this class, so read it only after a
    ''' False return.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the current MapID instead of a new Guid; ImportDataView turns it
    ''' on for its loop.
    ''' </summary>
    Private _noNewguid As Boolean

    ''' <summary>
    ''' Returns True when the Map table has at least one row. An empty result falls through to the
    ''' function's default False, and any exception from the query also gives False.
    ''' </summary>
    Public Function HasItems() As Boolean

        Try

            Dim dvw As DataView = Query("Select Top 1 MapID from Map")

            If dvw.Count > 0 Then
                Return True
            End If

        Catch
            Return False
        End Try

    End Function

#Region " SqlSpecial "
    ''' <summary>
    ''' When not empty, this replaces the whole base SELECT that GetListMap builds, including its
    ''' joins; Criteria and the user filter are still applied to it.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Builds the list query, adds the optional filter, lets ClsCriteria rewrite it for
    ''' non-administrators, and returns the first table's view, also storing it in GlDataView for
    ''' DvwMap and GetNewSequence. Database errors are not caught here.
    ''' </summary>
    Function GetListMap(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCom As New OleDbCommand
        Dim Dat As OleDbDataAdapter
        Dim MyDataSet As DataSet
        Dim mSQL As String

        GetListMap = Nothing

        SqlCom.Connection = SqlConnection
        SqlCom.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            mSQL = "Select  Map.* "
            mSQL &= ", MapSpecial.NameSpecialMap as MapSpecialNameSpecialMap "
            mSQL &= ", Groups.GroupName as GroupsGroupName "
            ' The first join is nested so that the Groups join is applied to the result of the
            ' Map–MapSpecial join.
            mSQL &= " From ( Map "
            mSQL &= " left join  MapSpecial on Map.SpecialMapID = MapSpecial.MapSpecialID "
            mSQL &= ") "
            mSQL &= " left join  Groups on Map.GroupID = Groups.GroupID "
        Else
            mSQL = SqlSpecial
        End If

        ' Criteria is appended as raw SQL after " Where ". For example "Name = 'North'" ends the
        ' query with "... Where Name = 'North'"; with SqlSpecial the special text must be able to
        ' take a Where clause at its end.
        If Criteria <> "" Then
            mSQL &= " Where " & Criteria
        End If

        ' For users whose Administrator flag is False, the query is passed to ClsCriteria with
        ' table Map and key column MapID, and the text it returns in SqlOutput is what runs.
        If Not user.Administrator Then
            Dim res As New ClsCriteria(mSQL)
            res.AddWhere("Map", "MapID")
            mSQL = res.SqlOutput
        End If

        SqlCom.CommandText = mSQL
        Dat = New OleDbDataAdapter(SqlCom)
        MyDataSet = New DataSet

        Dat.Fill(MyDataSet)

        ' When no table is produced the method returns Nothing and GlDataView becomes Nothing too,
        ' so the next DvwMap read queries again.
        If MyDataSet.Tables.Count > 0 Then
            GetListMap = MyDataSet.Tables(0).DefaultView
        End If

        GlDataView = GetListMap
        Return GetListMap
    End Function

    ''' <summary>
    ''' GetConnection supplies the connection; every command below relies on this call having run
    ''' first in the same method.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = GetConnection()
    End Sub

    ''' <summary>
    ''' Writes all properties to the row whose key equals the current MapID. Only OleDbException is
    ''' caught, and a MapID that matches no row still returns True because the affected-row count is
    ''' not checked.
    ''' </summary>
    Function Update() As Boolean
        ' CheckData runs first so an over-long Name or Map never reaches the database; its message
        ' is left in ErrorMessage.
        If CheckData() = False Then
            Return False
        End If

        Dim DataStr As String
        Try
            Dim Crp As New CryptoCore
            Dim cmd As OleDbCommand

            OpenConnection()


            DataStr = "Update Map Set"
            DataStr &= "[Name] = @Name,"
            DataStr &= "[Description] = @Description,"
            DataStr &= "[Map] = @Map,"
            DataStr &= "[SpecialMapID] = @SpecialMapID,"
            DataStr &= "[UseSpecialMap] = @UseSpecialMap,"
            DataStr &= "[GroupID] = @GroupID,"
            DataStr &= "[NeverClose] = @NeverClose,"
            DataStr &= "[PrivateItem] = @PrivateItem,"
            DataStr &= "[UserID] = @UserID,"
            DataStr &= "[Sequence] = @Sequence"

            DataStr &= " Where [MapID] = @MapID"

            cmd = New OleDbCommand(DataStr, SqlConnection)

            ' OleDb binds parameters by position, not by name, so they are added in the same order
            ' as the placeholders in the SQL text, with MapID last to match the Where clause.
            cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            cmd.Parameters("Name").Size = 50
            ' An empty string is stored as NULL. Fetch skips NULL columns, so the property reads
            ' back as "" after a round trip.
            If Name <> "" Then
                cmd.Parameters("Name").Value = Name
            Else
                cmd.Parameters("Name").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' Unlike Name (50) and Map (250), which match the limits in CheckData, Description has
            ' no length check on either side.
            cmd.Parameters("Description").Size = 0
            If Description <> "" Then
                cmd.Parameters("Description").Value = Description
            Else
                cmd.Parameters("Description").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDbParameter("Map", OleDbType.VarWChar))
            cmd.Parameters("Map").Size = 250
            If Map <> "" Then
                cmd.Parameters("Map").Value = Map
            Else
                cmd.Parameters("Map").Value = DBNull.Value
            End If
            cmd.Parameters.Add(New OleDbParameter("SpecialMapID", OleDbType.[Integer]))
            cmd.Parameters("SpecialMapID").Value = SpecialMapID
            cmd.Parameters.Add(New OleDbParameter("UseSpecialMap", OleDbType.[Boolean]))
            cmd.Parameters("UseSpecialMap").Value = UseSpecialMap
            ' A GroupID that was never set is Guid.Empty, and that value is stored rather than
            ' NULL; UserID behaves the same way.
            cmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            cmd.Parameters("GroupID").Value = GroupID
            cmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.[Boolean]))
            cmd.Parameters("NeverClose").Value = NeverClose
            cmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.[Boolean]))
            cmd.Parameters("PrivateItem").Value = PrivateItem
            cmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
            cmd.Parameters("UserID").Value = UserID
            cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.[Integer]))
            cmd.Parameters("Sequence").Value = Sequence

            cmd.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
            cmd.Parameters("MapID").Value = MapID

            cmd.ExecuteNonQuery()

            Return True

        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row, after the same length check as Update.
    ''' </summary>
    Function AddNew() As Boolean
        If CheckData() = False Then
            Return False
        End If

        Dim DataStr As String
        Dim Crp As New CryptoCore
        OpenConnection()
        ' Every insert takes its Sequence from GetNewSequence, so a value set before the call is
        ' replaced; if GetNewSequence fails it returns 0 and the row is inserted with 0.
        Sequence = GetNewSequence
        DataStr = "Insert Into Map ( " & _
        "[MapID], " & _
        "[Name], " & _
        "[Description], " & _
        "[Map], " & _
        "[SpecialMapID], " & _
        "[UseSpecialMap], " & _
        "[GroupID], " & _
        "[NeverClose], " & _
        "[PrivateItem], " & _
        "[UserID], " & _
        "[Sequence])"
        DataStr &= "Values ( @MapID , " & _
        " @Name , " & _
        " @Description , " & _
        " @Map , " & _
        " @SpecialMapID , " & _
        " @UseSpecialMap , " & _
        " @GroupID , " & _
        " @NeverClose , " & _
        " @PrivateItem , " & _
        " @UserID , " & _
        " @Sequence )"

        Dim cmd As New OleDbCommand(DataStr, SqlConnection)


        cmd.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
        ' With NoNewGuid False a fresh key is generated and written back to MapID so the caller
        ' can later Fetch or Update the new row; with it True the existing MapID is reused, which
        ' lets ImportDataView keep source keys.
        If Not NoNewGuid Then
            Dim g As Guid = Guid.NewGuid()
            cmd.Parameters("MapID").Value = g
            MapID = g
        Else
            cmd.Parameters("MapID").Value = MapID
        End If

        cmd.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        cmd.Parameters("Name").Size = 50
        If Name <> "" Then
            cmd.Parameters("Name").Value = Name
        Else
            cmd.Parameters("Name").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        cmd.Parameters("Description").Size = 0
        If Description <> "" Then
            cmd.Parameters("Description").Value = Description
        Else
            cmd.Parameters("Description").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDbParameter("Map", OleDbType.VarWChar))
        cmd.Parameters("Map").Size = 250
        If Map <> "" Then
            cmd.Parameters("Map").Value = Map
        Else
            cmd.Parameters("Map").Value = DBNull.Value
        End If

        cmd.Parameters.Add(New OleDbParameter("SpecialMapID", OleDbType.[Integer]))
        cmd.Parameters("SpecialMapID").Value = SpecialMapID
        cmd.Parameters.Add(New OleDbParameter("UseSpecialMap", OleDbType.[Boolean]))
        cmd.Parameters("UseSpecialMap").Value = UseSpecialMap
        cmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        cmd.Parameters("GroupID").Value = GroupID
        cmd.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.[Boolean]))
        cmd.Parameters("NeverClose").Value = NeverClose
        cmd.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.[Boolean]))
        cmd.Parameters("PrivateItem").Value = PrivateItem
        cmd.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))
        cmd.Parameters("UserID").Value = UserID
        cmd.Parameters.Add(New OleDbParameter("Sequence", OleDbType.[Integer]))
        cmd.Parameters("Sequence").Value = Sequence

        ' Only ExecuteNonQuery is guarded, so errors raised while getting the connection or the
        ' sequence are not turned into a False return.
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As OleDbException
            Dim tmp As String = ex.Message
            ErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads the row with the given key into the properties. Clear runs first, so NULL columns keep
    ''' their defaults rather than values from an earlier fetch. Returns True only when exactly one
    ''' row matches; no row or no table returns False, and only OleDbException is caught.
    ''' </summary>
    Public Function Fetch(ByVal MapID As Guid) As Boolean


        Try
            Clear()
            OpenConnection()

            Dim SqlCom As New OleDbCommand
            SqlCom.Connection = SqlConnection
            SqlCom.CommandType = CommandType.Text

            Dim DvwMap As DataView
            Dim MyDataSet As DataSet
            Dim mSQL As String
            Dim Dat As OleDbDataAdapter

            ' Stored directly in the field because inside this method MapID names the ByVal
            ' parameter; the later assignment from the row's MapID therefore changes only the
            ' parameter.
            _MapID = MapID
            mSQL = "Select * From Map where " & vbTab & "MapID = @MapID"

            SqlCom = New OleDbCommand(mSQL, SqlConnection)
            SqlCom.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
            SqlCom.Parameters("MapID").Value = MapID
            Dat = New OleDbDataAdapter(SqlCom)
            MyDataSet = New DataSet

            Dat.Fill(MyDataSet)

            If MyDataSet.Tables.Count > 0 Then
                DvwMap = MyDataSet.Tables(0).DefaultView

                If DvwMap.Count = 1 Then

                    If Not IsDBNull(DvwMap.Item(0).Item("MapID")) Then
                        Dim converter As New GuidConverter
                        MapID = New Guid(converter.ConvertToString(DvwMap.Item(0).Item("MapID")))
                    End If


                    If Not IsDBNull(DvwMap.Item(0).Item("Name")) Then
                        Name = Convert.ToString(DvwMap.Item(0).Item("Name"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("Description")) Then
                        Description = Convert.ToString(DvwMap.Item(0).Item("Description"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("Map")) Then
                        Map = Convert.ToString(DvwMap.Item(0).Item("Map"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("SpecialMapID")) Then
                        ' Read as Int32 into a Long property; a stored value outside the 32-bit
                        ' range throws OverflowException, which the OleDbException handler does
                        ' not catch.
                        SpecialMapID = Convert.ToInt32(DvwMap.Item(0).Item("SpecialMapID"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("UseSpecialMap")) Then
                        UseSpecialMap = Convert.ToBoolean(DvwMap.Item(0).Item("UseSpecialMap"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("GroupID")) Then
                        Dim converter As New GuidConverter
                        GroupID = New Guid(converter.ConvertToString(DvwMap.Item(0).Item("GroupID")))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("NeverClose")) Then
                        NeverClose = Convert.ToBoolean(DvwMap.Item(0).Item("NeverClose"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("PrivateItem")) Then
                        PrivateItem = Convert.ToBoolean(DvwMap.Item(0).Item("PrivateItem"))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("UserID")) Then
                        Dim converter As New GuidConverter
                        UserID = New Guid(converter.ConvertToString(DvwMap.Item(0).Item("UserID")))
                    End If

                    If Not IsDBNull(DvwMap.Item(0).Item("Sequence")) Then
                        Sequence = Convert.ToInt32(DvwMap.Item(0).Item("Sequence"))
                    End If

                    Dim Crp As New CryptoCore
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
    ''' Checks lengths only. A 51-character Name returns False with the Name message, and because
    ''' Name is checked before Map, only that message is kept when both are too long. The getters
    ''' turn Nothing into "", so Length never meets Nothing.
    ''' </summary>
    Public Function CheckData() As Boolean
        If Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If

        If Map.Length > 250 Then
            ErrorMessage = "Map can have maximum 250 characters"
            Return False
        End If
        Return True
    End Function
Property MapID() As Guid
Get
    Return _MapID
End Get
Set(ByVal Value As Guid)
    _MapID = Value
End Set
End Property

''' <summary>
''' The getter writes "" into the field when it holds Nothing, so the property never returns
''' Nothing; the same pattern is used for Description and Map.
''' </summary>
Property Name() As String
Get
    If _Name = Nothing Then _Name = ""
    Return _Name
End Get
Set(ByVal Value As String)
    _Name = Value
End Set
End Property

Property Description() As String
Get
    If _Description = Nothing Then _Description = ""
    Return _Description
End Get
Set(ByVal Value As String)
    _Description = Value
End Set
End Property

Property Map() As String
Get
    If _Map = Nothing Then _Map = ""
    Return _Map
End Get
Set(ByVal Value As String)
    _Map = Value
End Set
End Property

Property SpecialMapID() As Long
Get
    Return _SpecialMapID
End Get
Set(ByVal Value As Long)
    _SpecialMapID = Value
End Set
End Property

Property UseSpecialMap() As Boolean
Get
    Return _UseSpecialMap
End Get
Set(ByVal Value As Boolean)
    _UseSpecialMap = Value
End Set
End Property

Property GroupID() As Guid
Get
    Return _GroupID
End Get
Set(ByVal Value As Guid)
    _GroupID = Value
End Set
End Property

Property NeverClose() As Boolean
Get
    Return _NeverClose
End Get
Set(ByVal Value As Boolean)
    _NeverClose = Value
End Set
End Property

Property PrivateItem() As Boolean
Get
    Return _PrivateItem
End Get
Set(ByVal Value As Boolean)
    _PrivateItem = Value
End Set
End Property

Property UserID() As Guid
Get
    Return _UserID
End Get
Set(ByVal Value As Guid)
    _UserID = Value
End Set
End Property

Property Sequence() As Long
Get
    Return _Sequence
End Get
Set(ByVal Value As Long)
    _Sequence = Value
End Set
End Property



    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row of Map without the user filter that GetListMap applies, and leaves
    ''' GlDataView as it was, so DvwMap keeps showing the old rows until ResetList.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Dim DataStr As String
        Try
            OpenConnection()


            DataStr = "Delete * From Map "

            Dim cmd As New OleDbCommand(DataStr, SqlConnection)
            cmd.ExecuteNonQuery()
            Return True
        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the current MapID; a key with no row still returns True, since the affected-row
    ''' count is ignored, and the cached list is not refreshed.
    ''' </summary>
    Public Function Delete() As Boolean
        Dim DataStr As String
        Try
            OpenConnection()


            DataStr = "Delete From Map Where "

            DataStr &= " MapID = @MapID"

            Dim cmd As New OleDbCommand(DataStr, SqlConnection)

            cmd.Parameters.Add(New OleDbParameter("MapID", OleDbType.Guid, 8, "MapID"))
            cmd.Parameters("MapID").Value = MapID

            cmd.ExecuteNonQuery()
            Return True
        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the maximum MapID converted to Int32 when the query yields one row and 0 for any
    ''' other row count; if no table comes back or any exception occurs, the function's default 0 is
    ''' returned.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            Dim SqlCom As New OleDbCommand
            Dim DvwMap As DataView
            OpenConnection()

            SqlCom.Connection = SqlConnection
            SqlCom.CommandType = CommandType.Text

            Dim MyDataSet As DataSet
            Dim mSQL As String
            Dim Dat As OleDbDataAdapter

            mSQL = "Select Max(MapID) as MaxID From Map"
            SqlCom = New OleDbCommand(mSQL, SqlConnection)
            Dat = New OleDbDataAdapter(SqlCom)
            MyDataSet = New DataSet

            Dat.Fill(MyDataSet)

            If MyDataSet.Tables.Count > 0 Then
                DvwMap = MyDataSet.Tables(0).DefaultView

                If DvwMap.Count = 1 Then
                    GetNewId = Convert.ToInt32(DvwMap.Item(0).Item("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Works on the cached list. When it is empty, defaults are set and the current properties are
    ''' inserted as a new row, returning AddNew's result; otherwise the first row in the view's
    ''' current order is fetched. After GetNewSequence has sorted the cache, that is the row with
    ''' the lowest Sequence.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwMap.Count = 0 Then
            ' Only SpecialMapID and Sequence are reset, so the other properties keep whatever they
            ' held before the insert.
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(New Guid(Convert.ToString(DvwMap(0)("MapID"))))
        End If
    End Function

    ''' <summary>
    ''' Sets SpecialMapID and Sequence to 0; Clear calls it after blanking everything.
    ''' </summary>
    Public Sub GetDefaulValues()
        SpecialMapID = 0
        Sequence = 0
    End Sub

    ''' <summary>
    ''' Puts every property back to its empty value: Guid.Empty for the keys, "" for text, and
    ''' Nothing, which is 0 for the Long properties and False for the Boolean ones.
    ''' </summary>
    Public Sub Clear()
        MapID = Guid.Empty
        Name = ""
        Description = ""
        Map = ""
        SpecialMapID = Nothing
        UseSpecialMap = Nothing
        GroupID = Guid.Empty
        NeverClose = Nothing
        PrivateItem = Nothing
        UserID = Guid.Empty
        Sequence = Nothing

        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub


    ''' <summary>
    ''' Reloads the cache through GetListMap with the current SqlSpecial and user filter but no
    ''' Criteria.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMap()
    End Sub

    ''' <summary>
    ''' The first read loads the list, and later reads return the same cached view; assigning to the
    ''' property only shows a message box and leaves the cache unchanged.
    ''' </summary>
    Property DvwMap() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListMap()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' The next display position is the highest Sequence in the table plus one, also for a
    ''' non-administrator who sees only some rows. For example, values 1, 2 and 5 give 6, and an
    ''' empty table gives 1. On any error a message box is shown and 0 is returned.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            ' This sorts the shared cached view, so FetchFirst and every other reader of DvwMap
            ' see it in Sequence order afterwards.
            GlDataView.Sort = "Sequence"
            Return NewSequence("Map")
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Function
        End Try


    End Function


    ''' <summary>
    ''' Reports whether any row in the whole table, without the user filter, has a Name equal to the
    ''' argument in the database's comparison. The argument shadows the Name property, and Nothing
    ''' is searched as "". Any exception ends in the function's default False, the same answer as no
    ''' match.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean
        Try
            OpenConnection()
            Dim SqlCom As New OleDbCommand
            SqlCom.Connection = SqlConnection
            SqlCom.CommandType = CommandType.Text

            Dim ds As DataSet
            Dim mSQL As String
            Dim Dat As OleDbDataAdapter

            mSQL = "Select [Name] From Map where Name = @Name"

            SqlCom = New OleDbCommand(mSQL, SqlConnection)
            SqlCom.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            SqlCom.Parameters("Name").Value = If(Name, "")
            Dat = New OleDbDataAdapter(SqlCom)
            ds = New DataSet

            Dat.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch

        End Try
    End Function
    ''' <summary>
    ''' Returns each group that at least one Map row points to, once, ordered by GroupName. For
    ''' example, three maps in group A and one in B give the rows A and B, and a group with no map
    ''' is dropped by the inner join. Returns Nothing if no table is produced.
    ''' </summary>
    Public Function GetGroupName() As DataView
        OpenConnection()
        Dim SqlCom As New OleDbCommand
        Dim Dat As OleDbDataAdapter
        Dim MyDataSet As DataSet
        Dim mSQL As String
        Dim Hash As New Hashtable


        SqlCom.Connection = SqlConnection
        SqlCom.CommandType = CommandType.Text


        mSQL = " Select Groups.GroupID, GroupName From  Groups  "
        mSQL &= " Inner join  Map  on Map.GroupID = Groups.GroupID "
        mSQL &= " Group by Groups.GroupID, GroupName order by GroupName"

        SqlCom = New OleDbCommand(mSQL, SqlConnection)
        Dat = New OleDbDataAdapter(SqlCom)
        MyDataSet = New DataSet

        Dat.Fill(MyDataSet)

        If MyDataSet.Tables.Count > 0 Then
            Return MyDataSet.Tables(0).DefaultView
        End If

    End Function

    ''' <summary>
    ''' For each source row the key is read and Fetch is tried first, so a row whose key already
    ''' exists is skipped and stored data is never overwritten. Otherwise Fetch has already cleared
    ''' the properties, and only columns that exist and are not NULL are copied before AddNew
    ''' inserts the row; AddNew's result is not checked.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)

        ' Stays True for the whole loop so AddNew reuses each source key, and is set back also
        ' when an exception leaves the loop.
        NoNewGuid = True
        Try
        For i As Integer = 0 To Dvw.Count - 1
            ' A NULL or malformed MapID makes New Guid throw here, which ends the import with the
            ' earlier rows already inserted.
            MapID = New Guid(Convert.ToString(Dvw(i)("MapID")))
            ' Fetch also returns False on an OleDbException, so a read error is treated like a
            ' missing key. The key survives the Clear inside Fetch because Fetch stores it in
            ' _MapID after clearing.
            If Not Fetch(MapID) Then

                If FieldExist("MapID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("MapID")) Then MapID = New Guid(Convert.ToString(Dvw(i)("MapID")))
                End If

                If FieldExist("Name", Dvw) Then
                    ' With Option Strict Off, CType converts the column value at run time; a value
                    ' that cannot be converted throws and stops the import.
                    If Not IsDBNull(Dvw(i)("Name")) Then Name = CType(Dvw(i)("Name"), String)
                End If

                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Description")) Then Description = CType(Dvw(i)("Description"), String)
                End If

                If FieldExist("Map", Dvw) Then
                    If Not IsDBNull(Dvw(i)("Map")) Then Map = CType(Dvw(i)("Map"), String)
                End If

                If FieldExist("SpecialMapID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("SpecialMapID")) Then SpecialMapID = CType(Dvw(i)("SpecialMapID"), Long)
                End If

                If FieldExist("UseSpecialMap", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UseSpecialMap")) Then UseSpecialMap = CType(Dvw(i)("UseSpecialMap"), Boolean)
                End If

                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("GroupID")) Then GroupID = New Guid(Convert.ToString(Dvw(i)("GroupID")))
                End If

                If FieldExist("NeverClose", Dvw) Then
                    If Not IsDBNull(Dvw(i)("NeverClose")) Then NeverClose = CType(Dvw(i)("NeverClose"), Boolean)
                End If

                If FieldExist("PrivateItem", Dvw) Then
                    If Not IsDBNull(Dvw(i)("PrivateItem")) Then PrivateItem = CType(Dvw(i)("PrivateItem"), Boolean)
                End If

                If FieldExist("UserID", Dvw) Then
                    If Not IsDBNull(Dvw(i)("UserID")) Then UserID = New Guid(Convert.ToString(Dvw(i)("UserID")))
                End If

                If FieldExist("Sequence", Dvw) Then
                    ' AddNew replaces this copied Sequence with a fresh value from GetNewSequence.
                    If Not IsDBNull(Dvw(i)("Sequence")) Then Sequence = CType(Dvw(i)("Sequence"), Long)
                End If


                AddNew()
            End If
        Next
        Finally
        NoNewGuid = False
        End Try
    End Function


    ''' <summary>
    ''' Compares the names of the underlying table's columns ignoring case, so "mapid" finds a
    ''' column named MapID.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean

        For i As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns.Item(i).ColumnName.ToUpper Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property
End Class
