' Keeps a single GroupToSearchRobots row in the SearchRobotToGroupID, UserGroupID and
' SearchRobotsID properties and copies it to and from the database through OleDb. Reading goes
' through Fetch, which fills the properties from the row with a given key, and writing goes
' through AddNew, Update and Delete, which take their values from those properties, so a row must
' be fetched or the properties set before a write. A list of rows is cached in GlDataView, filled
' by GetListGroupToSearchRobots and read by DvwGroupToSearchRobots and FetchFirst. Before each
' command SqlConnection is reassigned from ClsGlobal.GetConnection, and caught OleDb errors return
' False with their message left in ErrorMessage.
#Region " Imports "

Option Strict Off
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.ComponentModel
Imports CommonLib

#End Region

Public Class ClsGroupToSearchRobots
#Region " Private Class Members "

    Public XmlFileName As String
    ''' <summary>
    ''' Every method that runs a command calls OpenConnection first, which overwrites this field, so
    ''' the blank connection created here is not used for any command in this class.
    ''' </summary>
    Public SqlConnection As OleDbConnection = New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Shared list cache: GetListGroupToSearchRobots overwrites it on each call, filtered or not,
    ''' and DvwGroupToSearchRobots fills it on first read when it is Nothing.
    ''' </summary>
    Private GlDataView As DataView
    ''' <summary>
    ''' Current row key: Fetch and AddNew set it, and Update and Delete use it to pick the row they
    ''' change.
    ''' </summary>
    Private _SearchRobotToGroupID As System.Guid
    Private _UserGroupID As System.Guid
    Private _SearchRobotsID As System.Guid
#End Region

