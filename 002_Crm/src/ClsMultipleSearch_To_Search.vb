' Maps one row of the MultipleSearch_To_Search table to in-memory properties (row key, SearchID,
' MultipeSearchID, Sequence) and reads and writes that row through OleDb. Every database method
' first calls OpenConnection, which replaces SqlConnection with the connection returned by
' ClsGlobal.GetConnection. Fetch loads a row into the properties, AddNew and Update write the
' properties back, and Delete removes the row whose key is in MultipleSearch_To_SearchID. That key
' therefore has to be set by Fetch, AddNew or the property before Update or Delete is called.
' GlDataView caches the row list and is shared by GetListMultipleSearch_To_Search,
' DvwMultipleSearch_To_Search, FetchFirst and GetNewSequence, so each of them sees the others'
' loads and sort order.
Imports System.Data.OleDb
Imports Crm.ClsMain.Temporary
Imports CrmSecurity
Imports System.Math
Imports Microsoft.VisualBasic


Public Class ClsMultipleSearch_To_Search
    Public XmlFileName As String
    ''' <summary>
    ''' Cached row list. DvwMultipleSearch_To_Search fills it on first read, and each
    ''' GetListMultipleSearch_To_Search or ResetList call replaces it.
    ''' </summary>
    Dim GlDataView As DataView
    Private _MultipleSearch_To_SearchID As System.Guid
    Private _SearchID As System.Guid
    Private _MultipeSearchID As System.Guid
    Private _Sequence As Long
    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' When not empty, this text replaces the default SELECT in GetListMultipleSearch_To_Search,
    ''' and any Criteria is still appended after it.
    ''' </summary>
    Private _SqlSpecial As String = ""
    ''' <summary>
    ''' When True, AddNew inserts the current MultipleSearch_To_SearchID instead of generating a new
    ''' key. ImportDataView sets it for the length of an import.
    ''' </summary>
    Private _noNewguid As Boolean
    ''' <summary>
    ''' Reads at most one row. If the query returns no rows, no Return runs and the function yields
    ''' the Boolean default, False, the same result as a failed query.
    ''' </summary>
    Public Function HasItems() As Boolean
        ' Return True if there are items
        Try
            Dim Dvw As DataView
            Dvw = ClsGlobal.Query("Select Top 1 MultipleSearch_To_SearchID from MultipleSearch_To_Search")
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
    ''' Criteria is raw SQL spliced after " Where ", for example "Sequence &gt; 2" gives "...From
    ''' MultipleSearch_To_Search  Where Sequence &gt; 2". The result is also stored in GlDataView,
    ''' so a filtered call narrows what DvwMultipleSearch_To_Search and FetchFirst see until the
    ''' next reload.
    ''' </summary>
    Public Function GetListMultipleSearch_To_Search(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim sqlCmd As New OleDbCommand
        Dim SqlText As String
        Dim dtsSource As DataSet
        Dim dtaSource As OleDbDataAdapter
        Dim dvwSource As DataView
        dvwSource = Nothing

        sqlCmd.Connection = SqlConnection
        sqlCmd.CommandType = CommandType.Text

        If SqlSpecial = "" Then
            SqlText = "Select  MultipleSearch_To_Search.* "

            SqlText = SqlText & "From MultipleSearch_To_Search "
        Else
            SqlText = SqlSpecial
        End If

        If Criteria <> "" Then
            SqlText = SqlText & " Where " & Criteria
        End If

        sqlCmd.CommandText = SqlText
        dtaSource = New OleDbDataAdapter(sqlCmd)
        dtsSource = New DataSet
        dtaSource.Fill(dtsSource)
        ' If the fill produced no table, Nothing is both returned and cached.
        If dtsSource.Tables.Count > 0 Then
            dvwSource = dtsSource.Tables(0).DefaultView
        End If
        GlDataView = dvwSource
        Return dvwSource
    End Function

    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection
    End Sub

    ''' <summary>
    ''' Writes the three data columns to the row matched by the current key. The Add calls must stay
    ''' in the same order as the placeholders in the SQL text, because OleDb parameters are matched
    ''' by position rather than by name.
    ''' </summary>
    Public Function Update() As Boolean
        If not CheckData Then
            Return False
        End If
        Try
            Dim Crypt As CommonLib.CryptoCore
            Crypt = new CommonLib.CryptoCore
            OpenConnection()
            Dim SqlText As String
            SqlText = "Update MultipleSearch_To_Search Set"


            SqlText = SqlText & "[SearchID] = @SearchID,"


            SqlText = SqlText & "[MultipeSearchID] = @MultipeSearchID,"


            SqlText = SqlText & "[Sequence] = @Sequence"

            ' The key placeholder comes last in the text, so its parameter is also added last.
            SqlText = SqlText & " Where [MultipleSearch_To_SearchID] = @MultipleSearch_To_SearchID"
            Dim sqlC As New OleDbCommand(SqlText, Sqlconnection)


            sqlC.Parameters.Add(New OleDbParameter("SearchID", OleDbType.Guid, 8, "SearchID"))
            sqlC.Parameters("SearchID").Value = SearchID


            sqlC.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
            sqlC.Parameters("MultipeSearchID").Value = MultipeSearchID


            sqlC.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
            sqlC.Parameters("Sequence").Value = Sequence


            sqlC.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID

            sqlC.ExecuteNonQuery()
            ' Returns True even when no row had the key, because the affected-row count is not
            ' checked.
            Return True
        Catch SqlEx As OleDbException
            Dim sqlError As OleDbException
            sqlError = SqlEx
            ErrorMessage = sqlError.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always replaces Sequence with GetNewSequence, so a Sequence set before the call is not used.
    ''' Unless NoNewGuid is set, a fresh Guid is generated and written back to
    ''' MultipleSearch_To_SearchID, so later Update or Delete calls target the new row.
    ''' </summary>
    Public Function AddNew() As Boolean
        If not CheckData Then
            Return False
        End If
        Dim Crypt As CommonLib.CryptoCore
        Crypt = new CommonLib.CryptoCore
        OpenConnection()
        ' GetNewSequence reloads GlDataView unfiltered and leaves it sorted by Sequence. Errors
        ' inside it are shown in a message box, not returned.
        Sequence = GetNewSequence()
        Dim SqlText As String
        SqlText = "Insert Into MultipleSearch_To_Search (" & _
        "  [MultipleSearch_To_SearchID]," & _
        "  [SearchID]," & _
        "  [MultipeSearchID]," & _
        "  [Sequence])"

        SqlText = SqlText & "Values " & _
        "( @MultipleSearch_To_SearchID , " & _
        " @SearchID , " & _
        " @MultipeSearchID , " & _
        " @Sequence )"

        Dim sqlC As New OleDbCommand(SqlText, Sqlconnection)

        sqlC.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
        If NoNewGuid Then
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID
        Else
            Dim newguid As Guid
            newguid = Guid.NewGuid()
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = newguid
            MultipleSearch_To_SearchID = newguid
        End If

        sqlC.Parameters.Add(New OleDbParameter("SearchID", OleDbType.Guid, 8, "SearchID"))
        sqlC.Parameters("SearchID").Value = SearchID

        sqlC.Parameters.Add(New OleDbParameter("MultipeSearchID", OleDbType.Guid, 8, "MultipeSearchID"))
        sqlC.Parameters("MultipeSearchID").Value = MultipeSearchID

        sqlC.Parameters.Add(New OleDbParameter("Sequence", OleDbType.Integer))
        sqlC.Parameters("Sequence").Value = Sequence

        ' Only the insert itself is inside the Try, so an OleDbException from building the command
        ' propagates to the caller.
        Try
            sqlC.ExecuteNonQuery()
            Return True
        Catch SqlEx As OleDbException
            Dim sqlError As OleDbException
            Dim ErrMessage As String
            sqlError = SqlEx
            ErrMessage = sqlError.Message
            ErrorMessage = sqlError.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clear runs first, so columns that are null in the database stay as Empty or 0. The key field
    ''' is set to the argument before the query, so it holds the requested key even when False is
    ''' returned.
    ''' </summary>
    Public Function Fetch( _
    ByVal MultipleSearch_To_SearchID As System.Guid) As Boolean
        Try
            Clear()
            OpenConnection()
            Dim sqlCmd As New OleDbCommand
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text


            _MultipleSearch_To_SearchID = MultipleSearch_To_SearchID
            Dim SqlText As String
            SqlText = "Select * From MultipleSearch_To_Search where " & _
            vbTab & "MultipleSearch_To_SearchID = @MultipleSearch_To_SearchID"

            sqlCmd = New OleDbCommand(SqlText, Sqlconnection)

            sqlCmd.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            sqlCmd.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID

            Dim dtaSource As New OleDbDataAdapter(sqlCmd)
            Dim dtsSource As New DataSet
            Dim dvwSource As DataView
            dtaSource.Fill(dtsSource)
            If dtsSource.Tables.Count > 0 Then
                dvwSource = dtsSource.Tables(0).DefaultView

                ' Zero rows or more than one row both give False. If no table was produced,
                ' control falls out of the Try and the Boolean default, False, is returned.
                If dvwSource.Count = 1 Then
                    If not isDBNull(dvwSource(0)("MultipleSearch_To_SearchID")) Then
                        Dim Converter As New System.ComponentModel.GuidConverter
                        ' Each Guid column is converted to its string form and parsed back into a
                        ' Guid.
                        MultipleSearch_To_SearchID = New Guid(Converter.ConvertToString(dvwSource(0)("MultipleSearch_To_SearchID")))
                    End If


                    If not isDBNull(dvwSource(0)("SearchID")) Then
                        Dim Converter As New System.ComponentModel.GuidConverter
                        SearchID = New Guid(Converter.ConvertToString(dvwSource(0)("SearchID")))
                    End If


                    If not isDBNull(dvwSource(0)("MultipeSearchID")) Then
                        Dim Converter As New System.ComponentModel.GuidConverter
                        MultipeSearchID = New Guid(Converter.ConvertToString(dvwSource(0)("MultipeSearchID")))
                    End If


                    If not isDBNull(dvwSource(0)("Sequence")) Then
                        ' Read as a 32-bit integer and widened to the Long property.
                        Sequence = Convert.ToInt32(dvwSource(0)("Sequence"))
                    End If

                    Dim Crypt As CommonLib.CryptoCore
                    Crypt = new CommonLib.CryptoCore
                    Return True
                Else
                    Return False
                End If
            End If
        Catch SqlEx As OleDbException
            Dim sqlError As OleDbException
            sqlError = SqlEx
            ErrorMessage = sqlError.Message
            Return False
        End Try
    End Function


	''' <summary>
	''' Returns True, so Update and AddNew proceed for any property values.
	''' </summary>
	Public Function CheckData() As Boolean
		Dim MustCancel As Boolean = True
		Return MustCancel
	End Function


    Public Property MultipleSearch_To_SearchID() As System.Guid
        Get
            Return _MultipleSearch_To_SearchID
        End Get
        Set(ByVal Value As System.Guid)
            _MultipleSearch_To_SearchID = Value
        End Set
    End Property

    Public Property SearchID() As System.Guid
        Get
            Return _SearchID
        End Get
        Set(ByVal Value As System.Guid)
            _SearchID = Value
        End Set
    End Property

    Public Property MultipeSearchID() As System.Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal Value As System.Guid)
            _MultipeSearchID = Value
        End Set
    End Property

    Public Property Sequence() As Long
        Get
            Return _Sequence
        End Get
        Set(ByVal Value As Long)
            _Sequence = Value
        End Set
    End Property
    Public Function BeforeUpdate() As Boolean
        BeforeUpdate = True
    End Function

    ''' <summary>
    ''' Removes every row with no filter. GlDataView is not reloaded, so the cached list keeps the
    ''' old rows until ResetList or a GetList call.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            Dim SqlText As String
            SqlText = "Delete * From MultipleSearch_To_Search "

            Dim sqlC As New OleDbCommand(SqlText, Sqlconnection)
            sqlC.ExecuteNonQuery()
            Return True
        Catch SqlEx As OleDbException
            Dim sqlError As OleDbException
            sqlError = SqlEx
            ErrorMessage = sqlError.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the current key. It returns True even when nothing matched, and the properties
    ''' are left unchanged.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            Dim SqlText As String
            SqlText = "Delete From MultipleSearch_To_Search Where "

            SqlText = SqlText & " MultipleSearch_To_SearchID = @MultipleSearch_To_SearchID"

            Dim sqlC As New OleDbCommand(SqlText, Sqlconnection)

            sqlC.Parameters.Add(New OleDbParameter("MultipleSearch_To_SearchID", OleDbType.Guid, 8, "MultipleSearch_To_SearchID"))
            sqlC.Parameters("MultipleSearch_To_SearchID").Value = MultipleSearch_To_SearchID
            sqlC.ExecuteNonQuery()
            Return True
        Catch SqlEx As OleDbException
            Dim sqlError As OleDbException
            sqlError = SqlEx
            ErrorMessage = sqlError.Message
            Return False
        End Try
    End Function

    Private Function GetNewId() As Long
        ' Return new Id 
        Try
            Dim dvwSource As DataView
            OpenConnection()

            Dim sqlCmd As New OleDbCommand
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text
            Dim SqlText As String
            SqlText = "Select Max(MultipleSearch_To_SearchID) as MaxID From MultipleSearch_To_Search"
            sqlCmd = New OleDbCommand(SqlText, SqlConnection)
            Dim dtaSource As New OleDbDataAdapter(sqlCmd)
            Dim dtsSource As New DataSet
            dtaSource.Fill(dtsSource)
            If dtsSource.Tables.Count > 0 Then
                dvwSource = dtsSource.Tables(0).DefaultView
                If dvwSource.Count = 1 Then
                    Return Convert.ToInt32(dvwSource(0)("MaxID"))
                Else
                    Return 0
                End If
            End If
        Catch

        End Try

    End Function


    ''' <summary>
    ''' With an empty cached list, loads default values and inserts a new row, returning AddNew's
    ''' result. Otherwise it fetches row 0 of GlDataView in the view's current order. After a
    ''' GetNewSequence call that order is ascending Sequence, and after a filtered GetList it covers
    ''' only the filtered rows.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwMultipleSearch_To_Search.Count = 0 Then
            GetDefaulValues()
            Return AddNew()
        Else
            Return Fetch(New Guid(DvwMultipleSearch_To_Search(0)("MultipleSearch_To_SearchID").ToString()))
        End If
    End Function

    ''' <summary>
    ''' Sets Sequence to 0. AddNew overwrites it, so this value only lasts until the next insert.
    ''' </summary>
    Public Sub GetDefaulValues()
        Sequence = Convert.ToInt32(0)


    End Sub

    ''' <summary>
    ''' Resets the three Guids to Guid.Empty and Sequence to 0, then applies the defaults.
    ''' </summary>
    Public Sub Clear()
        MultipleSearch_To_SearchID = System.Guid.Empty
        SearchID = System.Guid.Empty
        MultipeSearchID = System.Guid.Empty
        Sequence = 0


        GetDefaulValues()

    End Sub

    Public Sub SaveAll()


    End Sub

    ''' <summary>
    ''' Reloads with empty criteria. A non-empty SqlSpecial still replaces the default SELECT.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListMultipleSearch_To_Search("")
    End Sub
    ''' <summary>
    ''' Lazily loads the full list on first read. The setter ignores the value and only shows a
    ''' message box.
    ''' </summary>
    Public Property DvwMultipleSearch_To_Search() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListMultipleSearch_To_Search("")
                Return GlDataView
            Else
                Return GlDataView
            End If
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property

    ''' <summary>
    ''' Returns one more than the largest Sequence in the table, or 1 if the table is empty. For
    ''' example, stored values 1, 4 and 2 sort to 1, 2, 4, so the last row gives 4 and the result is
    ''' 5. On an exception, the message is shown and the Long default, 0, is returned.
    ''' </summary>
    Private Function GetNewSequence() As Long
        Try
            ResetList()
            OpenConnection()
            If GlDataView.Count = 0 Then
                GetNewSequence = 1
                Exit Function
            End If
            ' The Sort stays on GlDataView after this method returns, which changes which row
            ' FetchFirst treats as first.
            GlDataView.Sort = "Sequence"
            GetNewSequence = Convert.ToInt64(GlDataView(GlDataView.Count - 1)("Sequence"))
            GetNewSequence += 1
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Inserts each input row whose key is not already in the table and leaves existing rows
    ''' untouched. NoNewGuid is held True so AddNew keeps the imported key, and the Finally block
    ''' restores it to False even if an exception escapes.
    ''' </summary>
    Public Function ImportDataView(ByVal Dvw As DataView)
        NoNewGuid = True
        Try
        For I As Integer = 0 To Dvw.Count - 1 Step 1
            MultipleSearch_To_SearchID = New Guid(Dvw(I)("MultipleSearch_To_SearchID").ToString())
            ' Fetch also clears the properties, so a column that is absent or null in the input
            ' row is inserted as Guid.Empty or 0.
            If Not Fetch(MultipleSearch_To_SearchID) Then
                If FieldExist("MultipleSearch_To_SearchID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("MultipleSearch_To_SearchID")) Then
                        MultipleSearch_To_SearchID = New Guid(Dvw(I)("MultipleSearch_To_SearchID").ToString())
                    End If
                End If
                If FieldExist("SearchID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("SearchID")) Then
                        SearchID = New Guid(Dvw(I)("SearchID").ToString())
                    End If
                End If
                If FieldExist("MultipeSearchID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("MultipeSearchID")) Then
                        MultipeSearchID = New Guid(Dvw(I)("MultipeSearchID").ToString())
                    End If
                End If
                If FieldExist("Sequence", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Sequence")) Then
                        ' AddNew assigns its own next Sequence, so this imported value does not
                        ' reach the table.
                        Sequence = Dvw(I)("Sequence")
                    End If
                End If
                ' The Boolean result is ignored; a failed insert is visible only through
                ' ErrorMessage.
                AddNew()
            End If
        Next
        Finally
        NoNewGuid = False
        End Try
    End Function

    ''' <summary>
    ''' Compares names case-insensitively by upper-casing both, and checks the view's underlying
    ''' table, so columns outside the view's filter still count.
    ''' </summary>
    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For cl As Integer = 0 To dvw.Table.Columns.Count - 1 Step 1
            If Name.ToUpper = dvw.Table.Columns(cl).ColumnName.ToUpper Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Read by AddNew to decide between the current key and a fresh Guid.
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
