' Keeps one row of the Forbidden table (a Guid key, a Name and a Url) in memory and moves it to
' and from the database through OleDb commands. A caller sets the properties and calls AddNew or
' Update, or calls Fetch with a key to load them; Delete removes the row whose key is currently
' held. Each database method first calls OpenConnection, which replaces the shared SqlConnection
' field. OleDb failures are reported by returning False and leaving the message in ErrorMessage. A
' list of all rows is cached in GlDataView; DvwForbidden fills it on first read, and
' GetListForbidden or ResetList refresh it.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
#End Region

Public Class ClsForbidden

    Public XmlFileName As String

    ''' <summary>
    ''' Cached list from the last GetListForbidden call; DvwForbidden fills it on first use and
    ''' ResetList reloads it.
    ''' </summary>
    Dim GlDataView As DataView

    Private _ForBiddenID As System.Guid
    Private _Name As String = ""
    Private _Url As String = ""
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' When not empty, this replaces the default select statement in GetListForbidden, and any
    ''' Criteria is still appended after it.
    ''' </summary>
    pRIVATE _SqlSpecial As String = ""
    ''' <summary>
    ''' Backing field of NoNewGuid; it is False by default, so AddNew generates a fresh key unless
    ''' told otherwise.
    ''' </summary>
    private _noNewguid as Boolean
    ' Function to query if we have valid settings
    ' Return: true if Forbidden records are found in data
    '         false in case of an error
    Public function HasItems() as Boolean
        try
            Dim ItemDataView As DataView
            ItemDataView = ClsGlobal.Query("Select Top 1 ForBiddenID from Forbidden")
            ' When the query returns no rows, nothing is assigned, so the function returns the
            ' Boolean default False, the same as after an error.
            if ItemDataView.Count > 0 then
                HasItems = True : Exit Function
            end If
        catch
            HasItems = False : Exit Function
        end Try
    End Function
    Public Property SqlSpecial() As String
        Get
            Return _SqlSpecial
        End Get
        Set(ByVal Value As String)
            _SqlSpecial = Value
        End Set
    End Property
    Public Function GetListForbidden(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim MyCommand As New OleDbCommand
        Dim DataView1 As DataView = Nothing
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text

        Dim SqlString As String
        ' Criteria is appended verbatim after " Where ", so with SqlSpecial empty and Criteria
        ' "Name = 'x'" the text becomes "Select  Forbidden.* From Forbidden  Where Name = 'x'".
        If SqlSpecial = "" Then

            SqlString = "Select  Forbidden.* "
            SqlString += "From Forbidden "
        Else
            SqlString = SqlSpecial
        End If
        If Criteria <> "" Then
            SqlString = SqlString & " Where " & Criteria
        End If

        MyCommand.CommandText = SqlString

        Dim MyAdapter As New OleDbDataAdapter(MyCommand)
        Dim MyDataSet As New DataSet

        ' Exceptions from Fill are not caught here and reach the caller; if no table comes back,
        ' Nothing is returned and also stored in the cache.
        MyAdapter.Fill(MyDataSet)
        If MyDataSet.Tables.Count > 0 Then
            DataView1 = MyDataSet.Tables(0).DefaultView
        End If


        ' Every list query, filtered or not, replaces the cached view that DvwForbidden returns.
        GlDataView = DataView1
        Return DataView1
    End Function

    Private Sub OpenConnection()

        ' Called at the start of each database method. ExecuteNonQuery needs an open connection,
        ' whereas the adapter Fill calls open a closed one themselves, so the write commands
        ' depend on the state of what GetConnection returns.
        SqlConnection = ClsGlobal.GetConnection()
    End Sub


    Public Function Update() As Boolean

        ' Validation runs before any database work; on failure ErrorMessage already holds the
        ' reason and nothing is written.
        If CheckData() = False Then
            Update = False
            exit function
        End If


        Try

            Dim crypto As New CommonLib.CryptoCore


            OpenConnection()
            Dim MyCommand As OleDbCommand
            Dim SqlString As String
            SqlString = "Update Forbidden Set"
            SqlString += "[Name] = @Name,"
            SqlString += "[Url] = @Url"

            SqlString += " Where [ForBiddenID] = @ForBiddenID"
            ' OleDb binds parameters by position, not by name, so they are added below in the same
            ' order as their placeholders: Name, Url, then ForBiddenID.
            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            'Name
            MyCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
            MyCommand.Parameters("Name").Size = 50
            ' An empty Name is stored as DBNull rather than an empty string; Fetch turns DBNull
            ' back into "" because Clear runs first.
            If Name <> "" Then
                MyCommand.Parameters("Name").Value = Name
            Else
                MyCommand.Parameters("Name").Value = System.DBNull.Value
            End If

            'Url
            MyCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
            MyCommand.Parameters("Url").Size = 250
            If Url <> "" Then
                MyCommand.Parameters("Url").Value = Url
            Else
                MyCommand.Parameters("Url").Value = System.DBNull.Value
            End If

            'where
            MyCommand.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            ' The row to change is picked by the key currently held, so Fetch or AddNew must have
            ' set ForBiddenID first; the affected-row count is not checked, so True is returned
            ' even when no row matches.
            MyCommand.Parameters("ForBiddenID").Value = ForBiddenID

            MyCommand.ExecuteNonQuery()
            Update = True

        Catch oExcept As OleDbException
            Update = False
            ErrorMessage = oExcept.Message
        End Try

    End Function

    Public Function AddNew() As Boolean

        If CheckData() = False Then
            AddNew = False
            exit function
        End If


        Dim crypto As New CommonLib.CryptoCore
        ' Unlike Update, the connection and parameter setup here sit outside the Try, so only a
        ' failure of ExecuteNonQuery becomes a False result.
        OpenConnection()
        Dim sqlString As String
        sqlString = "Insert Into Forbidden "
        sqlString += "(  [ForBiddenID],  [Name],  [Url])"
        sqlString += "Values ("
        sqlString += " @ForBiddenID , "
        sqlString += " @Name , "
        sqlString += " @Url )"

        Dim MyCommand As New OleDbCommand(sqlString, SqlConnection)

        'ForBiddenID
        MyCommand.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
        ' With NoNewGuid set, the caller's ForBiddenID becomes the key. Otherwise a new Guid is
        ' generated and written back to ForBiddenID, so a later Update, Delete or Fetch addresses
        ' the inserted row.
        If NoNewGuid then
            MyCommand.Parameters("ForBiddenID").Value = ForBiddenID
        else
            Dim theGuid As System.Guid
            theGuid = System.Guid.NewGuid
            MyCommand.Parameters("ForBiddenID").Value = theGuid
            ForBiddenID = theGuid
        end If

        'Name
        MyCommand.Parameters.Add(New OleDbParameter("Name", OleDbType.VarWChar))
        MyCommand.Parameters("Name").Size = 50
        If Name <> "" Then
            MyCommand.Parameters("Name").Value = Name
        Else
            MyCommand.Parameters("Name").Value = System.DBNull.Value
        End If

        'Url
        MyCommand.Parameters.Add(New OleDbParameter("Url", OleDbType.VarWChar))
        MyCommand.Parameters("Url").Size = 250
        If Url <> "" Then
            MyCommand.Parameters("Url").Value = Url
        Else
            MyCommand.Parameters("Url").Value = System.DBNull.Value
        End If


        Try

            MyCommand.ExecuteNonQuery()
            AddNew = True

        Catch oExcept As OleDbException
            Dim Message As String
            Message = oExcept.Message
            AddNew = False
            ErrorMessage = oExcept.Message

        End Try

    End Function

    Public Function Fetch(ByVal ForBiddenID As Guid) As Boolean

        Try

            ' Clear resets all properties first, so a DBNull column leaves its property at ""
            ' instead of a value kept from an earlier record.
            Clear()
            OpenConnection()

            Dim MyCommand As New OleDbCommand
            Dim TheDataView As DataView
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            ' The requested key is kept even if the query finds nothing or fails.
            _ForBiddenID = ForBiddenID

            Dim MyDataSet As DataSet
            Dim SqlString As String
            SqlString = "Select * From Forbidden " & _
                        "where 	ForBiddenID = @ForBiddenID"

            MyCommand = New OleDbCommand(SqlString, SqlConnection)


            MyCommand.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            MyCommand.Parameters("ForBiddenID").Value = ForBiddenID

            Dim MyAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet
            MyAdapter.Fill(MyDataSet)

            'Verify if DataSet contains at least one DataTable object
            If MyDataSet.Tables.Count > 0 Then

                ' Get the first DataTable from DataSet
                TheDataView = MyDataSet.Tables(0).DefaultView
                'Verify if DataView does contain a record
                If TheDataView.Count = 1 Then

                    'Load all the column values from the DataView into the properties

                    'ForBiddenID
                    If Not IsDBNull(TheDataView(0)("ForBiddenID")) Then
                        Dim tmpConvert As New System.ComponentModel.GuidConverter

                        ' The column value is converted to text by GuidConverter and then parsed
                        ' back into a Guid.
                        ForBiddenID = New Guid(tmpConvert.ConvertToString((TheDataView(0)("ForBiddenID"))))
                    End If

                    'Name
                    If Not IsDBNull(TheDataView(0)("Name")) Then
                        Name = CType(TheDataView(0)("Name"), String)
                    End If

                    'Url
                    If Not IsDBNull(TheDataView(0)("Url")) Then
                        Url = CType(TheDataView(0)("Url"), String)
                    End If


                    Dim crypto As New CommonLib.CryptoCore
                    ' Success requires exactly one row; when the DataSet has no table at all, no
                    ' branch assigns Fetch and it returns the Boolean default False.
                    Fetch = True
                Else
                    ' REturn false - fetch failed - no record or more then 1 record returned
                    Fetch = False
                End If
            End If

        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Fetch = False
        End Try

        exit Function

    End Function

 
    Public Function CheckData() As Boolean

        ' The limits match the parameter sizes 50 and 250 used by Update and AddNew. For example,
        ' a 51-character Name returns False with the Name message, and Url is not checked in that
        ' case. The getters never return Nothing, so Length never meets a null reference.
        If Me.Name.Length > 50 Then
            ErrorMessage = "Name can have maximum 50 characters"
            Return False
        End If
        If Me.Url.Length > 250 Then
            ErrorMessage = "Url can have maximum 250 characters"
            Return False
        End If

        CheckData = True

    End Function


    Public Property ForBiddenID() As Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal Value As Guid)
            _ForBiddenID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            ' Turns Nothing into "" on read, so callers and CheckData can use string members
            ' without a null check.
            IF _Name = Nothing then _Name = ""
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property Url() As String
        Get
            IF _Url = Nothing then _Url = ""
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            ' Removes every row without touching GlDataView, so the cached list keeps its old rows
            ' until ResetList is called.
            SqlString = "Delete * From Forbidden "
            Dim MyCommand As OleDbCommand
            MyCommand = New OleDbCommand(SqlString, SqlConnection)
            MyCommand.ExecuteNonQuery()
            DeleteAll = True

        Catch oExcept As OleDbException
            DeleteAll = False
            ErrorMessage = oExcept.Message
        End Try
    End Function

    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            SqlString = "Delete From Forbidden Where "
            SqlString += " ForBiddenID = @ForBiddenID"
            Dim MyCommand As OleDbCommand
            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("ForBiddenID", OleDbType.Guid, 8, "ForBiddenID"))
            ' Deletes by the key currently held rather than by an argument, so the object must
            ' have been fetched or saved first.
            MyCommand.Parameters("ForBiddenID").Value = ForBiddenID

            MyCommand.ExecuteNonQuery()
            Delete = True


        Catch oExcept As OleDbException
            Delete = False
            ErrorMessage = oExcept.Message
        End Try

    End Function


    Private Function GetNewId() As Long
        Try

            OpenConnection()
            Dim MyCommand As New OleDbCommand
            Dim TheDataView As DataView
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            Dim MyDataSet As DataSet
            Dim SqlString As String
            ' Reads the largest key as MaxID and converts it to Int32. A result other than one row
            ' gives 0, and any exception is swallowed, which leaves the default 0.
            SqlString = "Select Max(ForBiddenID) as MaxID From Forbidden"

            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            Dim MyAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet
            MyAdapter.Fill(MyDataSet)

            'Verify if DataSet contains at least one DataTable object
            If MyDataSet.Tables.Count > 0 Then

                ' Get the first DataTable from DataSet
                TheDataView = MyDataSet.Tables(0).DefaultView
                'Verify if DataView does contain a record
                If TheDataView.Count = 1 Then
                    GetNewId = CType(TheDataView(0)("MaxID"), Int32)
                Else
                    GetNewId = 0
                End If
            End If

        Catch
        End Try
        exit Function

    End Function


    Public Function FetchFirst() As Boolean
        ' With an empty list, a record is inserted from the current property values
        ' (GetDefaulValues sets none) and the result of AddNew is returned. Otherwise the first
        ' cached row is loaded, which needs its ForBiddenID value to be a Guid for the CType to
        ' succeed.
        If DvwForbidden.Count = 0 Then
            GetDefaulValues()

            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CType(DvwForbidden.Item(0)("ForBiddenID"), Guid))
        End If
    End Function


    Public Sub GetDefaulValues()

    End Sub

    Public Sub Clear()
        ' Fetch relies on this to stop values of a previous record from surviving; the empty
        ' GetDefaulValues hook is called last.
        ForBiddenID = System.Guid.Empty
        Name = ""
        Url = ""
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    Public Sub ResetList()
        GlDataView = GetListForbidden()

    End Sub


    Public Property DvwForbidden() As DataView
        Get
            ' Lazy load: the first read queries the table, and later reads return the cache until
            ' ResetList or another GetListForbidden call replaces it. Assigning to the property
            ' only shows a message box and leaves the cache unchanged.
            If GlDataView Is Nothing Then
                GlDataView = GetListForbidden()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    public Property NoNewGuid as Boolean
        Get
            ' Only AddNew reads this flag: set it to True to insert the row under the ForBiddenID
            ' already assigned.
            NoNewGuid = _noNewguid
        End Get
        Set
            _noNewguid = Value
        End Set
    End Property

End Class
