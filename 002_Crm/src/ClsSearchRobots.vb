' Holds one SearchRobots record in its properties and moves it to and from the database through
' OLE DB. Fetch loads a row by its Guid key, AddNew inserts the current values, Update writes them
' back under SearchRobotsID, and Delete removes that row. AddNew and Update first pass CheckData,
' and the methods that build their own commands first replace SqlConnection through
' OpenConnection. A cached DataView, filled by GetListSearchRobots and read through
' DvwSearchRobots, backs FetchFirst and the Sequence numbering done before each insert.
' ImportDataView copies rows from another DataView through Fetch and AddNew, and ErrorMessage
' keeps the text of the last failure.
#Region " Imports "

Imports System.Data.OleDb
Imports NorviTia.Validators
Imports System.ComponentModel

#End Region

Public Class ClsSearchRobots

#Region " Data Access Code "

    Public XmlFileName As String
    ''' <summary>
    ''' Cached list shared by GetListSearchRobots, ResetList, DvwSearchRobots, FetchFirst and
    ''' GetNewSequence. Any call of GetListSearchRobots replaces it, including a call with a filter.
    ''' </summary>
    Private GlDataView As DataView

    'Declaracion de las variables

    Private _SearchRobotsID As Guid

    ''' <summary>
    ''' The string fields start as empty strings, and their getters turn Nothing back into one, so
    ''' CheckData can read Length without a null check.
    ''' </summary>
    Private _Name As String = ""

    Private _Url As String = ""

    Private _GroupID As Guid

    Private _RemoveTabs As Boolean

    Private _AutoLoad As Boolean

    Private _OpenLinksNewScreen As Boolean

    Private _TitleTag As String = ""

    Private _NeverClose As Boolean

    Private _PrivateItem As Boolean

    Private _UserID As Guid

    Private _Sequence As Long

    Private _Description As String = ""

    ''' <summary>
    ''' Replaced by a fresh GetConnection result on each OpenConnection call, so a connection
    ''' assigned from outside is not kept past the next method that builds a command.
    ''' </summary>
    Public SqlConnection As New OleDbConnection

    ''' <summary>
    ''' Text of the last failure from CheckData or an OleDbException. It is never cleared on
    ''' success, so read it only after a method returned False.
    ''' </summary>
    Public ErrorMessage As String

    Public TheConnectionString As String

    ''' <summary>
    ''' Returns True when the table has at least one row. With no row the function reaches its end
    ''' and returns the Boolean default False, and an exception from Query also gives False. The
    ''' query does not go through the non-administrator rewrite used in GetListSearchRobots.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try

            Dim Dvw As DataView = Query("Select Top 1 SearchRobotsID from SearchRobots")

            If Dvw.Count > 0 Then

                Return True

            End If

        Catch

            Return False

        End Try

    End Function

    ''' <summary>
    ''' When not empty, replaces the whole base SELECT of GetListSearchRobots. A Criteria given
    ''' there is still appended after " Where ", so the replacement text must be able to take that
    ''' clause.
    ''' </summary>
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
    ''' Builds the list query, runs it, and stores the result in the cached view as well as
    ''' returning it. The result stays Nothing if the DataSet gets no table.
    ''' </summary>
    Public Function GetListSearchRobots(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()

        Dim StSql As String

        Dim DvwReturn As DataView

        Dim SqlCommand As New OleDbCommand

        Dim MyDataView As DataView = Nothing

        SqlCommand.Connection = SqlConnection

        SqlCommand.CommandType = CommandType.Text

        'Hay que tener en cuenta el tema de los permisos

        If SqlSpecial = "" Then

            StSql = "Select  SearchRobots.* "

            StSql = StSql & ", Groups.GroupName as GroupsGroupName "

            StSql = StSql & " From  SearchRobots "

            ' The left join keeps robots whose GroupID matches no group. For those rows
            ' GroupsGroupName is DBNull.
            StSql = StSql & " left join  Groups on SearchRobots.GroupID = Groups.GroupID "

        Else

            StSql = SqlSpecial

        End If

        If Criteria <> "" Then

            ' Criteria is raw SQL appended as it is. For example, "SearchRobots.AutoLoad = True"
            ' ends the statement with " Where SearchRobots.AutoLoad = True".
            StSql = StSql & " Where " & Criteria

        End If

        ' For non-administrators the statement is handed to ClsCriteria with the SearchRobots
        ' table and its key column, and its SqlOutput is the text that runs.
        If user.Administrator = False Then

            Dim Crit As New ClsCriteria(StSql)

            Crit.AddWhere("SearchRobots", "SearchRobotsID")

            StSql = Crit.SqlOutput

        End If

        SqlCommand.CommandText = StSql

        Dim DtAdapter As New OleDbDataAdapter(SqlCommand)

        Dim ObjDataSet As New DataSet

        DtAdapter.Fill(ObjDataSet)

        If ObjDataSet.Tables.Count > 0 Then

            MyDataView = ObjDataSet.Tables(0).DefaultView

        End If

        ' Because the view is stored here, a filtered call also narrows what DvwSearchRobots and
        ' FetchFirst see until ResetList reloads the full list.
        GlDataView = MyDataView

        DvwReturn = MyDataView

        Return DvwReturn

    End Function

    ''' <summary>
    ''' Called at the start of each method that builds a command, so those commands use the
    ''' connection GetConnection returns at that moment.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = GetConnection()
    End Sub

    ''' <summary>
    ''' Writes every property to the row whose key is SearchRobotsID. Returns False with
    ''' ErrorMessage set when CheckData fails or the provider raises an OleDbException. True only
    ''' means the statement ran, even if no row matched the key.
    ''' </summary>
    Public Function Update() As Boolean

        'Tenemos que realizar todas las validaciones

        'de los datos de esta clase.

        If CheckData() = False Then

            Return False

        End If

        Try
            Dim MyCrypto As New CommonLib.CryptoCore

            OpenConnection()

            Dim Sql As String

            Sql = "Update SearchRobots Set"

            Sql = Sql & "[Name] = @Name,"

            Sql = Sql & "[Url] = @Url,"

            Sql = Sql & "[GroupID] = @GroupID,"

            Sql = Sql & "[RemoveTabs] = @RemoveTabs,"

            Sql = Sql & "[AutoLoad] = @AutoLoad,"

            Sql = Sql & "[OpenLinksNewScreen] = @OpenLinksNewScreen,"

            Sql = Sql & "[TitleTag] = @TitleTag,"

            Sql = Sql & "[NeverClose] = @NeverClose,"

            Sql = Sql & "[PrivateItem] = @PrivateItem,"

            Sql = Sql & "[UserID] = @UserID,"

            Sql = Sql & "[Sequence] = @Sequence,"

            Sql = Sql & "[Description] = @Description"

            Sql = Sql & " Where [SearchRobotsID] = @SearchRobotsID"

            Dim StSql As String = Sql

            ' OLE DB binds parameters by position, not by name. The Parameters.Add calls below
            ' must therefore stay in the same order as the @ placeholders above, with
            ' SearchRobotsID last for the Where clause.
            Dim MyComm As New OleDbCommand(StSql, SqlConnection)

            MyComm.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))

            MyComm.Parameters("Name").Size = 50

            ' Empty strings are stored as NULL. Fetch skips NULL columns and keeps the cleared
            ' value, so "" saved here reads back as "".
            If Name <> "" Then

                MyComm.Parameters("Name").Value = Name

            Else

                MyComm.Parameters("Name").Value = DBNull.Value

            End If

            MyComm.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))

            MyComm.Parameters("Url").Size = 250

            If Url <> "" Then

                MyComm.Parameters("Url").Value = Url

            Else

                MyComm.Parameters("Url").Value = DBNull.Value

            End If

            ' Guid values are passed unchanged, without the NULL mapping used for the strings.
            MyComm.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))

            MyComm.Parameters("GroupID").Value = GroupID

            MyComm.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))

            MyComm.Parameters("RemoveTabs").Value = RemoveTabs

            MyComm.Parameters.Add(New OleDbParameter("AutoLoad", OleDbType.Boolean))

            MyComm.Parameters("AutoLoad").Value = AutoLoad

            MyComm.Parameters.Add(New OleDbParameter("OpenLinksNewScreen", OleDbType.Boolean))

            MyComm.Parameters("OpenLinksNewScreen").Value = OpenLinksNewScreen

            MyComm.Parameters.Add(New OleDbParameter("TitleTag", OleDbType.VarWChar))

            ' The sizes 50, 250 and 10 match the length limits that CheckData enforces before this
            ' point.
            MyComm.Parameters("TitleTag").Size = 10

            If TitleTag <> "" Then

                MyComm.Parameters("TitleTag").Value = TitleTag

            Else

                MyComm.Parameters("TitleTag").Value = DBNull.Value

            End If

            MyComm.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))

            MyComm.Parameters("NeverClose").Value = NeverClose

            MyComm.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))

            MyComm.Parameters("PrivateItem").Value = PrivateItem

            MyComm.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))

            MyComm.Parameters("UserID").Value = UserID

            MyComm.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))

            MyComm.Parameters("Sequence").Value = Sequence

            MyComm.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))

            ' Size 0 lets the length come from the value, and CheckData sets no limit for
            ' Description.
            MyComm.Parameters("Description").Size = 0

            If Description <> "" Then

                MyComm.Parameters("Description").Value = Description

            Else

                MyComm.Parameters("Description").Value = DBNull.Value

            End If

            MyComm.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))

            MyComm.Parameters("SearchRobotsID").Value = SearchRobotsID

            MyComm.ExecuteNonQuery()

            Return True
        Catch OleEx As OleDbException

            ErrorMessage = OleEx.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Inserts the current properties as a new row. Validation and the new Sequence come before the
    ''' SQL is built. Returns False with ErrorMessage on a CheckData failure or on an OleDbException
    ''' from the insert; exceptions raised while the command is being built are not caught here.
    ''' </summary>
    Public Function AddNew() As Boolean
        'Tenemos que realizar todas las validaciones
        'de los datos de esta clase.
        If CheckData() = False Then

            Return False

        End If

        Dim MyCrypto As New CommonLib.CryptoCore
        OpenConnection()
        ' Overwrites any Sequence set by the caller, including one copied by ImportDataView. If
        ' GetNewSequence fails it yields 0, and 0 is inserted.
        Sequence = GetNewSequence()

        Dim Sql As String

        Sql = "Insert Into SearchRobots ("

        Sql = Sql & "  [SearchRobotsID]"

        Sql = Sql & ",  [Name]"

        Sql = Sql & ",  [Url]"

        Sql = Sql & ",  [GroupID]"

        Sql = Sql & ",  [RemoveTabs]"

        Sql = Sql & ",  [AutoLoad]"

        Sql = Sql & ",  [OpenLinksNewScreen]"

        Sql = Sql & ",  [TitleTag]"

        Sql = Sql & ",  [NeverClose]"

        Sql = Sql & ",  [PrivateItem]"

        Sql = Sql & ",  [UserID]"

        Sql = Sql & ",  [Sequence]"

        Sql = Sql & ",  [Description])"

        Sql = Sql & "Values ("

        Sql = Sql & " @SearchRobotsID "

        Sql = Sql & ",  @Name "

        Sql = Sql & ",  @Url "

        Sql = Sql & ",  @GroupID "

        Sql = Sql & ",  @RemoveTabs "

        Sql = Sql & ",  @AutoLoad "

        Sql = Sql & ",  @OpenLinksNewScreen "

        Sql = Sql & ",  @TitleTag "

        Sql = Sql & ",  @NeverClose "

        Sql = Sql & ",  @PrivateItem "

        Sql = Sql & ",  @UserID "

        Sql = Sql & ",  @Sequence "

        Sql = Sql & ",  @Description )"

        Dim StSql As String = Sql

        ' Placeholders are bound by position, so the parameters below follow the order of the
        ' Values list, starting with SearchRobotsID.
        Dim MyComm As New OleDbCommand(StSql, SqlConnection)

        MyComm.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))

        ' With NoNewGuid False, a new Guid is generated and written back to SearchRobotsID, so a
        ' later Update or Delete addresses the inserted row.
        If NoNewGuid = True Then

            MyComm.Parameters("SearchRobotsID").Value = SearchRobotsID

        Else

            Dim MyGuid As Guid

            MyGuid = Guid.NewGuid

            MyComm.Parameters("SearchRobotsID").Value = MyGuid

            SearchRobotsID = MyGuid

        End If

        MyComm.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))

        MyComm.Parameters("Name").Size = 50

        If Name <> "" Then

            MyComm.Parameters("Name").Value = Name

        Else

            MyComm.Parameters("Name").Value = DBNull.Value

        End If

        MyComm.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))

        MyComm.Parameters("Url").Size = 250

        If Url <> "" Then

            MyComm.Parameters("Url").Value = Url

        Else

            MyComm.Parameters("Url").Value = DBNull.Value

        End If

        MyComm.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))

        MyComm.Parameters("GroupID").Value = GroupID

        MyComm.Parameters.Add(New OleDbParameter("RemoveTabs", OleDbType.Boolean))

        MyComm.Parameters("RemoveTabs").Value = RemoveTabs

        MyComm.Parameters.Add(New OleDbParameter("AutoLoad", OleDbType.Boolean))

        MyComm.Parameters("AutoLoad").Value = AutoLoad

        MyComm.Parameters.Add(New OleDbParameter("OpenLinksNewScreen", OleDbType.Boolean))

        MyComm.Parameters("OpenLinksNewScreen").Value = OpenLinksNewScreen

        MyComm.Parameters.Add(New OleDbParameter("TitleTag", OleDbType.VarWChar))

        MyComm.Parameters("TitleTag").Size = 10

        If TitleTag <> "" Then

            MyComm.Parameters("TitleTag").Value = TitleTag

        Else

            MyComm.Parameters("TitleTag").Value = DBNull.Value

        End If

        MyComm.Parameters.Add(New OleDbParameter("NeverClose", OleDbType.Boolean))

        MyComm.Parameters("NeverClose").Value = NeverClose

        MyComm.Parameters.Add(New OleDbParameter("PrivateItem", OleDbType.Boolean))

        MyComm.Parameters("PrivateItem").Value = PrivateItem

        MyComm.Parameters.Add(New OleDbParameter("UserID", OleDbType.Guid, 8, "UserID"))

        MyComm.Parameters("UserID").Value = UserID

        MyComm.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))

        MyComm.Parameters("Sequence").Value = Sequence

        MyComm.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))

        MyComm.Parameters("Description").Size = 0

        If Description <> "" Then

            MyComm.Parameters("Description").Value = Description

        Else

            MyComm.Parameters("Description").Value = DBNull.Value

        End If

        Try

            MyComm.ExecuteNonQuery()

            Return True

        Catch OleEx As OleDbException

            Dim Message As String

            Message = OleEx.Message

            ErrorMessage = OleEx.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Loads the row with the given key into the properties. Returns True only for exactly one
    ''' matching row. No row, several rows, no table (the function then reaches its end) or an
    ''' OleDbException all give False.
    ''' </summary>
    Public Function Fetch(ByVal SearchRobotsID As Guid) As Boolean

        Try
            ' Clear runs first, so a column that is NULL keeps its cleared value.
            Clear()

            OpenConnection()

            Dim SqlCommand As New OleDbCommand

            SqlCommand.Connection = SqlConnection

            SqlCommand.CommandType = CommandType.Text

            ' The requested key is stored before the query runs. After a miss, SearchRobotsID
            ' still holds it while every other property is cleared, and ImportDataView builds its
            ' new row on that state.
            _SearchRobotsID = SearchRobotsID

            Dim Sql As String

            Sql = "Select * From SearchRobots where 	SearchRobotsID = @SearchRobotsID"

            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))

            SqlCommand.Parameters("SearchRobotsID").Value = SearchRobotsID

            Dim DtAdapter As New OleDbDataAdapter(SqlCommand)

            Dim ObjDataSet As New DataSet

            DtAdapter.Fill(ObjDataSet)

            If ObjDataSet.Tables.Count > 0 Then

                Dim ObjTbl As DataTable = ObjDataSet.Tables(0)

                Dim Dvw As DataView = ObjTbl.DefaultView

                If Dvw.Count = 1 Then

                    If Not IsDBNull(Dvw(0)("SearchRobotsID")) Then

                        Dim tmpGuidConverter As New System.ComponentModel.GuidConverter

                        ' The Guid is read back by converting the column value to its string form
                        ' and parsing that with New Guid.
                        SearchRobotsID = New Guid(tmpGuidConverter.ConvertToString(Dvw(0)("SearchRobotsID")))

                    End If

                    If Not IsDBNull(Dvw(0)("Name")) Then

                        Name = Convert.ToString(Dvw(0)("Name"))

                    End If

                    If Not IsDBNull(Dvw(0)("Url")) Then

                        Url = Convert.ToString(Dvw(0)("Url"))

                    End If

                    If Not IsDBNull(Dvw(0)("GroupID")) Then

                        Dim tmpGuidConverter As New System.ComponentModel.GuidConverter

                        GroupID = New Guid(tmpGuidConverter.ConvertToString(Dvw(0)("GroupID")))

                    End If

                    If Not IsDBNull(Dvw(0)("RemoveTabs")) Then

                        RemoveTabs = Convert.ToBoolean(Dvw(0)("RemoveTabs"))

                    End If

                    If Not IsDBNull(Dvw(0)("AutoLoad")) Then

                        AutoLoad = Convert.ToBoolean(Dvw(0)("AutoLoad"))

                    End If

                    If Not IsDBNull(Dvw(0)("OpenLinksNewScreen")) Then

                        OpenLinksNewScreen = Convert.ToBoolean(Dvw(0)("OpenLinksNewScreen"))

                    End If

                    If Not IsDBNull(Dvw(0)("TitleTag")) Then

                        TitleTag = Convert.ToString(Dvw(0)("TitleTag"))

                    End If

                    If Not IsDBNull(Dvw(0)("NeverClose")) Then

                        NeverClose = Convert.ToBoolean(Dvw(0)("NeverClose"))

                    End If

                    If Not IsDBNull(Dvw(0)("PrivateItem")) Then

                        PrivateItem = Convert.ToBoolean(Dvw(0)("PrivateItem"))

                    End If

                    If Not IsDBNull(Dvw(0)("UserID")) Then

                        Dim tmpGuidConverter As New System.ComponentModel.GuidConverter

                        UserID = New Guid(tmpGuidConverter.ConvertToString(Dvw(0)("UserID")))

                    End If

                    If Not IsDBNull(Dvw(0)("Sequence")) Then

                        ' Sequence is read as Int32 and widened into the Long property.
                        Sequence = Convert.ToInt32(Dvw(0)("Sequence"))

                    End If

                    If Not IsDBNull(Dvw(0)("Description")) Then

                        Description = Convert.ToString(Dvw(0)("Description"))

                    End If

                    Dim MyCrypto As New CommonLib.CryptoCore

                    Return True

                Else

                    Return False

                End If

            End If

        Catch OleEx As OleDbException

            ErrorMessage = OleEx.Message

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Checks only the string lengths the insert and update parameters use: Name up to 50, Url up
    ''' to 250 and TitleTag up to 10 characters. The first limit exceeded sets ErrorMessage and
    ''' returns False. For example, a 51-character Name fails before Url is looked at. Description
    ''' is not checked.
    ''' </summary>
    Public Function CheckData() As Boolean

        If Name.Length > 50 Then

            ErrorMessage = "Name can have maximum 50 characters"

            Return False

        End If

        If Url.Length > 250 Then

            ErrorMessage = "Url can have maximum 250 characters"

            Return False

        End If

        If TitleTag.Length > 10 Then

            ErrorMessage = "TitleTag can have maximum 10 characters"

            Return False

        End If

        Return True

    End Function

    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As Guid)

            _SearchRobotsID = value

        End Set
    End Property

    Public Property Name() As String
        Get
            ' In Visual Basic, a string compared with = Nothing is also True when it is "". This
            ' line therefore resets both cases to "", and the getter never returns Nothing.
            If _Name = Nothing Then
                _Name = ""
            End If
            Return _Name
        End Get
        Set(ByVal Value As String)

            _Name = value

        End Set
    End Property

    Public Property Url() As String
        Get
            ' Same Nothing-to-empty rule as Name.
            If _Url = Nothing Then
                _Url = ""
            End If
            Return _Url
        End Get
        Set(ByVal Value As String)

            _Url = value

        End Set
    End Property

    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal Value As Guid)

            _GroupID = value

        End Set
    End Property

    Public Property RemoveTabs() As Boolean
        Get
            Return _RemoveTabs
        End Get
        Set(ByVal Value As Boolean)

            _RemoveTabs = value

        End Set
    End Property

    Public Property AutoLoad() As Boolean
        Get
            Return _AutoLoad
        End Get
        Set(ByVal Value As Boolean)

            _AutoLoad = value

        End Set
    End Property

    Public Property OpenLinksNewScreen() As Boolean
        Get
            Return _OpenLinksNewScreen
        End Get
        Set(ByVal Value As Boolean)

            _OpenLinksNewScreen = value

        End Set
    End Property

    Public Property TitleTag() As String
        Get
            If _TitleTag = Nothing Then
                _TitleTag = ""
            End If
            Return _TitleTag
        End Get
        Set(ByVal Value As String)

            _TitleTag = value

        End Set
    End Property

    Public Property NeverClose() As Boolean
        Get
            Return _NeverClose
        End Get
        Set(ByVal Value As Boolean)

            _NeverClose = value

        End Set
    End Property

    Public Property PrivateItem() As Boolean
        Get
            Return _PrivateItem
        End Get
        Set(ByVal Value As Boolean)

            _PrivateItem = value

        End Set
    End Property

    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Guid)

            _UserID = value

        End Set
    End Property

    ''' <summary>
    ''' Declared Long, but written as an OLE DB Integer and read back with Convert.ToInt32.
    ''' </summary>
    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)

            _Sequence = value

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

            _Description = value

        End Set
    End Property

    Public Function BeforeUpdate() As Boolean

        Dim rtn As Boolean = True

        Return rtn
    End Function

    ''' <summary>
    ''' Removes every row of the table, with no key or permission filter, and returns True once the
    ''' statement runs. The cached list is not reloaded, so call ResetList to see the empty list.
    ''' </summary>
    Public Function DeleteAll() As Boolean

        Try
            OpenConnection()

            Dim Sql As String = "Delete * From SearchRobots "

            Dim StSql As String = Sql

            Dim MyComm As New OleDbCommand(StSql, SqlConnection)

            MyComm.ExecuteNonQuery()

            Return True
        Catch OleEx As OleDbException

            ErrorMessage = OleEx.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Deletes the row whose key equals the current SearchRobotsID, which Fetch or AddNew must have
    ''' set. True only means the statement ran; a key with no row still returns True.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()

            Dim Sql As String = "Delete From SearchRobots Where "

            Sql = Sql & " SearchRobotsID = @SearchRobotsID"

            Dim StSql As String = Sql

            Dim MyComm As New OleDbCommand(StSql, SqlConnection)

            MyComm.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))

            MyComm.Parameters("SearchRobotsID").Value = SearchRobotsID

            MyComm.ExecuteNonQuery()

            Return True
        Catch OleEx As OleDbException

            ErrorMessage = OleEx.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Returns 0, the Long default, when an exception is raised or the fill yields no table.
    ''' </summary>
    Private Function GetNewId() As Long

        Try
            OpenConnection()

            Dim SqlCommand As New OleDbCommand

            SqlCommand.Connection = SqlConnection

            SqlCommand.CommandType = CommandType.Text

            Dim Sql As String

            Sql = "Select Max(SearchRobotsID) as MaxID From SearchRobots"

            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            Dim DtAdapter As New OleDbDataAdapter(SqlCommand)

            Dim ObjDataSet As New DataSet

            DtAdapter.Fill(ObjDataSet)

            If ObjDataSet.Tables.Count > 0 Then

                Dim ObjTbl As DataTable = ObjDataSet.Tables(0)

                Dim Dvw As DataView = ObjTbl.DefaultView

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
    ''' Loads the first row of the cached list. When that list is empty, it resets Sequence, inserts
    ''' a new row from whatever the properties hold, and returns the insert result. Which row is
    ''' first depends on the cached view's order; after an AddNew, GetNewSequence has sorted the
    ''' view by Sequence.
    ''' </summary>
    Public Function FetchFirst() As Boolean

        If DvwSearchRobots.Count = 0 Then

            GetDefaulValues()

            Return AddNew()

        Else

            ' The key goes through its string form into New Guid, so the column must hold a value
            ' that parses as a Guid.
            Return Fetch(New Guid(DvwSearchRobots.Item(0)("SearchRobotsID").ToString()))

        End If

    End Function

    ''' <summary>
    ''' Only Sequence has a default here, and AddNew replaces it anyway with GetNewSequence.
    ''' </summary>
    Public Sub GetDefaulValues()
        Sequence = Convert.ToInt32(0)
    End Sub

    ''' <summary>
    ''' Puts every property back to its empty value. Fetch calls it before loading, so no value from
    ''' a previous record is left over.
    ''' </summary>
    Public Sub Clear()
        SearchRobotsID = Guid.Empty
        Name = ""
        Url = ""
        GroupID = Guid.Empty
        RemoveTabs = False
        AutoLoad = False
        OpenLinksNewScreen = False
        TitleTag = ""
        NeverClose = False
        PrivateItem = False
        UserID = Guid.Empty
        Sequence = 0
        Description = ""
        Call GetDefaulValues()
    End Sub

    Public Sub SaveAll()

    End Sub

    Public Sub ResetList()
        ' GetListSearchRobots already stores its result in GlDataView, so this assignment only
        ' repeats that.
        GlDataView = GetListSearchRobots("")
    End Sub

    ''' <summary>
    ''' Loads the full list on the first read, then returns the cached view until ResetList or
    ''' another GetListSearchRobots call replaces it.
    ''' </summary>
    Public Property DvwSearchRobots() As DataView
        Get

            If GlDataView Is Nothing Then

                GlDataView = GetListSearchRobots("")

            End If

            Return GlDataView

        End Get
        Set(ByVal Value As DataView)

            ' Assigned values are not stored; the setter only shows a message box.
            MsgBox("Unexpected")

        End Set
    End Property

    ''' <summary>
    ''' Returns the highest Sequence in the table plus one, e.g. stored values 1, 2 and 5 give 6;
    ''' an empty table gives 1. On an exception it shows the message and returns 0, the
    ''' Long default.
    ''' </summary>
    Private Function GetNewSequence() As Long

        Try
            ' Reloads the cached list. The highest Sequence is read from the whole table, also
            ' for a non-administrator, whose list holds only some rows.
            ResetList()

            OpenConnection()

            ' This Sort stays on the cached view, which does not yet hold the row AddNew is about
            ' to insert; call ResetList to see it.
            GlDataView.Sort = "Sequence"
            Return NewSequence("SearchRobots")

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Function

    #End Region

