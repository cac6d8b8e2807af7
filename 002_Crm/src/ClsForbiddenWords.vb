' Holds one ForbiddenWords row (a Guid key and a Word of up to 100 characters) and copies it
' between its properties and the database through OleDb. Fetch fills the properties, or the caller
' sets them, and AddNew or Update stores them. Delete and DeleteAll remove rows, and ExistsWord
' checks whether a given word is already stored. Every database method starts with OpenConnection,
' which swaps in the connection from ClsGlobal. OleDb errors turn into a False result with
' ErrorMessage set. GlDataView caches the full list, which DvwForbiddenWords loads on first read
' and FetchFirst uses to pick a record.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
#End Region

Public Class ClsForbiddenWords

    Public XmlFileName As String

    ''' <summary>
    ''' Cache behind DvwForbiddenWords, replaced by each GetListForbiddenWords call and reloaded by
    ''' ResetList.
    ''' </summary>
    Dim GlDataView As DataView

    Private _ForbiddenWordID As System.Guid
    Private _Word As String = ""
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' A non-empty value is used as the whole select statement in GetListForbiddenWords, with any
    ''' Criteria still appended.
    ''' </summary>
    pRIVATE _SqlSpecial As String = ""
    ''' <summary>
    ''' Backing field of NoNewGuid; while False, AddNew creates its own key.
    ''' </summary>
    private _noNewguid as Boolean
    ' Function to query if we have valid settings
    ' Return: true if ForbiddenWords records are found in data
    '         false in case of an error
    Public function HasItems() as Boolean
        try
            Dim ItemDataView As DataView
            ItemDataView = ClsGlobal.Query("Select Top 1 ForbiddenWordID from ForbiddenWords")
            ' An empty result skips the assignment, so the Boolean default False is returned just
            ' as when the query throws.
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
    Public Function GetListForbiddenWords(Optional ByVal Criteria As String = "") As DataView

        OpenConnection()
        Dim MyCommand As New OleDbCommand
        Dim DataView1 As DataView = Nothing
        MyCommand.Connection = SqlConnection
        MyCommand.CommandType = CommandType.Text

        Dim SqlString As String
        ' Criteria is raw SQL text joined with " Where "; for example Criteria "Word = 'abc'"
        ' yields "Select  ForbiddenWords.* From ForbiddenWords  Where Word = 'abc'".
        If SqlSpecial = "" Then

            SqlString = "Select  ForbiddenWords.* "
            SqlString += "From ForbiddenWords "
        Else
            SqlString = SqlSpecial
        End If
        If Criteria <> "" Then
            SqlString = SqlString & " Where " & Criteria
        End If

        MyCommand.CommandText = SqlString

        Dim MyAdapter As New OleDbDataAdapter(MyCommand)
        Dim MyDataSet As New DataSet

        ' Fill errors are not caught and reach the caller; with no result table the method returns
        ' Nothing and caches it.
        MyAdapter.Fill(MyDataSet)
        If MyDataSet.Tables.Count > 0 Then
            DataView1 = MyDataSet.Tables(0).DefaultView
        End If


        ' Any list query, including a filtered one, becomes the list that DvwForbiddenWords hands
        ' out.
        GlDataView = DataView1
        Return DataView1
    End Function

    Private Sub OpenConnection()

        ' Each database method calls this first. Fill opens a closed connection itself, but
        ' ExecuteNonQuery requires an open one, so inserts, updates and deletes depend on
        ' GetConnection returning it open.
        SqlConnection = ClsGlobal.GetConnection()
    End Sub


    Public Function Update() As Boolean

        ' A Word longer than 100 characters stops here with ErrorMessage set and no database
        ' access.
        If CheckData() = False Then
            Update = False
            exit function
        End If


        Try

            Dim crypto As New CommonLib.CryptoCore


            OpenConnection()
            Dim MyCommand As OleDbCommand
            Dim SqlString As String
            SqlString = "Update ForbiddenWords Set"
            SqlString += "[Word] = @Word"

            SqlString += " Where [ForbiddenWordID] = @ForbiddenWordID"
            ' OleDb matches parameters by position, so Word is added before ForbiddenWordID,
            ' following the placeholder order in the statement.
            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            'Word
            MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
            MyCommand.Parameters("Word").Size = 100
            ' An empty Word is written as DBNull; reading it back through Fetch yields "" again.
            If Word <> "" Then
                MyCommand.Parameters("Word").Value = Word
            Else
                MyCommand.Parameters("Word").Value = System.DBNull.Value
            End If

            'where
            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            ' The update targets the key currently held; the number of affected rows is ignored,
            ' so True is returned even if that key is not in the table.
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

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
        ' Opening the connection and building the command happen outside the Try, so only an
        ' ExecuteNonQuery failure is reported through ErrorMessage.
        OpenConnection()
        Dim sqlString As String
        sqlString = "Insert Into ForbiddenWords "
        sqlString += "(  [ForbiddenWordID],  [Word])"
        sqlString += "Values ("
        sqlString += " @ForbiddenWordID , "
        sqlString += " @Word )"

        Dim MyCommand As New OleDbCommand(sqlString, SqlConnection)

        'ForbiddenWordID
        MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
        ' NoNewGuid True inserts under the caller's ForbiddenWordID. Otherwise a fresh Guid is
        ' both sent and stored in the property, so the object then refers to the new row.
        If NoNewGuid then
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID
        else
            Dim theGuid As System.Guid
            theGuid = System.Guid.NewGuid
            MyCommand.Parameters("ForbiddenWordID").Value = theGuid
            ForbiddenWordID = theGuid
        end If

        'Word
        MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
        MyCommand.Parameters("Word").Size = 100
        If Word <> "" Then
            MyCommand.Parameters("Word").Value = Word
        Else
            MyCommand.Parameters("Word").Value = System.DBNull.Value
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

    Public Function Fetch(ByVal ForbiddenWordID As Guid) As Boolean

        Try

            ' Clearing first means a DBNull column ends as "" rather than keeping a value from a
            ' previously loaded word.
            Clear()
            OpenConnection()

            Dim MyCommand As New OleDbCommand
            Dim TheDataView As DataView
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            ' The requested key stays in the object whether or not a row is found.
            _ForbiddenWordID = ForbiddenWordID

            Dim MyDataSet As DataSet
            Dim SqlString As String
            SqlString = "Select * From ForbiddenWords " & _
                        "where 	ForbiddenWordID = @ForbiddenWordID"

            MyCommand = New OleDbCommand(SqlString, SqlConnection)


            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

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

                    'ForbiddenWordID
                    If Not IsDBNull(TheDataView(0)("ForbiddenWordID")) Then
                        Dim tmpConvert As New System.ComponentModel.GuidConverter

                        ' The stored value is rendered as text with GuidConverter and parsed into
                        ' a new Guid.
                        ForbiddenWordID = New Guid(tmpConvert.ConvertToString((TheDataView(0)("ForbiddenWordID"))))
                    End If

                    'Word
                    If Not IsDBNull(TheDataView(0)("Word")) Then
                        Word = CType(TheDataView(0)("Word"), String)
                    End If


                    Dim crypto As New CommonLib.CryptoCore
                    ' True needs exactly one matching row; with no result table, Fetch is never
                    ' assigned and returns the default False.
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

        ' The limit equals the size of the Word parameter in Update and AddNew. A 101-character
        ' word fails here, and because the getter never returns Nothing, Length is always defined.
        If Me.Word.Length > 100 Then
            ErrorMessage = "Word can have maximum 100 characters"
            Return False
        End If

        CheckData = True

    End Function


    Public Property ForbiddenWordID() As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal Value As Guid)
            _ForbiddenWordID = Value
        End Set
    End Property

    Public Property Word() As String
        Get
            ' Nothing is replaced by "" on read, so Word can always be compared and measured
            ' directly.
            IF _Word = Nothing then _Word = ""
            Return _Word
        End Get
        Set(ByVal Value As String)
            _Word = Value
        End Set
    End Property


    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlString As String
            ' Every row is removed but the cached list is not, so call ResetList afterwards to see
            ' the empty table.
            SqlString = "Delete * From ForbiddenWords "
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
            SqlString = "Delete From ForbiddenWords Where "
            SqlString += " ForbiddenWordID = @ForbiddenWordID"
            Dim MyCommand As OleDbCommand
            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            ' The key comes from the ForbiddenWordID property, which Fetch or AddNew sets
            ' beforehand.
            MyCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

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
            ' The largest key is read as MaxID and converted to Int32. Anything other than one
            ' result row gives 0, and exceptions are swallowed, leaving the default 0.
            SqlString = "Select Max(ForbiddenWordID) as MaxID From ForbiddenWords"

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
        ' An empty list leads to inserting a record from the current properties, since
        ' GetDefaulValues assigns nothing; otherwise the first cached row is fetched.
        If DvwForbiddenWords.Count = 0 Then
            GetDefaulValues()

            FetchFirst = AddNew()
            ' After a successful insert the cache is reloaded; otherwise it would still report
            ' zero rows and the next FetchFirst would insert another record.
            If FetchFirst Then ResetList()
        Else
            ' The key is rebuilt from its text form, which works whether the cached column holds a
            ' Guid or a string in Guid format.
            FetchFirst = Fetch(New Guid(DvwForbiddenWords.Item(0)("ForbiddenWordID").ToString()))
        End If
    End Function


    Public Sub GetDefaulValues()

    End Sub

    Public Sub Clear()
        ' Fetch calls this before loading, so no value from the previous record remains; the empty
        ' GetDefaulValues hook runs last.
        ForbiddenWordID = System.Guid.Empty
        Word = ""
        GetDefaulValues()
    End Sub

    Public Sub SaveAll()
    End Sub

    Public Sub ResetList()
        GlDataView = GetListForbiddenWords()

    End Sub


    Public Property DvwForbiddenWords() As DataView
        Get
            ' The first read runs the list query, and later reads reuse the cache until ResetList
            ' or GetListForbiddenWords replaces it. Setting the property just shows a message box.
            If GlDataView Is Nothing Then
                GlDataView = GetListForbiddenWords()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    Public Function ExistsWord(ByVal Word As String) As Boolean
        Try

            OpenConnection()
            Dim MyCommand As New OleDbCommand
            Dim TheDataView As DataView
            MyCommand.Connection = SqlConnection
            MyCommand.CommandType = CommandType.Text

            Dim MyDataSet As DataSet
            Dim SqlString As String
            SqlString = "Select [Word] From ForbiddenWords where Word = @Word"

            MyCommand = New OleDbCommand(SqlString, SqlConnection)

            MyCommand.Parameters.Add(New OleDbParameter("Word", OleDbType.VarWChar))
            ' The argument hides the Word property, so the stored property is not used here;
            ' If(Word, "") sends an empty string when the argument is Nothing.
            MyCommand.Parameters("Word").Value = If(Word, "")

            Dim MyAdapter As New OleDbDataAdapter(MyCommand)
            MyDataSet = New DataSet
            MyAdapter.Fill(MyDataSet)

            ' Any matching row gives True, including duplicates. Every exception is swallowed,
            ' including one from a missing result table, and that leaves the default False.
            If MyDataSet.Tables(0).Rows.Count > 0 Then
                ExistsWord = True
                Exit Function
            Else
                ExistsWord = False
            End If

        Catch
        End Try
        exit Function

    End Function
    public Property NoNewGuid as Boolean
        Get
            ' AddNew is the only reader: True keeps the ForbiddenWordID already set as the key of
            ' the inserted row.
            NoNewGuid = _noNewguid
        End Get
        Set
            _noNewguid = Value
        End Set
    End Property

End Class
