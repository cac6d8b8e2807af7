' Keeps one ContactLinkType row in memory as fields, a type label plus a Boolean default flag, and
' moves it to and from the database through OleDb commands. Fetch fills the fields from a row by
' ID, while AddNew and Update write them back after CheckData passes, and Delete removes the row
' whose ID is currently held. A separate cached DataView of the whole table backs
' DvwContactLinkType and FetchFirst. Each database method first swaps in a connection from
' ClsGlobal.GetConnection, and failures put the provider message in ErrorMessage and return False.
Option Strict Off
Imports System.Data.OleDb
Imports DataAccess


Public Class ClsContactLinkType

    Public XmlFileName$
    ''' <summary>
    ''' Cached list of rows, filled by GetListContactLinkType and read through DvwContactLinkType;
    ''' ResetList refreshes it.
    ''' </summary>
    Dim GlDataView As DataView
    Dim _ContactLinkTypeID As Long
    Dim _LinkType As String = ""
    Dim _DefaultValue As Boolean
    ''' <summary>
    ''' Replaced on every OpenConnection call, so it always points at the latest connection
    ''' ClsGlobal handed out.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' ErrorMessage keeps the text of the last failure; it is not cleared on success.
    ''' </summary>
    Public ErrorMessage$, TheConnectionString$
    ''' <summary>
    ''' When set, this replaces the default select statement in GetListContactLinkType; any Criteria
    ''' is still appended after it with " Where ".
    ''' </summary>
    Private _SqlSpecial As String = ""
    Dim _noNewguid As Boolean


    ''' <summary>
    ''' When the query returns no rows the function ends without a Return, so it yields the Boolean
    ''' default False.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim Dvw = ClsGlobal.Query("Select Top 1 ContactLinkTypeID from ContactLinkType")
            If Dvw.Count > 0 Then
                Return True
            End If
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
    ''' Criteria is raw SQL placed after " Where ", for example "DefaultValue = -1". The result also
    ''' becomes the cached list.
    ''' </summary>
    Public Function GetListContactLinkType(Optional ByVal Criteria$ = "") As DataView
        OpenConnection()
        Dim Command As New OleDbCommand, DataView As DataView = Nothing, SqlText As String, DataSet As DataSet
        Dim Adapter As OleDbDataAdapter
        Command.Connection = SqlConnection
        Command.CommandType = CommandType.Text
        If SqlSpecial = "" Then
            SqlText = "Select  ContactLinkType.* "
            SqlText &= "From ContactLinkType "

        Else
            SqlText = SqlSpecial
        End If

        If Not Criteria = "" Then SqlText &= " Where " & Criteria
        Command.CommandText = SqlText

        Adapter = New OleDbDataAdapter(Command)
        DataSet = New DataSet
        Adapter.Fill(DataSet)

        If DataSet.Tables.Count > 0 Then DataView = DataSet.Tables(0).DefaultView
        GlDataView = DataView
        Return DataView
    End Function

    ''' <summary>
    ''' The commands below run on this connection without calling Open here.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()

    End Sub

    ''' <summary>
    ''' OleDb binds parameters by position, so they are added in the same order as the placeholders
    ''' in the statement. An empty LinkType is stored as NULL.
    ''' </summary>
    Public Function Update() As Boolean
        If Not CheckData() Then Return False
        Try
            Dim Alc As New CommonLib.CryptoCore()
            OpenConnection()
            Dim Sql$
            Sql = "Update ContactLinkType Set"
            Sql &= "[LinkType] = @LinkType,"
            Sql &= "[DefaultValue] = @DefaultValue"
            Sql &= " Where [ContactLinkTypeID] = @ContactLinkTypeID"
            Dim Command As New OleDbCommand(Sql, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("LinkType", OleDbType.VarWChar))
            Command.Parameters("LinkType").Size = 50
            If LinkType <> "" Then Command.Parameters("LinkType").Value = LinkType Else Command.Parameters("LinkType").Value = DBNull.Value

            Command.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            Command.Parameters("DefaultValue").Value = DefaultValue

            Command.Parameters.Add(New OleDbParameter("ContactLinkTypeID", OleDbType.Integer))
            Command.Parameters("ContactLinkTypeID").Value = ContactLinkTypeID
            Command.ExecuteNonQuery()

            Return True
        Catch OleDbExc As OleDbException
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts the current fields and then stores the generated key in ContactLinkTypeID. If
    ''' reading that key throws an OleDbException, the function returns False even though the insert
    ''' already ran.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False
        Dim Alc As New CommonLib.CryptoCore()
        Dim Sql$
        OpenConnection()


        Sql = "Insert Into ContactLinkType (  [LinkType],  [DefaultValue])"
        Sql &= "Values ( @LinkType ,  @DefaultValue )"
        Dim Command As New OleDbCommand(Sql, SqlConnection)
        Command.Parameters.Add(New OleDbParameter("LinkType", OleDbType.VarWChar))
        Command.Parameters("LinkType").Size = 50
        ' Fetch skips NULL columns, so a row saved with LinkType "" reads back as "".
        If LinkType <> "" Then Command.Parameters("LinkType").Value = LinkType Else Command.Parameters("LinkType").Value = DBNull.Value

        Command.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        Command.Parameters("DefaultValue").Value = DefaultValue

        Try
            Command.ExecuteNonQuery()
            AddNew = True
            ' The new ID is read back on the same connection right after the insert.
            Command.Parameters.Clear()
            Command.CommandText = "Select @@IDENTITY"
            ContactLinkTypeID = Convert.ToInt64(Command.ExecuteScalar())
        Catch OleDbExc As OleDbException
            Dim A$
            A = OleDbExc.Message
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Clear runs first, so any NULL column leaves its reset value: 0, "" or False. The requested
    ''' ID is kept even when no row matches.
    ''' </summary>
    Public Function Fetch(ByVal ContactLinkTypeID As Long) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim Dvw As DataView, Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            _ContactLinkTypeID = ContactLinkTypeID
            Dim Sql As String, DataSet As DataSet, Adapter As OleDbDataAdapter
            Sql = "Select * From ContactLinkType where " & vbTab & "ContactLinkTypeID = @ContactLinkTypeID"
            Command = New OleDbCommand(Sql, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("@ContactLinkTypeID", OleDbType.Double, 0, "ContactLinkTypeID"))
            Command.Parameters("@ContactLinkTypeID").Value = ContactLinkTypeID
            Adapter = New OleDbDataAdapter(Command)
            DataSet = New DataSet
            Adapter.Fill(DataSet)
            If DataSet.Tables.Count > 0 Then Dvw = DataSet.Tables(0).DefaultView

            ' Exactly one matching row counts as success. Zero rows return False with the fields
            ' cleared and the ID left as requested.
            If Dvw.Count = 1 Then
                If Not IsDBNull(Dvw(0)("ContactLinkTypeID")) Then ContactLinkTypeID = Dvw(0)("ContactLinkTypeID")
                If Not IsDBNull(Dvw(0)("LinkType")) Then LinkType = Dvw(0)("LinkType")
                If Not IsDBNull(Dvw(0)("DefaultValue")) Then DefaultValue = Dvw(0)("DefaultValue")
                Dim Alc As New CommonLib.CryptoCore()
                Return True
            Else
                Return False
            End If
        Catch OleDbExc As OleDbException
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The 50-character limit matches the parameter size used in AddNew and Update. A 51-character
    ''' LinkType fails here before any SQL runs.
    ''' </summary>
    Public Function CheckData() As Boolean
        ' The LinkType getter turns Nothing into "", so Length is safe here.
        If Me.LinkType.Length > 50 Then
            ErrorMessage = "LinkType can have maximum 50 characters"
            Return False
        End If

        Return True
    End Function


    Property ContactLinkTypeID() As Long
        Get
            Return _ContactLinkTypeID
        End Get
        Set(ByVal Value As Long)
            _ContactLinkTypeID = Value
        End Set
    End Property

    Property LinkType() As String
        Get
            ' Normalising here lets callers compare and measure LinkType without a null check.
            If _LinkType = Nothing Then _LinkType = ""
            Return _LinkType
        End Get
        Set(ByVal Value As String)
            _LinkType = Value
        End Set
    End Property

    Property DefaultValue() As Boolean
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Dim A As Boolean = True
        Return A
    End Function

    ''' <summary>
    ''' Jet's "Delete *" form removes every row in the table.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim Sql As String, Command As OleDbCommand
            Sql = "Delete * From ContactLinkType "
            Command = New OleDbCommand(Sql, SqlConnection)
            Command.ExecuteNonQuery()
            Return True
        Catch OleDbExc As OleDbException
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes by the ID currently held, so set ContactLinkTypeID or call Fetch first.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim Sql As String, Command As OleDbCommand
            Sql = "Delete From ContactLinkType Where "
            Sql &= " ContactLinkTypeID = @ContactLinkTypeID"

            Command = New OleDbCommand(Sql, SqlConnection)
            Command.Parameters.Add(New OleDbParameter("ContactLinkTypeID", OleDbType.Double, 0, "ContactLinkTypeID"))
            Command.Parameters("ContactLinkTypeID").Value = ContactLinkTypeID
            Command.ExecuteNonQuery()
            Return True
        Catch OleDbExc As OleDbException
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the largest existing ID. If an exception occurs, the empty Catch lets the function
    ''' end with the Long default 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim Dvw As DataView, Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text
            Dim Sql As String, DataSet As DataSet, Adapter As OleDbDataAdapter
            Sql = "Select Max(ContactLinkTypeID) as MaxID From ContactLinkType"
            Command = New OleDbCommand(Sql, SqlConnection)

            Adapter = New OleDbDataAdapter(Command)
            DataSet = New DataSet
            Adapter.Fill(DataSet)
            If DataSet.Tables.Count > 0 Then Dvw = DataSet.Tables(0).DefaultView

            If Dvw.Count = 1 Then
                Return Dvw(0)("MaxID")
            Else
                Return 0
            End If
        Catch

        End Try
    End Function
    ''' <summary>
    ''' An empty table gets a first row from the current field values, and the result of that insert
    ''' is returned. Otherwise the first row of the cached list is loaded. CInt narrows the ID to
    ''' Integer before it is widened back to Long.
    ''' </summary>
    Public Function FetchFirst() As Boolean


        ' This reads the cached view, so rows added or deleted since the last load are only seen
        ' after ResetList.
        If DvwContactLinkType.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(CInt(DvwContactLinkType(0)("ContactLinkTypeID")))
        End If
    End Function
    Public Sub GetDefaulValues()


    End Sub
    ''' <summary>
    ''' GetDefaulValues runs after the resets, so any values it sets take precedence over them.
    ''' </summary>
    Public Sub Clear()
        ContactLinkTypeID = 0
        LinkType = ""
        DefaultValue = False
        GetDefaulValues()

    End Sub

    Public Sub SaveAll()

    End Sub
    Public Sub ResetList()
        GlDataView = GetListContactLinkType("")
    End Sub

    ''' <summary>
    ''' Loads the list lazily on first read and then returns the same view until ResetList or
    ''' GetListContactLinkType replaces it.
    ''' </summary>
    Public Property DvwContactLinkType() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListContactLinkType("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Dv As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    ''' <summary>
    ''' The statement has no Where clause, so it sets DefaultValue to False on every row in the
    ''' table.
    ''' </summary>
    Public Function PutDefaultOff() As Boolean
        Try
            OpenConnection()
            Dim Sql$
            Sql = "Update ContactLinkType  Set"
            Sql &= "[DefaultValue] = False"
            Dim Command As New OleDbCommand(Sql, SqlConnection)
            Command.ExecuteNonQuery()


            Return True
        Catch OleDbExc As OleDbException
            ErrorMessage = OleDbExc.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Jet stores True as -1, which is what this filter matches. If several rows are flagged, the
    ''' first one returned wins. No match, or an exception caught by the empty Catch, gives 0.
    ''' </summary>
    Public Function GetDefaultID() As Long
        Try
            OpenConnection()
            Dim Dvw As DataView, Command As New OleDbCommand
            Command.Connection = SqlConnection
            Command.CommandType = CommandType.Text

            Dim Sql As String, DataSet As DataSet, Adapter As OleDbDataAdapter
            Sql = "Select ContactLinkTypeID From ContactLinkType Where DefaultValue = -1 "
            Command = New OleDbCommand(Sql, SqlConnection)

            Adapter = New OleDbDataAdapter(Command)
            DataSet = New DataSet
            Adapter.Fill(DataSet)
            If DataSet.Tables.Count > 0 Then Dvw = DataSet.Tables(0).DefaultView

            If Dvw.Count > 0 Then
                Return Dvw(0)("ContactLinkTypeID")
            Else
                Return 0
            End If
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Only read and written here; nothing in this class consults it.
    ''' </summary>
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property

End Class
