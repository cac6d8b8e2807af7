' Maps one row of the UserGroups table onto an instance over OLE DB. Fetch reads a row by its Guid
' into private fields, the properties expose those fields, and AddNew, Update and Delete write
' them back with parameterized commands. Every database method first calls OpenConnection, which
' overwrites the public SqlConnection, so that connection is shared state that each call replaces.
' GetListUserGroups builds a DataView that is cached in GlDataView and backs DvwUserGroups and
' FetchFirst; ResetList rebuilds it. The write, fetch and delete methods catch OleDbException and
' report it through ErrorMessage and a False result instead of throwing.
Option Strict Off
Option Explicit On 

Imports System.Data.OleDb
Imports CommonLib
Imports System.ComponentModel

Public Class ClsUserGroups

#Region " Member variables "

    Public XmlFileName As String
    ''' <summary>
    ''' Cached list of rows. GetListUserGroups overwrites it on every call, including filtered
    ''' calls, and DvwUserGroups fills it lazily on first read.
    ''' </summary>
    Private GlDataView As DataView
    Private _UserGroupID As System.Guid
    Private _GroupName As String = ""
    Private _Description As String = ""
    Private _Administrator As Boolean
    Private _UserCanAddPrivateLinks As Boolean
    Private _ForbiddenIsAllowed As Boolean
    Private _EveryThingExceptThis As Boolean
    Private _Fixed As Boolean
    ''' <summary>
    ''' Replaced by OpenConnection at the start of each database method, so the instance created
    ''' here is swapped for the one GetConnection returns.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Set by CheckData and by caught OleDbExceptions. Nothing in this class resets it, so read it
    ''' only after a method has returned False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When non-empty, GetListUserGroups uses this text as the whole SELECT in place of its default
    ''' query.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' Backing field for NoNewGuid. AddNew reads it to decide whether to keep the current
    ''' UserGroupID or generate a new one.
    ''' </summary>
    Private _noNewguid As Boolean

#End Region

#Region " Misc Methods "

    ''' <summary>
    ''' Returns True only when the probe query yields at least one row. With zero rows the If is
    ''' skipped and the function returns its default False, and any exception also gives False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim dvw As DataView
            dvw = Query("Select Top 1 UserGroupID from UserGroups")
            If dvw.Count > 0 Then
                HasItems = True
                Exit Function
            End If
        Catch
            HasItems = False
        End Try
    End Function
#End Region

