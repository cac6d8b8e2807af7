Imports System.Data.OleDb
Imports CommonLib

''' <summary>
''' Holds one TypeLink row in memory (its id and name) and moves it to and from the TypeLink table
''' through the OleDb connection that ClsGlobal hands out on each call; methods that hit a database
''' error return False and leave the provider's message in ErrorMessage.
''' </summary>
Public Class ClsTypeLink
    ''' <summary>
    ''' The name of the resulting XML file
    ''' </summary>
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list of TypeLink rows, filled by GetListTypeLink, by ResetList or by the first read
    ''' of DvwTypeLink, and reused by FetchFirst until one of those runs again.
    ''' </summary>
    Dim GlDataView As DataView
    ''' <summary>
    ''' Next is the table columns in the same order
    ''' as the table info
    ''' </summary>
    Private _TypeLinkId As Long

    Private _TypeLinkName As String = ""

    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Written by CheckData and by the OleDbException handlers and never reset on success, so read
    ''' it only right after a call has returned False.
    ''' </summary>
    Public ErrorMessage As String
    ''' <summary>
    ''' The specific connection string for this class
    ''' </summary>
    Public TheConnectionString As String
    ''' <summary>
    ''' Function to verify there is at least one item in the
    ''' table
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            ' Any exception here, such as a missing table or no connection, gives False instead of
            ' reaching the caller.
            Dim MyDv As DataView = ClsGlobal.Query("Select Top 1 TypeLinkId from TypeLink")
            If MyDv.Count > 0 Then
                HasItems = True
                Exit Function
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Special SQL command
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When this text is not empty, GetListTypeLink runs it instead of the default select and still
    ''' appends " Where " plus any criteria to it.
    ''' </summary>
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial

        End Get
        Set(ByVal value As String)
            _SqlSpecial = value
        End Set
    End Property
    Private _noNewguid As Boolean

    ''' <summary>
    ''' Criteria is SQL text inserted verbatim after " Where ". For example, "TypeLinkName = 'A'"
    ''' gives "Select  TypeLink.* From TypeLink  Where TypeLinkName = 'A'". Every call also replaces
    ''' the cached GlDataView.
    ''' </summary>
    Public Function GetListTypeLink(ByVal Optional Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        Dim SqlString As String
        Dim TheDataView As DataView = Nothing
        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        If _SqlSpecial = "" Then
            SqlString = "Select  TypeLink.* "
            SqlString += "From TypeLink "
        Else
            SqlString = _SqlSpecial
        End If

        If Criteria <> "" Then
            SqlString += " Where " & Criteria
        End If
        SqlCommand.CommandText = SqlString
        Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
        Dim TheDataset As New System.Data.DataSet
        DataAdapter.Fill(TheDataset)
        ' If the fill produced no table, Nothing is returned and cached, so the next read of
        ' DvwTypeLink queries again.
        If TheDataset.Tables.Count > 0 Then
            TheDataView = TheDataset.Tables(0).DefaultView
        End If
        GlDataView = TheDataView
        Return TheDataView
    End Function


    ''' <summary>
    ''' Each call swaps in whatever ClsGlobal.GetConnection returns. ExecuteNonQuery in Update,
    ''' AddNew and the deletes needs that connection already open, while DataAdapter.Fill opens and
    ''' closes a closed connection by itself.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub

    ''' <summary>
    ''' This function updates a record
    ''' </summary>
    Public Function Update() As Boolean
        Dim SqlString As String
        Dim SqlCommand As OleDbCommand

        ' Validation runs before any connection is fetched, so a name over 50 characters returns
        ' False without touching the database.
        If Not CheckData() Then
            Return False
        End If
        Try
            Dim MyCrypto As New CryptoCore
            OpenConnection()
            SqlString = "Update TypeLink Set"
            SqlString += "[TypeLinkName] = @TypeLinkName"
            SqlString += " Where [TypeLinkId] = @TypeLinkId"
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            ' OleDb binds parameters by position rather than by name, so they are added in the
            ' order their placeholders appear in the SQL: name first, then id. Reversing these two
            ' adds would write the id into the name column.
            SqlCommand.Parameters.Add(New OleDbParameter("TypeLinkName", OleDbType.VarWChar))
            SqlCommand.Parameters("TypeLinkName").Size = 50
            ' An empty name is stored as DBNull rather than as an empty string. Fetch turns that
            ' null back into "" because it clears the object before reading.
            If TypeLinkName <> "" Then
                SqlCommand.Parameters("TypeLinkName").Value = TypeLinkName
            Else
                SqlCommand.Parameters("TypeLinkName").Value = System.DBNull.Value
            End If

            SqlCommand.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
            SqlCommand.Parameters("TypeLinkId").Value = TypeLinkId

            SqlCommand.ExecuteNonQuery()
            Return True
        Catch objException As OleDbException
            Update = False
            ErrorMessage = objException.Message
        End Try
    End Function

    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If
        Dim MyCrypto As New CryptoCore
        OpenConnection()
        Dim SqlString As String
        ' The id is not generated here: the caller's TypeLinkId is inserted as is. The parameters
        ' are added id first, then name, to match the placeholder order.
        SqlString = "Insert Into TypeLink (  [TypeLinkId],  [TypeLinkName])"
        SqlString += "Values ( @TypeLinkId ,  @TypeLinkName )"
        Dim SqlCommand As New OleDbCommand(SqlString, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("TypeLinkId", OleDbType.Integer))
        SqlCommand.Parameters("TypeLinkId").Value = TypeLinkId
        SqlCommand.Parameters.Add(New OleDbParameter("TypeLinkName", OleDbType.VarWChar))
        SqlCommand.Parameters("TypeLinkName").Size = 50
        If TypeLinkName <> "" Then
            SqlCommand.Parameters("TypeLinkName").Value = TypeLinkName
        Else
            SqlCommand.Parameters("TypeLinkName").Value = System.DBNull.Value
        End If

        Try
            SqlCommand.ExecuteNonQuery()

            Return True
        Catch objException As OleDbException
            Dim TheErrorMessage As String = objException.Message
            AddNew = False
            ErrorMessage = objException.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches; zero or several matches return False.
    ''' </summary>
    Public Function Fetch(ByVal TypeLinkId As Long) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            Dim SqlString As String
            Dim TheDataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' The requested id is kept after Clear, so when no row is found the object holds that
            ' id with an empty name.
            _TypeLinkId = TypeLinkId
            SqlString = "Select * From TypeLink where " & vbTab & "TypeLinkId = @TypeLinkId"
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("@TypeLinkId", System.Data.OleDb.OleDbType.Double, 0, "TypeLinkId"))
            SqlCommand.Parameters("@TypeLinkId").Value = TypeLinkId

            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim TheDataset As New System.Data.DataSet
            DataAdapter.Fill(TheDataset)
            If TheDataset.Tables.Count > 0 Then
                TheDataView = TheDataset.Tables(0).DefaultView
                'Let's interrogate the number of results
                If TheDataView.Count = 1 Then
                    'Let's retrive the information from the dataview
                    If Not IsDBNull(TheDataView(0)("TypeLinkId")) Then
                        ' A null column keeps the value Clear left, which is 0 for the id and ""
                        ' for the name.
                        Me.TypeLinkId = Convert.ToInt32(TheDataView(0)("TypeLinkId"))
                    End If

                    If Not IsDBNull(TheDataView(0)("TypeLinkName")) Then
                        Me.TypeLinkName = Convert.ToString(TheDataView(0)("TypeLinkName"))
                    End If
                    Dim MyCrypto As New CryptoCore
                    Return True
                Else
                    Return False
                End If

            End If
        Catch objException As OleDbException
            ErrorMessage = objException.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Only the name's length is checked; an empty name passes. The getter turns Nothing into "",
    ''' so Length here never meets a null.
    ''' </summary>
    Public Function CheckData() As Boolean

        If TypeLinkName.Length > 50 Then
            ErrorMessage = "TypeLinkName can have maximum 50 characters"
            Return False
        End If
        Return True
    End Function

    Public Property TypeLinkId() As Long
        Get
            Return _TypeLinkId

        End Get
        Set(ByVal value As Long)
            _TypeLinkId = value
        End Set
    End Property


    Public Property TypeLinkName() As String
        Get
            ' A name that was set to Nothing is stored back as "" on its first read, so callers
            ' and CheckData always see a string.
            If _TypeLinkName = Nothing Then
                _TypeLinkName = ""
            End If
            Return _TypeLinkName
        End Get
        Set(ByVal value As String)
            _TypeLinkName = value
        End Set
    End Property

    Public Function BeforeUpdate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Removes every row with no condition, using Access-style "Delete *" syntax.
    ''' </summary>
    Public Function DeleteAll() As Boolean


        Try
            OpenConnection()
            Dim SqlString As String
            Dim SqlCommand As OleDbCommand

            SqlString = "Delete * From TypeLink "
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch objException As OleDbException
            DeleteAll = False
            ErrorMessage = objException.Message
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the current TypeLinkId property rather than by an argument, so call Fetch or set
    ''' the id first.
    ''' </summary>
    Public Function Delete() As Boolean

        Try
            OpenConnection()
            Dim SqlString As String
            Dim SqlCommand As OleDbCommand

            SqlString = "Delete From TypeLink Where "
            SqlString += " TypeLinkId = @TypeLinkId"
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("TypeLinkId", System.Data.OleDb.OleDbType.Double, 0, "TypeLinkId"))
            SqlCommand.Parameters("TypeLinkId").Value = TypeLinkId
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch objException As OleDbException
            Delete = False
            ErrorMessage = objException.Message
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest stored id. On an empty table MaxID comes back as DBNull, Convert.ToInt32
    ''' throws, and the empty Catch lets the function return its default of 0. Any other failure
    ''' also gives 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim SqlCommand As New OleDbCommand
            Dim SqlString As String
            Dim TheDataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            SqlString = "Select Max(TypeLinkId) as MaxID From TypeLink"
            SqlCommand = New OleDbCommand(SqlString, SqlConnection)

            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim TheDataset As New System.Data.DataSet
            DataAdapter.Fill(TheDataset)
            If TheDataset.Tables.Count > 0 Then
                TheDataView = TheDataset.Tables(0).DefaultView
                'Let's interrogate the number of results
                If TheDataView.Count = 1 Then
                    'Let's retrive the information from the dataview
                    Return Convert.ToInt32(TheDataView(0)("MaxID"))

                Else
                    Return 0
                End If

            End If
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Works from the cached list. If that list is empty, the id is reset to 0 and a row is
    ''' inserted with whatever name the object already holds (Clear is not called). Otherwise the
    ''' first cached row is loaded through Fetch.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwTypeLink.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(CInt(DvwTypeLink(0)("TypeLinkId")))
        End If
    End Function


    ''' <summary>
    ''' Only the id gets a default (0); the name is left unchanged.
    ''' </summary>
    Public Sub GetDefaulValues()
        TypeLinkId = Convert.ToInt32(0)
    End Sub

    Public Sub Clear()
        TypeLinkId = 0

        TypeLinkName = ""
        ' Runs after the explicit resets, so any default it sets takes precedence over the values
        ' above.
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Forces a fresh query, picking up the current SqlSpecial text.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListTypeLink()
    End Sub

    Public Property DvwTypeLink() As DataView
        Get
            ' Loaded lazily on the first read. Later reads return the cached rows even if the
            ' table has changed since then.
            If GlDataView Is Nothing Then
                GlDataView = GetListTypeLink()
            End If
            Return GlDataView
        End Get
        Set(ByVal value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal value As Boolean)
            _noNewguid = value
        End Set
    End Property

End Class
