' Loads, validates and saves rows of the QueryField table through OleDb, one row at a time, using
' the public properties as the row buffer. Fetch fills the properties from one row; AddNew and
' Update write them back after CheckData passes, and Delete removes the row whose id is currently
' held. GetListQueryField reads the whole table, or a caller-supplied query, into a DataView that
' is cached in GlDataView. DvwQueryField, FetchFirst and ResetList all work from that cache. Every
' data method first calls OpenConnection, so each one works on whatever connection
' ClsGlobal.GetConnection hands back at that moment.
Option Explicit On
Imports System.Data.OleDb
Public Class ClsQueryField
    Public XmlFileName As String
    ''' <summary>
    ''' Cached list shared by GetListQueryField, ResetList, DvwQueryField and FetchFirst; HasItems,
    ''' Fetch and GetNewId declare locals of the same name, so they never change this cache.
    ''' </summary>
    Private GlDataView As DataView

    Dim _QeryFieldID As Long
    Dim _QueryID As Long
    Dim _FieldType As Long
    Dim _Field As String = ""
    Dim _Condition As String = ""
    Dim _Value As String = ""
    Dim _ConditionAfter As String = ""
    ''' <summary>
    ''' Replaced on every OpenConnection call, so the instance created here is dropped as soon as
    ''' any data method runs.
    ''' </summary>
    Public SqlConnection As New OleDbConnection
    ''' <summary>
    ''' Holds the text of the last validation or OleDb failure; no method resets it on success, so
    ''' read it only after a call returns False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String
    ''' <summary>
    ''' Returns True only when the table has at least one row; an empty table falls through to the
    ''' default False, and so does any exception from the query.
    ''' </summary>
    Public Function HasItems() As Boolean
        Try
            Dim GlDataView As DataView = ClsGlobal.Query("Select Top 1 QeryFieldID from QueryField")
            If GlDataView.Count > 0 Then
                Return True
            End If
        Catch
            Return False
        End Try
    End Function
    Dim _SqlSpecial As String = ""
    ''' <summary>
    ''' When non-empty, this text replaces the default select in GetListQueryField, and any Criteria
    ''' is appended after it.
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
    ''' Builds the select, fills a DataSet and returns the first table's view, which is also cached
    ''' for DvwQueryField; exceptions from Fill are not caught here.
    ''' </summary>
    Public Function GetListQueryField(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()
        Dim SqlCommand As New OleDbCommand
        GetListQueryField = Nothing

        SqlCommand.Connection = SqlConnection
        SqlCommand.CommandType = CommandType.Text
        Dim SqlQuery As String
        ' The Criteria text below is appended after " Where ", so a SqlSpecial query must end
        ' where a WHERE clause may follow.
        If SqlSpecial = "" Then
            SqlQuery = "Select  QueryField.* "
            SqlQuery += "From QueryField "

        Else
            SqlQuery = SqlSpecial
        End If

        ' Criteria is raw SQL text joined in as it is: Criteria "QueryID = 5" gives "Select
        ' QueryField.* From QueryField  Where QueryID = 5".
        If Criteria <> "" Then
            SqlQuery = SqlQuery & " Where " & Criteria
        End If
        SqlCommand.CommandText = SqlQuery

        Dim sda As OleDbDataAdapter
        Dim dsAPDocumentList As DataSet
        sda = New OleDbDataAdapter(SqlCommand)
        dsAPDocumentList = New DataSet
        sda.Fill(dsAPDocumentList)
        ' If Fill produced no table, the result stays Nothing, and that Nothing is also what gets
        ' cached below.
        If dsAPDocumentList.Tables.Count > 0 Then
            GetListQueryField = dsAPDocumentList.Tables(0).DefaultView

        End If

        GlDataView = GetListQueryField
        Return GetListQueryField

    End Function
    Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub
    ''' <summary>
    ''' Validates first and returns False with ErrorMessage set on a length failure; otherwise it
    ''' writes every column of the row whose id is in QeryFieldID.
    ''' </summary>
    Public Function Update() As Boolean
        If CheckData() = False Then
            Update = False
            Exit Function
        End If
        Try
            Dim cp As New CommonLib.CryptoCore
            OpenConnection()
            Dim SqlQuery As String
            SqlQuery = "Update QueryField Set"

            ' OleDb binds parameters by position, not by name, so the Parameters.Add calls below
            ' must keep the same order as these placeholders, with the id last for the WHERE
            ' clause.
            SqlQuery += "[QueryID] = @QueryID,"

            SqlQuery += "[FieldType] = @FieldType,"

            SqlQuery += "[Field] = @Field,"

            SqlQuery += "[Condition] = @Condition,"

            SqlQuery += "[Value] = @Value,"

            SqlQuery += "[ConditionAfter] = @ConditionAfter"

            SqlQuery += " Where [QeryFieldID] = @QeryFieldID"

            Dim sqlcommand As New OleDbCommand(SqlQuery, SqlConnection)
            sqlcommand.Parameters.Add((New  _
                OleDbParameter("QueryID", OleDbType.Integer)))
            sqlcommand.Parameters("QueryID").Value = QueryID

            sqlcommand.Parameters.Add((New  _
                OleDbParameter("FieldType", OleDbType.Integer)))
            sqlcommand.Parameters("FieldType").Value = FieldType

            sqlcommand.Parameters.Add((New  _
                OleDbParameter("Field", OleDbType.VarWChar)))
            sqlcommand.Parameters("Field").Size = 100
            ' An empty string is stored as NULL; Fetch skips NULL columns, and Clear has already
            ' set them to "", so the value still reads back as "".
            If Field <> "" Then
                sqlcommand.Parameters("Field").Value = Field
            Else
                sqlcommand.Parameters("Field").Value = DBNull.Value
            End If

            sqlcommand.Parameters.Add((New  _
                OleDbParameter("Condition", OleDbType.VarWChar)))
            ' The parameter sizes 100, 10, 100 and 15 are the same limits that CheckData enforces.
            sqlcommand.Parameters("Condition").Size = 10
            If Condition <> "" Then
                sqlcommand.Parameters("Condition").Value = Condition
            Else
                sqlcommand.Parameters("Condition").Value = DBNull.Value
            End If

            sqlcommand.Parameters.Add((New  _
                OleDbParameter("Value", OleDbType.VarWChar)))
            sqlcommand.Parameters("Value").Size = 100
            If Value <> "" Then
                sqlcommand.Parameters("Value").Value = Value
            Else
                sqlcommand.Parameters("Value").Value = DBNull.Value
            End If

            sqlcommand.Parameters.Add((New  _
                OleDbParameter("ConditionAfter", OleDbType.VarWChar)))
            sqlcommand.Parameters("ConditionAfter").Size = 15
            If ConditionAfter <> "" Then
                sqlcommand.Parameters("ConditionAfter").Value = ConditionAfter
            Else
                sqlcommand.Parameters("ConditionAfter").Value = DBNull.Value
            End If
            sqlcommand.Parameters.Add((New  _
           OleDbParameter("QeryFieldID", OleDbType.Integer)))
            sqlcommand.Parameters("QeryFieldID").Value = QeryFieldID
            sqlcommand.ExecuteNonQuery()
            Update = True
        Catch ex As OleDbException
            Update = False
            ErrorMessage = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Inserts the current property values as a new row and, on success, loads the generated id
    ''' into QeryFieldID so a later Update or Delete targets that row.
    ''' </summary>
    Public Function AddNew() As Boolean
        Dim SqlQuery As String
        Dim ErrMsg As String
        If CheckData() = False Then
            AddNew = False
            Exit Function
        End If
        Dim cp As New CommonLib.CryptoCore
        OpenConnection()
        SqlQuery = "Insert Into QueryField (" & _
             "  [QueryID]," & _
             "  [FieldType]," & _
             "  [Field]," & _
             "  [Condition]," & _
             "  [Value]," & _
             "  [ConditionAfter]" & _
             ")" & _
             "Values (" & _
             " @QueryID ," & _
             "  @FieldType ," & _
             "  @Field ," & _
             "  @Condition ," & _
             "  @Value ," & _
             "  @ConditionAfter " & _
             ")"

        Dim sqlcommand As New OleDbCommand(SqlQuery, SqlConnection)

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("QueryID", OleDbType.Integer)))
        sqlcommand.Parameters("QueryID").Value = QueryID

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("FieldType", OleDbType.Integer)))
        sqlcommand.Parameters("FieldType").Value = FieldType

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("Field", OleDbType.VarWChar)))
        sqlcommand.Parameters("Field").Size = 100
        If Field <> "" Then
            sqlcommand.Parameters("Field").Value = Field
        Else
            sqlcommand.Parameters("Field").Value = DBNull.Value
        End If

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("Condition", OleDbType.VarWChar)))
        sqlcommand.Parameters("Condition").Size = 10
        If Condition <> "" Then
            sqlcommand.Parameters("Condition").Value = Condition
        Else
            sqlcommand.Parameters("Condition").Value = DBNull.Value
        End If

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("Value", OleDbType.VarWChar)))
        sqlcommand.Parameters("Value").Size = 100
        If Value <> "" Then
            sqlcommand.Parameters("Value").Value = Value
        Else
            sqlcommand.Parameters("Value").Value = DBNull.Value
        End If

        sqlcommand.Parameters.Add((New  _
            OleDbParameter("ConditionAfter", OleDbType.VarWChar)))
        sqlcommand.Parameters("ConditionAfter").Size = 15
        If ConditionAfter <> "" Then
            sqlcommand.Parameters("ConditionAfter").Value = ConditionAfter
        Else
            sqlcommand.Parameters("ConditionAfter").Value = DBNull.Value
        End If
        ' Only execution is inside the Try, so a failure while building the command or getting the
        ' connection propagates to the caller instead of returning False.
        Try
            sqlcommand.ExecuteNonQuery()

            AddNew = True
            ' The new row's id is read back on the same connection right after the insert. For
            ' example, with ids 3 and 7 present and the new row stored as 8, QeryFieldID becomes
            ' 8.
            sqlcommand.Parameters.Clear()
            sqlcommand.CommandText = "Select @@IDENTITY"
            QeryFieldID = Convert.ToInt64(sqlcommand.ExecuteScalar())

        Catch ex As OleDbException
            ErrMsg = ex.Message
            AddNew = False
            ErrorMessage = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Clears all properties first, so a missing row leaves defaults behind, except the id, which
    ''' is set from the argument.
    ''' </summary>
    Public Function Fetch(ByVal QeryFieldID As Long) As Boolean
        Try
            Clear()
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim GlDataView As DataView

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            ' The parameter name hides the property inside this method, so this line is what puts
            ' the requested id on the object; the later assignment of QeryFieldID targets the
            ' parameter.
            _QeryFieldID = QeryFieldID

            Dim SqlQuery As String
            SqlQuery = "Select * From QueryField where 	QeryFieldID = @QeryFieldID"

            SqlCommand = New OleDbCommand(SqlQuery, SqlConnection)
            ' The id is sent as a Double here, while Update and AddNew send ids as Integer.
            SqlCommand.Parameters.Add(New  _
               OleDbParameter("@QeryFieldID", OleDbType.Double, 0, "QeryFieldID"))
            SqlCommand.Parameters("@QeryFieldID").Value = QeryFieldID

            Dim sda As OleDbDataAdapter
            Dim dsProductList As DataSet
            sda = New OleDbDataAdapter(SqlCommand)
            dsProductList = New DataSet
            sda.Fill(dsProductList)
            If dsProductList.Tables.Count > 0 Then
                GlDataView = dsProductList.Tables(0).DefaultView
                ' Exactly one matching row is required; zero rows give False, and so does a
                ' missing result table, through the function's default value.
                If GlDataView.Count = 1 Then

                    ' Each column is copied only when it is not NULL, so a NULL column keeps the
                    ' value Clear gave it: 0 for numbers and "" for text.
                    If Not IsDBNull(GlDataView(0).Item("QeryFieldID")) Then QeryFieldID = Convert.ToInt32(GlDataView(0).Item("QeryFieldID"))
                    If Not IsDBNull(GlDataView(0).Item("QueryID")) Then QueryID = Convert.ToInt32(GlDataView(0).Item("QueryID"))
                    If Not IsDBNull(GlDataView(0).Item("FieldType")) Then FieldType = Convert.ToInt32(GlDataView(0).Item("FieldType"))
                    If Not IsDBNull(GlDataView(0).Item("Field")) Then Field = Convert.ToString(GlDataView(0).Item("Field"))
                    If Not IsDBNull(GlDataView(0).Item("Condition")) Then Condition = Convert.ToString(GlDataView(0).Item("Condition"))
                    If Not IsDBNull(GlDataView(0).Item("Value")) Then Value = Convert.ToString(GlDataView(0).Item("Value"))
                    If Not IsDBNull(GlDataView(0).Item("ConditionAfter")) Then ConditionAfter = Convert.ToString(GlDataView(0).Item("ConditionAfter"))
                    Dim cp As New CommonLib.CryptoCore


                    Fetch = True
                Else

                    Fetch = False
                End If
            End If
        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Fetch = False
        End Try

    End Function
    ''' <summary>
    ''' Checks the lengths in a fixed order and stops at the first failure: a 120-character Field
    ''' gives "Field can have maximum 100 characters" even if Condition is too long as well.
    ''' </summary>
    Public Function CheckData() As Boolean

        ' The properties turn Nothing into "", so Length here never sees a null string.
        If Field.Length > 100 Then
            ErrorMessage = "Field can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If

        If Condition.Length > 10 Then
            ErrorMessage = "Condition can have maximum 10 characters"
            CheckData = False
            Exit Function
        End If

        If Value.Length > 100 Then
            ErrorMessage = "Value can have maximum 100 characters"
            CheckData = False
            Exit Function
        End If

        If ConditionAfter.Length > 15 Then
            ErrorMessage = "ConditionAfter can have maximum 15 characters"
            CheckData = False
            Exit Function
        End If

        Return True
    End Function

    Public Property QeryFieldID() As Long
        Get

            Return _QeryFieldID
        End Get
        Set(ByVal Value As Long)

            _QeryFieldID = Value

        End Set
    End Property

    Public Property QueryID() As Long
        Get

            Return _QueryID
        End Get
        Set(ByVal Value As Long)

            _QueryID = Value

        End Set
    End Property

    Public Property FieldType() As Long
        Get

            Return _FieldType
        End Get
        Set(ByVal Value As Long)

            _FieldType = Value

        End Set
    End Property

    Public Property Field() As String
        Get
            ' Turns a stored Nothing into "", which CheckData and the DBNull checks in AddNew and
            ' Update both depend on.
            If _Field Is Nothing Then
                _Field = ""
            End If
            Return _Field
        End Get
        Set(ByVal Value As String)

            _Field = Value

        End Set
    End Property

    Public Property Condition() As String
        Get
            If _Condition Is Nothing Then
                _Condition = ""
            End If
            Return _Condition
        End Get
        Set(ByVal Value As String)

            _Condition = Value

        End Set
    End Property

    Public Property Value() As String
        Get
            If _Value Is Nothing Then
                _Value = ""
            End If
            Return _Value
        End Get
        Set(ByVal Value As String)

            _Value = Value

        End Set
    End Property

    Public Property ConditionAfter() As String
        Get
            If _ConditionAfter Is Nothing Then
                _ConditionAfter = ""
            End If
            Return _ConditionAfter
        End Get
        Set(ByVal Value As String)

            _ConditionAfter = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns True unconditionally; no other method shown calls it.
    ''' </summary>
    Public Function BeforeUpdate() As Boolean
        Dim rt As Boolean
        rt = True
        Return rt
    End Function
    ''' <summary>
    ''' Removes every row with no filter, and the cached list is not refreshed; call ResetList
    ''' afterwards to see the change.
    ''' </summary>
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()

            Dim SqlQuery As String
            SqlQuery = "Delete * From QueryField "


            Dim sqlcommand As New OleDbCommand(SqlQuery, SqlConnection)

            sqlcommand.ExecuteNonQuery()
            DeleteAll = True
        Catch ex As OleDbException
            DeleteAll = False
            ErrorMessage = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Deletes by the id currently held in QeryFieldID; after Clear that id is 0.
    ''' </summary>
    Public Function Delete() As Boolean
        Try
            OpenConnection()

            Dim SqlQuery As String
            SqlQuery = "Delete From QueryField Where "

            SqlQuery = SqlQuery & " QeryFieldID = @QeryFieldID"

            Dim sqlcommand As New OleDbCommand(SqlQuery, SqlConnection)

            sqlcommand.Parameters.Add((New  _
              OleDbParameter("QeryFieldID", OleDbType.Double, 0, "QeryFieldID")))
            sqlcommand.Parameters("QeryFieldID").Value = QeryFieldID

            sqlcommand.ExecuteNonQuery()
            Delete = True
        Catch ex As OleDbException
            Delete = False
            ErrorMessage = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Reads the largest id in the table; on an empty table MAX yields NULL, Convert.ToInt32
    ''' throws, and the bare Catch leaves the default 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            OpenConnection()

            Dim SqlCommand As New OleDbCommand
            Dim GlDataView As DataView

            SqlCommand.Connection = SqlConnection
            SqlCommand.CommandType = CommandType.Text

            Dim SqlQuery As String
            SqlQuery = "Select Max(QeryFieldID) as MaxID From QueryField"

            SqlCommand = New OleDbCommand(SqlQuery, SqlConnection)
            Dim sda As OleDbDataAdapter
            Dim dsProductList As DataSet
            sda = New OleDbDataAdapter(SqlCommand)
            dsProductList = New DataSet
            sda.Fill(dsProductList)
            If dsProductList.Tables.Count > 0 Then
                GlDataView = dsProductList.Tables(0).DefaultView
                If GlDataView.Count = 1 Then
                    GetNewId = Convert.ToInt32(GlDataView(0).Item("MaxID"))
                Else

                    GetNewId = 0
                End If
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Uses the cached list: if it is empty, the code sets default values and inserts a row,
    ''' keeping whatever text properties are already set; otherwise it fetches the first cached row,
    ''' which may be out of date until ResetList runs.
    ''' </summary>
    Public Function FetchFirst() As Boolean
        If DvwQueryField.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
        Else
            FetchFirst = Fetch(CInt(DvwQueryField.Item(0).Item("QeryFieldID")))
        End If
    End Function
    ''' <summary>
    ''' Only the two numeric fields get defaults here; the text fields keep their current values.
    ''' </summary>
    Public Sub GetDefaulValues()
        QueryID = Convert.ToInt32(0)
        FieldType = Convert.ToInt32(0)
    End Sub
    ''' <summary>
    ''' Assigning Nothing to the Long properties stores 0.
    ''' </summary>
    Public Sub Clear()
        QeryFieldID = Nothing
        QueryID = Nothing
        FieldType = Nothing
        Field = ""
        Condition = ""
        Value = ""
        ConditionAfter = ""
        GetDefaulValues()
    End Sub
    Public Sub SaveAll()
    End Sub
    ''' <summary>
    ''' Re-queries with the current SqlSpecial and no criteria, replacing the cache that
    ''' DvwQueryField and FetchFirst read.
    ''' </summary>
    Public Sub ResetList()
        GlDataView = GetListQueryField()
    End Sub
    ''' <summary>
    ''' Loads the list on first access, with the current SqlSpecial and no criteria; after that it
    ''' returns the cache until ResetList or another GetListQueryField call replaces it.
    ''' </summary>
    Public Property DvwQueryField() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListQueryField()
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
    Dim _noNewguid As Boolean
    Public Property NoNewGuid() As Boolean
        Get
            Return _noNewguid
        End Get
        Set(ByVal Value As Boolean)
            _noNewguid = Value
        End Set
    End Property


End Class