#Region " Other Functions "

    ''' <summary>
    ''' Returns True when at least one row has exactly this Name, which is passed as a parameter;
    ''' Nothing is searched as "". An exception leaves the empty Catch, so the function reaches its
    ''' end and returns False.
    ''' </summary>
    Public Function ExistsName(ByVal Name As String) As Boolean

        Try

            OpenConnection()

            Dim SqlCommand As New OleDbCommand

            SqlCommand.Connection = SqlConnection

            SqlCommand.CommandType = CommandType.Text

            Dim StSql As String = "Select [Name] From SearchRobots where [Name] = @Name"

            SqlCommand = New OleDbCommand(StSql, SqlConnection)

            SqlCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))

            SqlCommand.Parameters("Name").Value = If(Name, "")

            Dim DtAdapter As New OleDbDataAdapter(SqlCommand)

            Dim ObjDataSet As New DataSet

            DtAdapter.Fill(ObjDataSet)

            If ObjDataSet.Tables(0).Rows.Count > 0 Then

                Return True

            End If

            Return False

        Catch
        End Try
    End Function

    ''' <summary>
    ''' Lists each group used by at least one robot, once, sorted by GroupName. The inner join
    ''' leaves out groups that no robot points to. Returns Nothing if the fill yields no table.
    ''' </summary>
    Public Function GetGroupName() As DataView

        OpenConnection()

        Dim SqlCommand As New OleDbCommand

        Dim DvwReturn As DataView

        Dim SqlDictUsers As New Hashtable

        SqlCommand.Connection = SqlConnection

        SqlCommand.CommandType = CommandType.Text

        Dim Sql As String

        Sql = " Select Groups.GroupID, GroupName From  Groups  "

        Sql = Sql & " Inner join  SearchRobots  on SearchRobots.GroupID = Groups.GroupID  "

        Sql = Sql & " Group by Groups.GroupID, GroupName order by GroupName"

        SqlCommand = New OleDbCommand(Sql, SqlConnection)

        Dim DtAdapter As New OleDbDataAdapter(SqlCommand)

        Dim ObjDataSet As New DataSet

        DtAdapter.Fill(ObjDataSet)

        If ObjDataSet.Tables.Count > 0 Then

            DvwReturn = ObjDataSet.Tables(0).DefaultView

        End If

        Return DvwReturn

    End Function


    ''' <summary>
    ''' For each source row, Fetch is tried first, and only when it returns False (for instance when
    ''' the key is not stored yet) is a new row inserted. Rows Fetch finds are left untouched. Only
    ''' source columns that exist and are not NULL are copied, and the rest keep the values Fetch
    ''' cleared. Each AddNew result is ignored, so a failed insert only leaves ErrorMessage set.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        ' Makes AddNew keep each source ID instead of generating one. It is reset after the
        ' loop, also when an exception leaves it.
        NoNewGuid = True
        Try
        For i As Integer = 0 To Dvw.Count - 1
            ' The key is read without FieldExist or a NULL check, so every source row needs a
            ' SearchRobotsID that parses as a Guid. Otherwise the exception ends the import at
            ' that row, and the earlier rows stay inserted.
            SearchRobotsID = New Guid(Convert.ToString(Dvw.Item(i)("SearchRobotsID")))
            If Me.Fetch(SearchRobotsID) = False Then
				'inicio campo tipo key Guid
				If Me.FieldExist("SearchRobotsID", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("SearchRobotsID")) Then
						SearchRobotsID = New Guid(Convert.ToString(Dvw.Item(i)("SearchRobotsID")))
					End If
				End If
				'fin campo tipo key Guid
				'inicio campo tipo String
				If Me.FieldExist("Name", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("Name")) Then
						' The value is assigned through late binding, so it is converted to the
						' property type at run time. A value that cannot convert raises an
						' exception that stops the import.
						Name = Dvw.Item(i)("Name")
					End If
				End If
				'fin campo tipo String
				'inicio campo tipo String
				If Me.FieldExist("Url", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("Url")) Then
						Url = Dvw.Item(i)("Url")
					End If
				End If
				'fin campo tipo String
				'inicio campo tipo Guid
				If Me.FieldExist("GroupID", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("GroupID")) Then
						GroupID = New Guid(Convert.ToString(Dvw.Item(i)("GroupID")))
					End If
				End If
				'fin campo tipo Guid
				'inicio campo tipo Boolean
				If Me.FieldExist("RemoveTabs", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("RemoveTabs")) Then
						RemoveTabs = Dvw.Item(i)("RemoveTabs")
					End If
				End If
				'fin campo tipo Boolean
				'inicio campo tipo Boolean
				If Me.FieldExist("AutoLoad", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("AutoLoad")) Then
						AutoLoad = Dvw.Item(i)("AutoLoad")
					End If
				End If
				'fin campo tipo Boolean
				'inicio campo tipo Boolean
				If Me.FieldExist("OpenLinksNewScreen", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("OpenLinksNewScreen")) Then
						OpenLinksNewScreen = Dvw.Item(i)("OpenLinksNewScreen")
					End If
				End If
				'fin campo tipo Boolean
				'inicio campo tipo String
				If Me.FieldExist("TitleTag", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("TitleTag")) Then
						TitleTag = Dvw.Item(i)("TitleTag")
					End If
				End If
				'fin campo tipo String
				'inicio campo tipo Boolean
				If Me.FieldExist("NeverClose", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("NeverClose")) Then
						NeverClose = Dvw.Item(i)("NeverClose")
					End If
				End If
				'fin campo tipo Boolean
				'inicio campo tipo Boolean
				If Me.FieldExist("PrivateItem", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("PrivateItem")) Then
						PrivateItem = Dvw.Item(i)("PrivateItem")
					End If
				End If
				'fin campo tipo Boolean
				'inicio campo tipo Guid
				If Me.FieldExist("UserID", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("UserID")) Then
						UserID = New Guid(Convert.ToString(Dvw.Item(i)("UserID")))
					End If
				End If
				'fin campo tipo Guid
				'inicio campo tipo Int64
				If Me.FieldExist("Sequence", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("Sequence")) Then
						' The Sequence copied here is replaced inside AddNew by GetNewSequence.
						Sequence = Dvw.Item(i)("Sequence")
					End If
				End If
				'fin campo tipo Int64
				'inicio campo tipo String
				If Me.FieldExist("Description", Dvw) Then
					If Not IsDBNull(Dvw.Item(i)("Description")) Then
						Description = Dvw.Item(i)("Description")
					End If
				End If
				'fin campo tipo String
				Me.AddNew()
			End If
        Next
		Finally
		NoNewGuid = False
		End Try
    End Function

    ''' <summary>
    ''' Compares the name to each column of the view's table, ignoring case, and returns False after
    ''' the last column. For example, "url" matches a column named Url.
    ''' </summary>
    Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i As Integer = 0 To dvw.Table.Columns.Count - 1
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Read by AddNew to decide whether to keep SearchRobotsID or generate a new key.
    ''' ImportDataView sets it for the length of its loop.
    ''' </summary>
    Dim _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

#End Region

End Class