#Region " Other class members "

    ' check if the table is empty
    Public Function HasItems() As Boolean
        Try
            ' Top 1 keeps the query to a single row; the bare Catch maps every exception to False,
            ' so False does not by itself prove the table is empty.
            Dim DvwTemp As DataView = ClsGlobal.Query("Select Top 1 SearchRobotToGroupID from GroupToSearchRobots")
            If DvwTemp.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
            ' return false because an error occured
            Return False
        End Try
    End Function
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' A non-empty value becomes the entire Select statement in GetListGroupToSearchRobots instead
    ''' of the default query over all columns.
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
    ''' Builds the Select text, fills a DataSet through an adapter and returns the DefaultView of
    ''' its first table, or Nothing when no table comes back. Exceptions are not caught, so
    ''' malformed SqlSpecial or Criteria text surfaces to the caller.
    ''' </summary>
    Public Function GetListGroupToSearchRobots(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        ' create the command
        Dim sdlcommand As OleDbCommand = New OleDbCommand()
        Dim DvwTemp As DataView = Nothing

        ' specify connection, type of command, and Sql statement
        sdlcommand.Connection = Me.SqlConnection
        sdlcommand.CommandType = CommandType.Text
        Dim strsql As String
        If SqlSpecial = "" Then
            strsql = "Select  GroupToSearchRobots.* "
            strsql += "From GroupToSearchRobots "
        Else
            strsql = SqlSpecial
        End If
        If Criteria <> "" Then
            ' Criteria is pasted in verbatim after ' Where ', so pass only the condition, and
            ' don't combine it with a SqlSpecial that already carries a Where or Order By clause.
            ' Example: Criteria 'UserGroupID = X' gives 'Select  GroupToSearchRobots.* From
            ' GroupToSearchRobots  Where UserGroupID = X'.
            strsql += " Where " & Criteria
        End If
        sdlcommand.CommandText = strsql

        ' create the adapter which will run the query
        Dim sdlAdapter As OleDbDataAdapter = New OleDbDataAdapter(sdlcommand)

        ' create the DataSet
        Dim sdlDataSet As DataSet = New DataSet()

        ' run the query
        sdlAdapter.Fill(sdlDataSet)

        ' extract the table from the DataSet
        If sdlDataSet.Tables.Count > 0 Then
            DvwTemp = sdlDataSet.Tables(0).DefaultView
        End If
        ' Storing Nothing here as well means the next DvwGroupToSearchRobots read queries again
        ' instead of returning a stale view.
        GlDataView = DvwTemp

        Return DvwTemp
    End Function
    ''' <summary>
    ''' Fetches a connection from ClsGlobal.GetConnection on every call rather than keeping the one
    ''' from the previous call.
    ''' </summary>
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub
    Public Function Update() As Boolean
        ' CheckData always returns True, so the update always proceeds past this line; validation
        ' rules belong in CheckData.
        If Not CheckData() Then Return False
        ' Handle any OleDb errors
        Try
            Dim oCrypto As New CryptoCore
            OpenConnection()

            ' Prepare the OleDb command to update the database
            Dim strsql As String
            ' The @ names are only placeholders: OleDb matches parameters by the order they are
            ' added, so the Add calls below must follow UserGroupID, SearchRobotsID,
            ' SearchRobotToGroupID as in this text.
            strsql = "Update GroupToSearchRobots Set"
            strsql += "[UserGroupID] = @UserGroupID,"
            strsql += "[SearchRobotsID] = @SearchRobotsID"
            strsql += " Where [SearchRobotToGroupID] = @SearchRobotToGroupID"
            Dim Sqlcommand As OleDbCommand = New OleDbCommand(strsql, SqlConnection)
            Sqlcommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            Sqlcommand.Parameters("UserGroupID").Value = UserGroupID
            Sqlcommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
            Sqlcommand.Parameters("SearchRobotsID").Value = SearchRobotsID
            Sqlcommand.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            Sqlcommand.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID
            ' True is returned as long as the statement runs, even when no row carries the current
            ' SearchRobotToGroupID and nothing was updated.
            Sqlcommand.ExecuteNonQuery()
            Return True
        Catch e As System.Data.OleDb.OleDbException
            ' Determine which Sql error occured, and return an error message
            ErrorMessage = e.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Inserts a row from the three properties. Only the execute step is inside the Try, so an
    ''' error while building the command propagates instead of setting ErrorMessage.
    ''' </summary>
    Public Function AddNew() As Boolean
        If Not CheckData() Then Return False

        Dim oCrypto As New CryptoCore

        ' Create the Sql connection object, and open the connection
        OpenConnection()

        ' Prepare the OleDb command to update the database
        Dim strsql As String
        strsql = "Insert Into GroupToSearchRobots (  [SearchRobotToGroupID],  [UserGroupID],  [SearchRobotsID])"
        strsql += "Values ( @SearchRobotToGroupID ,  @UserGroupID ,  @SearchRobotsID )"
        Dim Sqlcommand As OleDbCommand = New OleDbCommand(strsql, SqlConnection)
        ' Added first because the column list above starts with the key and OleDb fills
        ' placeholders in order.
        Sqlcommand.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
        ' NoNewGuid True keeps the caller's SearchRobotToGroupID; False, the default, generates a
        ' new Guid, so no existing key has to be read first.
        If Me.NoNewGuid Then
            Sqlcommand.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID
        Else
            Dim guidtest As System.Guid
            guidtest = System.Guid.NewGuid
            Sqlcommand.Parameters("SearchRobotToGroupID").Value = guidtest
            ' Storing the generated key on the object lets a following Update or Delete target the
            ' inserted row without fetching it.
            Me.SearchRobotToGroupID = guidtest
        End If

        Sqlcommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        Sqlcommand.Parameters("UserGroupID").Value = UserGroupID

        Sqlcommand.Parameters.Add(New OleDbParameter("SearchRobotsID", OleDbType.Guid, 8, "SearchRobotsID"))
        Sqlcommand.Parameters("SearchRobotsID").Value = SearchRobotsID


        Try
            ' Execute the command
            Sqlcommand.ExecuteNonQuery()


            Return True
        Catch e As System.Data.OleDb.OleDbException

            ' Determine which Sql error occured, and return an error message
            Dim ErrMsg As String
            ErrMsg = e.Message

            ErrorMessage = e.Message
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads the row with the given key into the properties and returns True only for exactly one
    ''' match. No match or duplicate keys return False with the other properties cleared; an
    ''' OleDbException fills ErrorMessage and returns False, while other exceptions are not caught.
    ''' </summary>
    Public Function Fetch(ByVal SearchRobotToGroupID As System.Guid) As Boolean
        Try
            ' Runs Clear before loading so a DBNull column leaves its property at Guid.Empty
            ' rather than keeping a value from an earlier row.
            Clear()
            ' Create the Sql connection object, and open the connection
            OpenConnection()

            ' Create the command object, and specify the Sql statement to be executed
            Dim sdlcommand As OleDbCommand = New OleDbCommand()
            sdlcommand.Connection = SqlConnection
            sdlcommand.CommandType = CommandType.Text
            ' Because the key is assigned before the lookup, a failed Fetch leaves
            ' SearchRobotToGroupID holding the requested value.
            Me._SearchRobotToGroupID = SearchRobotToGroupID
            Dim strsql As String
            strsql = "Select * From GroupToSearchRobots where 	SearchRobotToGroupID = @SearchRobotToGroupID"
            sdlcommand = New OleDbCommand(strsql, SqlConnection)
            sdlcommand.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            sdlcommand.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID

            ' Create the adapter which will run the query
            Dim sdlAdapter As OleDbDataAdapter = New OleDbDataAdapter(sdlcommand)

            ' Create the DataSet
            Dim sdlDataSet As DataSet = New DataSet()

            ' Run the query to retrieve the information for the specified record
            sdlAdapter.Fill(sdlDataSet)

            ' Retrieve the record from the DataSet
            If sdlDataSet.Tables.Count > 0 Then
                ' If the adapter produced no table, the function reaches its end without a Return
                ' and yields the Boolean default, False.
                Dim DvwTemp As DataView = sdlDataSet.Tables(0).DefaultView

                If DvwTemp.Count = 1 Then
                    If Not IsDBNull(DvwTemp.Item(0)("SearchRobotToGroupID")) Then
                        Dim converter As GuidConverter = New GuidConverter
                        ' The value goes through GuidConverter to text and then through the Guid
                        ' constructor, so the column must hold something with a Guid text form.
                        Me.SearchRobotToGroupID = New System.Guid(converter.ConvertToString(DvwTemp.Item(0)("SearchRobotToGroupID")))
                    End If


                    If Not IsDBNull(DvwTemp.Item(0)("UserGroupID")) Then
                        Dim converter As GuidConverter = New GuidConverter
                        Me.UserGroupID = New System.Guid(converter.ConvertToString(DvwTemp.Item(0)("UserGroupID")))
                    End If
                    If Not IsDBNull(DvwTemp.Item(0)("SearchRobotsID")) Then
                        Dim converter As GuidConverter = New GuidConverter
                        Me.SearchRobotsID = New System.Guid(converter.ConvertToString(DvwTemp.Item(0)("SearchRobotsID")))
                    End If

                    Dim crypto As New CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch e As System.Data.OleDb.OleDbException
            ' Determine which Sql error occured, and return an error message
            ErrorMessage = e.Message
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Accepts any values by returning True; because AddNew and Update call it first, a rule added
    ''' here will block those writes by making them return False.
    ''' </summary>
    Public Function CheckData() As Boolean
        Dim allReady As Boolean
        allReady = True

        Return allReady
    End Function

    Public Property SearchRobotToGroupID() As System.Guid
        Get
            Return _SearchRobotToGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchRobotToGroupID = Value
        End Set
    End Property


    Public Property UserGroupID() As System.Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As System.Guid)
            _UserGroupID = Value
        End Set
    End Property


    Public Property SearchRobotsID() As System.Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchRobotsID = Value
        End Set
    End Property


    ''' <summary>
    ''' Always returns True, and no method in this class calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim successful As Boolean

        successful = True

        Return successful
    End Function

    ''' <summary>
    ''' Deletes every row in the table without a filter; GlDataView keeps its old rows until
    ''' ResetList reloads it.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            ' Prepare the OleDb command to update the database
            Dim strsql As String
            strsql = "Delete * From GroupToSearchRobots "

            Dim Sqlcommand As OleDbCommand = New OleDbCommand(strsql, SqlConnection)

            Sqlcommand.ExecuteNonQuery()

            Return True
        Catch e As System.Data.OleDb.OleDbException
            ' Determine which Sql error occured, and return an error message
            ErrorMessage = e.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes the row whose key is the current SearchRobotToGroupID, which Fetch or AddNew must
    ''' have set; the properties stay filled afterwards, and True comes back even if no row matched.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            ' Prepare the OleDb command to update the database
            Dim strsql As String
            strsql = "Delete From GroupToSearchRobots Where "
            strsql += " SearchRobotToGroupID = @SearchRobotToGroupID"

            Dim Sqlcommand As OleDbCommand = New OleDbCommand(strsql, SqlConnection)
            Sqlcommand.Parameters.Add(New OleDbParameter("SearchRobotToGroupID", OleDbType.Guid, 8, "SearchRobotToGroupID"))
            Sqlcommand.Parameters("SearchRobotToGroupID").Value = SearchRobotToGroupID

            Sqlcommand.ExecuteNonQuery()
            Return True
        Catch e As System.Data.OleDb.OleDbException
            ' Determine which Sql error occured, and return an error message
            ErrorMessage = e.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks for the maximum key value and converts it with Convert.ToInt32 for a Long return. A
    ''' result with other than one row gives 0, and any exception falls into the empty Catch so the
    ''' function returns its default, 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()
            Dim sdlcommand As New OleDbCommand()
            sdlcommand.Connection = SqlConnection
            sdlcommand.CommandType = CommandType.Text
            Dim DvwTemp As DataView
            Dim strsql As String
            strsql = "Select Max(SearchRobotToGroupID) as MaxID From GroupToSearchRobots"
            sdlcommand = New OleDbCommand(strsql, SqlConnection)
            ' Create the adapter which will run the query
            Dim sdlAdapter As New OleDbDataAdapter(sdlcommand)
            ' Create the DataSet
            Dim sdlDataSet As New DataSet
            ' Run the query to retrieve the highest id
            sdlAdapter.Fill(sdlDataSet)
            ' Retrieve the value from the DataSet
            If sdlDataSet.Tables.Count > 0 Then
                DvwTemp = sdlDataSet.Tables(0).DefaultView
                If DvwTemp.Count = 1 Then
                    Return Convert.ToInt32(DvwTemp.Item(0)("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Loads the first cached row into the properties, or, when the cached list is empty, runs
    ''' GetDefaulValues and inserts a row from the current properties.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If (DvwGroupToSearchRobots.Count = 0) Then
            GetDefaulValues()
            ' After this insert the cache still holds the old empty view, so
            ' DvwGroupToSearchRobots keeps returning zero rows until ResetList runs.
            Return AddNew()
        Else
            ' The key from the first cached row is converted to text and back to a Guid, and Fetch
            ' then reads that row fresh from the database.
            Return Fetch(New System.Guid(DvwGroupToSearchRobots.Item(0)("SearchRobotToGroupID").ToString()))
        End If

    End Function

    ''' <summary>
    ''' Empty, so callers such as Clear and FetchFirst get no changes to the properties from it.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Sets every id property to Guid.Empty, which Fetch relies on so a lookup never mixes in
    ''' fields from a previous row.
    ''' </summary>
    Public Sub Clear()

        SearchRobotToGroupID = System.Guid.Empty
        UserGroupID = System.Guid.Empty
        SearchRobotsID = System.Guid.Empty

        'set the default values of the member variables for this record
        GetDefaulValues()
    End Sub

    ''' <summary>
    ''' Empty; nothing is saved when it is called.
    ''' </summary>
    Public Sub SaveAll()
    End Sub

#End Region

    ''' <summary>
    ''' Reloads the cache with no Criteria, still honoring SqlSpecial; call it after AddNew, Delete
    ''' or DeleteAll, as those leave GlDataView unchanged.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToSearchRobots()
    End Sub
    ''' <summary>
    ''' Queries only when the cache is Nothing; otherwise returns the existing view, which reflects
    ''' the last GetListGroupToSearchRobots call, filtered or not.
    ''' </summary>
    Public Property DvwGroupToSearchRobots() As DataView
        Get
            ' if the dataview has not been previously set, then set it
            If (GlDataView Is Nothing) Then
                GlDataView = GetListGroupToSearchRobots()

            End If

            Return GlDataView

        End Get

        Set(ByVal Value As DataView)
            ' The assigned value is ignored and a message box appears, so the cache can be
            ' replaced only by GetListGroupToSearchRobots or ResetList.
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, which makes AddNew create its own key; set it to True to insert the
    ''' SearchRobotToGroupID already on the object.
    ''' </summary>
    Private _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value

        End Set
    End Property

End Class