#Region " Read Only properties and methods "
    ''' <summary>
    ''' Criteria is still appended after this text with " Where ", so a special query given here
    ''' must be able to take a trailing Where clause.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    
    ''' <summary>
    ''' Criteria is raw SQL text, not a parameter. For example, Criteria "Administrator = True"
    ''' gives "Select  UserGroups.* From UserGroups  Where Administrator = True". The result also
    ''' replaces the cached list, so DvwUserGroups then shows the filtered rows. This method has no
    ''' exception handling, and it returns Nothing if the fill produced no table.
    ''' </summary>
    Public Function GetListUserGroups(Optional ByVal Criteria As String = "") As DataView
        Dim cmd As New OleDbCommand
        Dim dvw As DataView = Nothing
        Dim ds As DataSet
        Dim dat As OleDbDataAdapter
        Dim SqlSt As String
        OpenConnection()
        cmd.Connection = SqlConnection
        cmd.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            SqlSt = "Select  UserGroups.* "
            SqlSt = SqlSt & "From UserGroups "
        Else
            SqlSt = SqlSpecial
        End If

        If Criteria <> "" Then SqlSt = SqlSt & " Where " & Criteria
        cmd.CommandText = SqlSt
        dat = New OleDbDataAdapter(cmd)
        ds = New DataSet
        ' A DataAdapter opens a closed connection for the duration of Fill and closes it again,
        ' and it leaves an already open one open.
        dat.Fill(ds)

        If ds.Tables.Count > 0 Then
            dvw = ds.Tables(0).DefaultView
        End If
        GlDataView = dvw
        GetListUserGroups = dvw
    End Function

#End Region

#Region " Read/Write properties and methods "
    ''' <summary>
    ''' Only swaps in the connection object from GetConnection; this method itself never calls Open.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = GetConnection()
    End Sub

    ''' <summary>
    ''' Runs CheckData, then overwrites every column of the row whose UserGroupID matches the
    ''' current property. The affected-row count is ignored, so True is returned even when no row
    ''' matched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim SqlSt As String
        Dim Cmd As OleDbCommand

        If Not CheckData() Then Return False

        Try


            Dim aCrypto As New CryptoCore

            'Open the conection
            OpenConnection()
            'Update 

            SqlSt = "Update UserGroups Set"

            SqlSt = SqlSt & "[GroupName] = @GroupName,"
            SqlSt = SqlSt & "[Description] = @Description,"
            SqlSt = SqlSt & "[Administrator] = @Administrator,"
            SqlSt = SqlSt & "[UserCanAddPrivateLinks] = @UserCanAddPrivateLinks,"
            SqlSt = SqlSt & "[ForbiddenIsAllowed] = @ForbiddenIsAllowed,"
            SqlSt = SqlSt & "[EveryThingExceptThis] = @EveryThingExceptThis,"
            SqlSt = SqlSt & "[Fixed] = @Fixed"


            SqlSt = SqlSt & " Where [UserGroupID] = @UserGroupID"


            ' OleDbCommand binds parameters by position rather than by name, so they are added in
            ' the same order as the placeholders: the seven data columns first, then UserGroupID
            ' for the Where clause.
            Cmd = New OleDbCommand(SqlSt, SqlConnection)

            Cmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            Cmd.Parameters("GroupName").Size = 50
            ' An empty GroupName is written as NULL. Fetch turns NULL back into "" because it
            ' leaves the value cleared by Clear.
            If GroupName <> "" Then
                Cmd.Parameters("GroupName").Value = GroupName
            Else
                Cmd.Parameters("GroupName").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            Cmd.Parameters("Description").Size = 0
            If Description <> "" Then
                Cmd.Parameters("Description").Value = Description
            Else
                Cmd.Parameters("Description").Value = DBNull.Value
            End If
            Cmd.Parameters.Add(New OleDbParameter("Administrator", OleDbType.Boolean))
            Cmd.Parameters("Administrator").Value = Administrator
            Cmd.Parameters.Add(New OleDbParameter("UserCanAddPrivateLinks", OleDbType.Boolean))
            Cmd.Parameters("UserCanAddPrivateLinks").Value = UserCanAddPrivateLinks
            Cmd.Parameters.Add(New OleDbParameter("ForbiddenIsAllowed", OleDbType.Boolean))
            Cmd.Parameters("ForbiddenIsAllowed").Value = ForbiddenIsAllowed
            Cmd.Parameters.Add(New OleDbParameter("EveryThingExceptThis", OleDbType.Boolean))
            Cmd.Parameters("EveryThingExceptThis").Value = EveryThingExceptThis
            Cmd.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
            Cmd.Parameters("Fixed").Value = Fixed

            Cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            Cmd.Parameters("UserGroupID").Value = UserGroupID

            Cmd.ExecuteNonQuery()
            Return True
        Catch SqlExc As OleDbException
            Update = False
            ErrorMessage = SqlExc.Message
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current field values as a new row after CheckData passes. CheckData and
    ''' OpenConnection run outside the Try block, so only failures of ExecuteNonQuery are turned
    ''' into a False result.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False

        Dim aCrypto As New CryptoCore

        'Open the conection
        OpenConnection()
        'Add the new record
        Dim SqlSt As String
        SqlSt = "Insert Into UserGroups ("
        SqlSt = SqlSt & "  [UserGroupID],"
        SqlSt = SqlSt & "  [GroupName],"
        SqlSt = SqlSt & "  [Description],"
        SqlSt = SqlSt & "  [Administrator],"
        SqlSt = SqlSt & "  [UserCanAddPrivateLinks],"
        SqlSt = SqlSt & "  [ForbiddenIsAllowed],"
        SqlSt = SqlSt & "  [EveryThingExceptThis],"
        SqlSt = SqlSt & "  [Fixed])"

        SqlSt = SqlSt & "Values ("
        SqlSt = SqlSt & " @UserGroupID ,"
        SqlSt = SqlSt & "  @GroupName ,"
        SqlSt = SqlSt & "  @Description ,"
        SqlSt = SqlSt & "  @Administrator ,"
        SqlSt = SqlSt & "  @UserCanAddPrivateLinks ,"
        SqlSt = SqlSt & "  @ForbiddenIsAllowed ,"
        SqlSt = SqlSt & "  @EveryThingExceptThis ,"
        SqlSt = SqlSt & "  @Fixed "
        SqlSt = SqlSt & ")"

        Dim cmd As New OleDbCommand(SqlSt, SqlConnection)
        cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        ' With NoNewGuid False, a fresh Guid is stored in UserGroupID before the insert runs. The
        ' property therefore already holds the new id even if the insert then fails.
        If NoNewGuid Then
            cmd.Parameters("UserGroupID").Value = UserGroupID
        Else
            Dim TheGuid As Guid = Guid.NewGuid
            cmd.Parameters("UserGroupID").Value = TheGuid
            UserGroupID = TheGuid
        End If
        ' Parameters follow the order of the column list above, which positional binding requires.
        cmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        cmd.Parameters("GroupName").Size = 50
        If GroupName <> "" Then
            cmd.Parameters("GroupName").Value = GroupName
        Else
            cmd.Parameters("GroupName").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        cmd.Parameters("Description").Size = 0
        If Description <> "" Then
            cmd.Parameters("Description").Value = Description
        Else
            cmd.Parameters("Description").Value = DBNull.Value
        End If
        cmd.Parameters.Add(New OleDbParameter("Administrator", OleDbType.Boolean))
        cmd.Parameters("Administrator").Value = Administrator
        cmd.Parameters.Add(New OleDbParameter("UserCanAddPrivateLinks", OleDbType.Boolean))
        cmd.Parameters("UserCanAddPrivateLinks").Value = UserCanAddPrivateLinks
        cmd.Parameters.Add(New OleDbParameter("ForbiddenIsAllowed", OleDbType.Boolean))
        cmd.Parameters("ForbiddenIsAllowed").Value = ForbiddenIsAllowed
        cmd.Parameters.Add(New OleDbParameter("EveryThingExceptThis", OleDbType.Boolean))
        cmd.Parameters("EveryThingExceptThis").Value = EveryThingExceptThis
        cmd.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
        cmd.Parameters("Fixed").Value = Fixed
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch SqlExc As OleDbException
            Dim oo As String
            oo = SqlExc.Message
            AddNew = False
            ErrorMessage = SqlExc.Message
        End Try
    End Function

    ''' <summary>
    ''' Calls Clear first, so fields missing from the result keep their cleared values: "", False or
    ''' Guid.Empty. Returns True only when exactly one row matches; zero or several rows give False,
    ''' and so does a fill with no table, which falls through to the default result.
    ''' </summary>
    Public Function Fetch(ByVal UserGroupID As Guid) As Boolean
        Dim dvw As DataView
        Try

            'Clear all variables
            Clear()
            'Open the connection
            OpenConnection()

            Dim cmd As New OleDbCommand
            Dim ds As DataSet
            Dim dat As OleDbDataAdapter
            Dim SqlSt As String

            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text


            ' Set before querying, so after a miss UserGroupID still holds the requested id while
            ' every other field stays cleared.
            _UserGroupID = UserGroupID
            SqlSt = "Select * From UserGroups where 	UserGroupID = @UserGroupID"
            cmd = New OleDbCommand(SqlSt, SqlConnection)
            cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            cmd.Parameters("UserGroupID").Value = UserGroupID
            dat = New OleDbDataAdapter(cmd)
            ds = New DataSet
            dat.Fill(ds)

            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then

                    Dim aCrypto As CryptoCore

                    'Fill all the variables
                    If Not IsDBNull(dvw.Item(0)("UserGroupID")) Then
                        Dim gconv As New GuidConverter
                        ' The stored value is turned into text by GuidConverter and parsed back
                        ' into a Guid, so the field ends up as a Guid whatever object the provider
                        ' returned.
                        UserGroupID = New Guid(gconv.ConvertToString(dvw.Item(0)("UserGroupID")))
                    End If

                    ' Columns that are NULL are skipped and keep the value from Clear.
                    If Not IsDBNull(dvw.Item(0)("GroupName")) Then
                        GroupName = Convert.ToString(dvw.Item(0)("GroupName"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("Description")) Then
                        Description = Convert.ToString(dvw.Item(0)("Description"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("Administrator")) Then
                        Administrator = Convert.ToBoolean(dvw.Item(0)("Administrator"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("UserCanAddPrivateLinks")) Then
                        UserCanAddPrivateLinks = Convert.ToBoolean(dvw.Item(0)("UserCanAddPrivateLinks"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("ForbiddenIsAllowed")) Then
                        ForbiddenIsAllowed = Convert.ToBoolean(dvw.Item(0)("ForbiddenIsAllowed"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("EveryThingExceptThis")) Then
                        EveryThingExceptThis = Convert.ToBoolean(dvw.Item(0)("EveryThingExceptThis"))
                    End If

                    If Not IsDBNull(dvw.Item(0)("Fixed")) Then
                        Fixed = Convert.ToBoolean(dvw.Item(0)("Fixed"))
                    End If

                    aCrypto = New CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch SqlExc As OleDbException
            ErrorMessage = SqlExc.Message()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks only the GroupName length, which matches the Size 50 given to its parameter. A
    ''' 51-character name returns False with a message, while an empty name passes and is stored as
    ''' NULL.
    ''' </summary>
    Public Function CheckData() As Boolean
        If GroupName.Length > 50 Then
            ErrorMessage = "GroupName can have maximum 50 characters"
            Return False
        End If

        Return True
    End Function

    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            ' In VB, comparing a string to Nothing is also True for "", so this line only turns
            ' Nothing into "". As a result callers such as CheckData's .Length and the <> "" tests
            ' never receive Nothing.
            If _GroupName = Nothing Then _GroupName = ""
            Return _GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            If _Description = Nothing Then _Description = ""
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
    Public Property Administrator() As Boolean
        Get
            Administrator = _Administrator
        End Get
        Set(ByVal Value As Boolean)
            _Administrator = Value
        End Set
    End Property
    Public Property UserCanAddPrivateLinks() As Boolean
        Get
            UserCanAddPrivateLinks = _UserCanAddPrivateLinks
        End Get
        Set(ByVal Value As Boolean)
            _UserCanAddPrivateLinks = Value
        End Set
    End Property
    Public Property ForbiddenIsAllowed() As Boolean
        Get
            ForbiddenIsAllowed = _ForbiddenIsAllowed
        End Get
        Set(ByVal Value As Boolean)
            _ForbiddenIsAllowed = Value
        End Set
    End Property
    Public Property EveryThingExceptThis() As Boolean
        Get
            EveryThingExceptThis = _EveryThingExceptThis
        End Get
        Set(ByVal Value As Boolean)
            _EveryThingExceptThis = Value
        End Set
    End Property
    Public Property Fixed() As Boolean
        Get
            Fixed = _Fixed
        End Get
        Set(ByVal Value As Boolean)
            _Fixed = Value
        End Set
    End Property

    ''' <summary>
    ''' Always returns True, and Update and AddNew do not call it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        'Here you can write some checks before update

        Return True
    End Function

    ''' <summary>
    ''' Removes every row from UserGroups with no condition. The cached list and the current fields
    ''' are left unchanged, so call ResetList afterwards to get a current view.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try

            OpenConnection()

            'Delete 
            Dim SqlSt As String
            Dim Cmd As OleDbCommand

            SqlSt = "Delete * From UserGroups "

            Cmd = New OleDbCommand(SqlSt, SqlConnection)
            Cmd.ExecuteNonQuery()
            Return True
        Catch SqlExc As OleDbException
            DeleteAll = False
            ErrorMessage = SqlExc.Message()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the row matching the current UserGroupID. The fields and the cached list are left
    ''' unchanged, and True is returned even when no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Try

            OpenConnection()

            'Delete 
            Dim SqlSt As String
            Dim Cmd As OleDbCommand

            SqlSt = "Delete From UserGroups Where "
            SqlSt = SqlSt & " UserGroupID = @UserGroupID"
            Cmd = New OleDbCommand(SqlSt, SqlConnection)


            Cmd.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            Cmd.Parameters("UserGroupID").Value = UserGroupID

            Cmd.ExecuteNonQuery()
            Return True
        Catch SqlExc As OleDbException
            Delete = False
            ErrorMessage = SqlExc.Message()
        End Try
    End Function

    ''' <summary>
    ''' Reads the table's maximum UserGroupID and converts it with CInt. Any exception is swallowed,
    ''' and both that case and a fill with no table leave the default result of 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try


            'Open the connection
            OpenConnection()

            Dim cmd As New OleDbCommand
            Dim ds As DataSet
            Dim dvw As DataView
            Dim dat As OleDbDataAdapter
            Dim SqlSt As String

            cmd.Connection = SqlConnection
            cmd.CommandType = CommandType.Text
            SqlSt = "Select Max(UserGroupID) as MaxID From UserGroups"

            cmd = New OleDbCommand(SqlSt, SqlConnection)

            dat = New OleDbDataAdapter(cmd)
            ds = New DataSet
            dat.Fill(ds)

            If ds.Tables.Count > 0 Then
                dvw = ds.Tables(0).DefaultView
                If dvw.Count = 1 Then
                    GetNewId = CInt(dvw.Item(0)("MaxID"))
                Else
                    GetNewId = 0
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Works from the cached list, loading it on first use. If the list is empty it inserts a row
    ''' built from whatever the fields hold, because GetDefaulValues sets nothing. The cache is not
    ''' refreshed after that insert, so call ResetList for the view to include the new row.
    ''' </summary>
    Public Function FetchFirst() As Boolean

        If DvwUserGroups.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            ' The first row of the view is used, which depends on the order the query returned.
            ' Its id is parsed from text into a Guid before being passed to Fetch.
            Return Fetch(New Guid(DvwUserGroups.Item(0)("UserGroupID").ToString()))
        End If


    End Function
    ''' <summary>
    ''' Empty hook called by both Clear and FetchFirst. Defaults placed here would apply to a
    ''' cleared object and to the row FetchFirst inserts into an empty table.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Assigning Nothing gives Guid.Empty for the Guid property and False for the Boolean
    ''' properties. The two strings become "".
    ''' </summary>
    Public Sub Clear()
        UserGroupID = Nothing
        GroupName = ""
        Description = ""
        Administrator = Nothing
        UserCanAddPrivateLinks = Nothing
        ForbiddenIsAllowed = Nothing
        EveryThingExceptThis = Nothing
        Fixed = Nothing
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

#End Region

#Region " Properties of the class UserGroups"

    ''' <summary>
    ''' Re-queries without criteria, but a non-empty SqlSpecial still replaces the default SELECT.
    ''' </summary>
    Public Sub ResetList()
        'Clear the property dvw
        GlDataView = GetListUserGroups()
    End Sub

    ''' <summary>
    ''' Returns whatever list was last built, which may be a filtered one if GetListUserGroups was
    ''' called with criteria. Assigning to this property shows a message box and discards the value.
    ''' </summary>
    Public Property DvwUserGroups() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListUserGroups()
            End If
            DvwUserGroups = GlDataView
        End Get

        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set

    End Property

    ''' <summary>
    ''' Set to True before AddNew to insert with the UserGroupID already assigned instead of a
    ''' generated one. Nothing in this class resets it afterwards.
    ''' </summary>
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
