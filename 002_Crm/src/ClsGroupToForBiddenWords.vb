' Reads and writes rows of the GroupToForBiddenWords table, each holding a key Guid plus the
' UserGroupID and ForbiddenWordID Guid columns, through three Guid properties on the instance.
' Fetch loads one row by key into the properties, AddNew inserts the properties as a new row, and
' Update and Delete act on the row named by the current key property, so that key must be fetched
' or assigned first. GetListGroupToForBiddenWords runs a list query and caches its view in
' GlDataView, which DvwGroupToForBiddenWords and FetchFirst read. Apart from HasItems, each method
' that reaches the database first takes a connection from ClsGlobal.GetConnection. Update, AddNew,
' Fetch, Delete and DeleteAll catch OleDbException, store its message in ErrorMessage and return
' False.
Imports System.Data.OleDb
Imports System.ComponentModel

Public Class ClsGroupToForBiddenWords

	Public XmlFileName As String

    ''' <summary>
    ''' Cached result of the last list query. It is filled lazily by DvwGroupToForBiddenWords and
    ''' overwritten by every GetListGroupToForBiddenWords call, including calls with a criteria, so
    ''' FetchFirst sees whichever list was loaded last.
    ''' </summary>
    Dim GlDataView As DataView

    ''' <summary>
    ''' Backing fields for the three Guid columns. Clear resets them to Guid.Empty and Fetch fills
    ''' them from the matching row.
    ''' </summary>
    Dim _GroupToForBiddenWordsID As Guid
    Dim _UserGroupID As Guid
    Dim _ForbiddenWordID As Guid


    Public SqlConnection As New OleDbConnection
	''' <summary>
	''' Holds the message of the last caught OleDbException. A later successful call does not clear
	''' it, so check the Boolean result before reading it.
	''' </summary>
	Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' When empty, the list query uses the default select of all columns. Any other value replaces
    ''' that whole statement.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the key already in GroupToForBiddenWordsID instead of generating a
    ''' new Guid.
    ''' </summary>
    Private _noNewguid As Boolean

	''' <summary>
	''' Asks ClsGlobal.Query for at most one key and returns True when a row comes back. Any
	''' exception yields False, and an empty result falls through to the function's default value,
	''' which is also False.
	''' </summary>
	Public Function HasItems() As Boolean
        Try
            Dim CheckDv As DataView = ClsGlobal.Query("Select Top 1 GroupToForBiddenWordsID from GroupToForBiddenWords")
            If CheckDv.Count > 0 Then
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
	''' Builds the select text, appends Criteria verbatim after a Where keyword, and returns the
	''' first table's default view, or Nothing if the fill produced no table. Example: Criteria
	''' "UserGroupID = X" with no SqlSpecial gives "Select  GroupToForBiddenWords.* From
	''' GroupToForBiddenWords  Where UserGroupID = X". Exceptions are not caught here.
	''' </summary>
	Public Function GetListGroupToForBiddenWords(Optional ByVal Criteria As String = "") As DataView
		OpenConnection()
		Dim Sql As String
		Dim SqlCommand As New OleDbCommand
		GetListGroupToForBiddenWords = Nothing
		SqlCommand.Connection = SqlConnection
		SqlCommand.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			Sql = "Select  GroupToForBiddenWords.* "
			Sql += "From GroupToForBiddenWords "
		Else
			Sql = SqlSpecial
		End If
		If Criteria <> "" Then
			Sql += " Where " & Criteria
		End If
		SqlCommand.CommandText = Sql
		Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
		Dim DataSet As New DataSet
		DataAdapter.Fill(DataSet)
		If DataSet.Tables.Count > 0 Then
			GetListGroupToForBiddenWords = DataSet.Tables(0).DefaultView
		End If
        ' Whatever was returned, including Nothing, becomes the cached list.
        GlDataView = GetListGroupToForBiddenWords
    End Function
	''' <summary>
	''' Replaces the shared SqlConnection field on each call, so commands built afterwards use
	''' whatever ClsGlobal.GetConnection returns at that moment.
	''' </summary>
	Private Sub OpenConnection()
		SqlConnection = ClsGlobal.GetConnection
    End Sub


    ''' <summary>
    ''' Writes the two non-key properties to the row whose key equals GroupToForBiddenWordsID. After
    ''' Clear that key is Guid.Empty, so fetch or assign the key first. Returns False when CheckData
    ''' rejects the data or the command raises an OleDbException.
    ''' </summary>
    Public Function Update() As Boolean
		Dim UpdateString As String
        If Not CheckData() Then
            Return False
        End If
        Try
            Dim crypto As New CommonLib.CryptoCore
            OpenConnection()
            UpdateString = "Update GroupToForBiddenWords Set"
			UpdateString += "[UserGroupID] = @UserGroupID,"
			UpdateString += "[ForbiddenWordID] = @ForbiddenWordID"
			UpdateString += " Where [GroupToForBiddenWordsID] = @GroupToForBiddenWordsID"
            Dim Sql As String = UpdateString
            Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)

            ' OleDb binds parameters by position, not by name, so they are added in the order
            ' their placeholders appear in the statement: the two data columns, then the key.
            SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
            SqlCommand.Parameters("UserGroupID").Value = UserGroupID
            SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
            SqlCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID
            SqlCommand.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            SqlCommand.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException

            ErrorMessage = myOleDbException.Message
            Return False
        End Try
    End Function
	''' <summary>
	''' Inserts the current properties as a new row. Connection and command setup happen outside the
	''' Try, so only failures of the execute itself become ErrorMessage and False.
	''' </summary>
	Public Function AddNew() As Boolean
        Dim Insert As String
        Dim PkID As Guid
        If Not CheckData() Then
            Return False
        End If
        Dim crypto As New CommonLib.CryptoCore
        OpenConnection()
        Insert = "Insert Into GroupToForBiddenWords ( " & _
                            " [GroupToForBiddenWordsID], " & _
                            " [UserGroupID], " & _
                            " [ForbiddenWordID])"
        Insert += "Values ( @GroupToForBiddenWordsID , " & _
                                " @UserGroupID , " & _
                                " @ForbiddenWordID )"

        Dim Sql As String = Insert
        Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
        SqlCommand.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
        ' With NoNewGuid the caller's key is used unchanged. Otherwise a fresh Guid is generated
        ' and written back to the property, so a following Update or Delete on this instance
        ' addresses the row just inserted.
        If NoNewGuid Then
            SqlCommand.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
        Else
            PkID = System.Guid.NewGuid
            SqlCommand.Parameters("GroupToForBiddenWordsID").Value = PkID
            GroupToForBiddenWordsID = PkID
        End If

        SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
        SqlCommand.Parameters("UserGroupID").Value = UserGroupID
        SqlCommand.Parameters.Add(New OleDbParameter("ForbiddenWordID", OleDbType.Guid, 8, "ForbiddenWordID"))
        SqlCommand.Parameters("ForbiddenWordID").Value = ForbiddenWordID

        Try
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException
            Dim Mystr As String = myOleDbException.Message
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try
    End Function
	''' <summary>
	''' Loads the row with the given key into the properties and returns True only when exactly one
	''' row matches. Clear runs first, so on a miss the non-key properties stay Guid.Empty while the
	''' key field keeps the requested value.
	''' </summary>
	Public Function Fetch(GroupToForBiddenWordsID As Guid) As Boolean
        Try
            Clear()
            Dim crypto As CommonLib.CryptoCore
            OpenConnection()
            Dim Sql As String
            Dim SqlCommand As New OleDbCommand
            Dim DataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            ' The parameter shadows the property of the same name, so this is the assignment that
            ' stores the key on the instance. The later assignment to GroupToForBiddenWordsID
            ' inside the row check changes only the parameter.
            Me._GroupToForBiddenWordsID = GroupToForBiddenWordsID
            Sql = "Select * From GroupToForBiddenWords where 	" & _
                                "GroupToForBiddenWordsID = @GroupToForBiddenWordsID"
            SqlCommand = New OleDbCommand(Sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            SqlCommand.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)

            ' If the fill returns no table, the function falls off the end and returns its
            ' default, False.
            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then

                    ' Each column is copied only when it is not DBNull, by converting the stored
                    ' value to its string form and parsing that back into a Guid. A null column
                    ' leaves the property at the Guid.Empty set by Clear.
                    If (Not IsDBNull(DataView(0)("GroupToForBiddenWordsID"))) Then
                        Dim G As New GuidConverter
                        GroupToForBiddenWordsID = New Guid(G.ConvertToString(DataView(0)("GroupToForBiddenWordsID")))
                    End If

                    If (Not IsDBNull(DataView(0)("UserGroupID"))) Then
                        Dim G As New GuidConverter
                        UserGroupID = New Guid(G.ConvertToString(DataView(0)("UserGroupID")))
                    End If

                    If (Not IsDBNull(DataView(0)("ForbiddenWordID"))) Then
                        Dim G As New GuidConverter
                        ForbiddenWordID = New Guid(G.ConvertToString(DataView(0)("ForbiddenWordID")))
                    End If


                    crypto = New CommonLib.CryptoCore
                    Return (True)
                Else
                    Return (False)
                End If

            End If
        Catch myOleDbException As OleDbException
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try
    End Function
		''' <summary>
		''' Validation gate checked by AddNew and Update. It currently accepts every state.
		''' </summary>
		Public Function CheckData() As Boolean
        CheckData = True

        Return CheckData
    End Function

	Public Property GroupToForBiddenWordsID As Guid
		Get
			Return _GroupToForBiddenWordsID
		End Get
		Set(Value As Guid)
			_GroupToForBiddenWordsID = Value
		End Set
	End Property
	Public Property UserGroupID As Guid
		Get
			Return _UserGroupID
		End Get
		Set(Value As Guid)
			_UserGroupID = Value
		End Set
	End Property
	Public Property ForbiddenWordID As Guid
		Get
			Return _ForbiddenWordID
		End Get
		Set(Value As Guid)
			_ForbiddenWordID = Value
		End Set
	End Property


    Public Function BeforeUpdate() As Boolean
        ' You can add any coded business rules and validations in this function
        BeforeUpdate = True
    End Function

	''' <summary>
	''' Removes every row of the table with no condition. On an OleDbException it returns False with
	''' ErrorMessage set.
	''' </summary>
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()
			Dim DeleteCmd As String
            DeleteCmd = "Delete * From GroupToForBiddenWords "
			Dim Sql As String = DeleteCmd
			Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
			SqlCommand.ExecuteNonQuery()
			Return True
		Catch myOleDbException As OleDbException
			ErrorMessage = myOleDbException.Message
			Return False
		End Try
    End Function
    ''' <summary>
    ''' Deletes only the row keyed by the current GroupToForBiddenWordsID. It returns True even when
    ''' no row matched, because the affected-row count is not checked.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim DeleteCmd As String
            DeleteCmd = "Delete From GroupToForBiddenWords Where "
            DeleteCmd += " GroupToForBiddenWordsID = @GroupToForBiddenWordsID"
            Dim Sql As String = DeleteCmd
            Dim SqlCommand As New OleDbCommand(Sql, SqlConnection)
            SqlCommand.Parameters.Add(New OleDbParameter("GroupToForBiddenWordsID", OleDbType.Guid, 8, "GroupToForBiddenWordsID"))
            SqlCommand.Parameters("GroupToForBiddenWordsID").Value = GroupToForBiddenWordsID
            SqlCommand.ExecuteNonQuery()
            Return True
        Catch myOleDbException As OleDbException
            ErrorMessage = myOleDbException.Message
            Return (False)
        End Try

    End Function
    Private Function GetNewId() As Int64
        Try
            OpenConnection()
            Dim Sql As String
            Dim SqlCommand As New OleDbCommand
            Dim DataView As DataView
            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text
            Sql = "Select Max(GroupToForBiddenWordsID) as MaxID From GroupToForBiddenWords"
            SqlCommand = New OleDbCommand(Sql, SqlConnection)

            Dim DataAdapter As New OleDbDataAdapter(SqlCommand)
            Dim DataSet As New DataSet
            DataAdapter.Fill(DataSet)

            If DataSet.Tables.Count > 0 Then
                DataView = DataSet.Tables(0).DefaultView
                If DataView.Count = 1 Then
                    GetNewId = CInt(DataView(0)("MaxID"))
                Else
                    GetNewId = 0
                End If

            End If
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Reading DvwGroupToForBiddenWords loads the list on first use. If the list is empty, the
    ''' instance's current values are inserted as a new row and AddNew's result is returned.
    ''' Otherwise the first listed row is loaded by parsing its key column's text as a Guid.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwGroupToForBiddenWords.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(New Guid(DvwGroupToForBiddenWords(0)("GroupToForBiddenWordsID").ToString()))
        End If
    End Function
    ''' <summary>
    ''' Hook for default property values, called by Clear and FetchFirst. It sets nothing.
    ''' </summary>
    Public Sub GetDefaulValues()
    End Sub
    ''' <summary>
    ''' Resets all three Guid properties to Guid.Empty before applying defaults. Fetch calls this so
    ''' no values from a previous row survive.
    ''' </summary>
    Public Sub Clear()
        GroupToForBiddenWordsID = System.Guid.Empty
        UserGroupID = System.Guid.Empty
        ForbiddenWordID = System.Guid.Empty
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Forces a fresh unfiltered list into the cache, discarding any filtered view left by an
    ''' earlier criteria query.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListGroupToForBiddenWords("")
    End Sub
    ''' <summary>
    ''' Reading returns the cached view, loading the full table on first access. Assigning only
    ''' shows a message box and leaves the cache unchanged.
    ''' </summary>
    Public Property DvwGroupToForBiddenWords() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroupToForBiddenWords("")
            End If
            Return (GlDataView)
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property


    Public Property NoNewGuid As Boolean
        Get
            Return _noNewguid
        End Get
        Set(Value As Boolean)
            _noNewguid = Value
        End Set
    End Property
End Class
