' Maps rows of the ContactView table onto one in-memory record and a cached list. Each row is
' keyed by Number and holds a TitleView text and a DefaultValue flag. Fetch loads a row into the
' Number, TitleView and DefaultValue properties, and Update, AddNew and Delete send those
' properties back as parameters, so a caller fetches or fills the properties before saving. Each
' database method first calls OpenConnection, which takes a connection from ClsGlobal. Failures
' come back as a False or zero result, with the provider text left in ErrorMessage.
Option Explicit On

Imports Settings
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports CommonLib

Public Class ClsContactView
 
 	Public XmlFileName As String

     ''' <summary>
     ''' Cache of the last list built by GetListContactView; DvwContactView reads it and ResetList
     ''' refreshes it.
     ''' </summary>
     Private GlDataView As DataView
    Dim _Number As Long
    Dim _TitleView As String = ""
    Dim _DefaultValue As Boolean

    Public SqlConnection As New OleDbConnection
    Public ErrorMessage As String
    Public TheConnectionString As String
Dim _SqlSpecial As String = ""
 Dim _noNewguid As Boolean

	''' <summary>
	''' Returns True when at least one row exists. For an empty table the function falls through to
	''' its default False, and any query error also yields False.
	''' </summary>
	Public Function HasItems() As Boolean
Try
Dim temptable As DataView
temptable = ClsGlobal.Query("Select Top 1 Number from ContactView")
If temptable.Count > 0 Then
    Return True
End If
Catch
Return False
End Try
End Function		
	Public Property SqlSpecial() As String
		Get
			SqlSpecial = _SqlSpecial
		End Get
		Set(ByVal Value As String)
			_SqlSpecial = Value
		End Set
	End Property
	''' <summary>
	''' Uses SqlSpecial verbatim when it is set, otherwise the plain select, then appends Criteria
	''' as raw SQL after " Where ". For example, Criteria "Number &gt; 5" gives "Select
	''' ContactView.* From ContactView  Where Number &gt; 5". The view is also stored in GlDataView,
	''' so DvwContactView returns the same list, and the result is Nothing when the fill yields no
	''' table.
	''' </summary>
	Public Function GetListContactView(Optional ByVal Criteria As String = "") As DataView


        OpenConnection()

        Dim SelCommand As New OleDbCommand()
        Dim TheDataView As DataView = Nothing
        SelCommand.Connection = SqlConnection
        SelCommand.CommandType = CommandType.Text

        Dim SqlText As String

		If SqlSpecial = "" Then
			SqlText = "Select  ContactView.* "
			SqlText = SqlText & "From ContactView "
		Else
			SqlText = SqlSpecial
		End If

        If Criteria <> "" Then
            SqlText = SqlText & " Where " & Criteria
        End If

        SelCommand.CommandText = SqlText

        'Create the DataAdapter.
        Dim SelDataAdapter As New OleDbDataAdapter(SelCommand)

        Dim GlDataSet As New DataSet()
        SelDataAdapter.Fill(GlDataSet)
        If GlDataSet.Tables.Count > 0 Then
            TheDataView = GlDataSet.Tables(0).DefaultView
        End If

        GlDataView = TheDataView
        GetListContactView = TheDataView

    End Function
     ''' <summary>
     ''' Replaces SqlConnection on every call, so each command uses the connection ClsGlobal hands
     ''' out at that moment.
     ''' </summary>
     Private Sub OpenConnection()
        SqlConnection = ClsGlobal.GetConnection()
    End Sub 
	''' <summary>
	''' Validates first, then rewrites the row whose Number equals the current Number property;
	''' returns False with ErrorMessage set on validation or OleDb failure.
	''' </summary>
	Public Function Update() As Boolean


        If Not CheckData() Then
            Return False
        End If

        Try

            Dim theCryptoClass As New CryptoCore()

            OpenConnection()

            Dim UpdCommandStr As String
            UpdCommandStr = "Update ContactView Set"
            UpdCommandStr = UpdCommandStr & "[TitleView] = @TitleView,"
            UpdCommandStr = UpdCommandStr & "[DefaultValue] = @DefaultValue"
            UpdCommandStr = UpdCommandStr & " Where [Number] = @Number"

            Dim UpdCommand As New OleDbCommand(UpdCommandStr, SqlConnection)

            ' OleDb binds parameters by position, not by name, so they are added in placeholder
            ' order: TitleView, DefaultValue, Number. The size of 50 matches the limit in
            ' CheckData.
            UpdCommand.Parameters.Add(New OleDbParameter("TitleView", OleDbType.VarWChar))
            UpdCommand.Parameters("TitleView").Size = 50
            ' An empty title is stored as NULL; Fetch leaves TitleView at "" for NULL, so the
            ' round trip gives "" back.
            If TitleView <> "" Then
                UpdCommand.Parameters("TitleView").Value = TitleView
            Else
                UpdCommand.Parameters("TitleView").Value = DBNull.Value
            End If

            UpdCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            UpdCommand.Parameters("DefaultValue").Value = DefaultValue


            UpdCommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Integer))
            UpdCommand.Parameters("Number").Value = Number


            UpdCommand.ExecuteNonQuery()

            Return True

        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try


    End Function
	''' <summary>
	''' Inserts the current property values as a new row with the caller-supplied Number; no id is
	''' generated here. Only ExecuteNonQuery sits inside the Try, so errors while building the
	''' command propagate.
	''' </summary>
	Public Function AddNew() As Boolean


        If Not CheckData() Then
            Return False
        End If

        Dim theCryptoClass As New CryptoCore()


        OpenConnection()

        Dim InsCommand1 As String
        InsCommand1 &= "Insert Into ContactView ("
        InsCommand1 &= "  [Number]"
        InsCommand1 &= ",  [TitleView]"
        InsCommand1 &= ",  [DefaultValue])"
        InsCommand1 &= "Values ( @Number " & ", "
        InsCommand1 &= " @TitleView " & ", "
        InsCommand1 &= " @DefaultValue " & ")"

        Dim InsCommand As New OleDbCommand(InsCommand1, SqlConnection)


        ' Parameters follow the Values list order (Number, TitleView, DefaultValue) because OleDb
        ' matches them by position.
        InsCommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Integer))
        InsCommand.Parameters("Number").Value = Number

        InsCommand.Parameters.Add(New OleDbParameter("TitleView", OleDbType.VarWChar))
        InsCommand.Parameters("TitleView").Size = 50
        If TitleView <> "" Then
            InsCommand.Parameters("TitleView").Value = TitleView
        Else
            InsCommand.Parameters("TitleView").Value = DBNull.Value
        End If

        InsCommand.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        InsCommand.Parameters("DefaultValue").Value = DefaultValue


        Try
            InsCommand.ExecuteNonQuery()
            Return True
        Catch Ex As OleDb.OleDbException
            Dim Message As String
            Message = Ex.Message
            ErrorMessage = Ex.Message
            Return False
        End Try


    End Function
	''' <summary>
	''' Clear runs first so any NULL column keeps its default. The result is True only when exactly
	''' one row matches. When nothing matches, _Number still holds the requested value because it is
	''' set after Clear, and when the fill yields no table the function returns its default False.
	''' </summary>
	Public Function Fetch(ByVal Number As Long) As Boolean

        Dim SelCommand As OleDbCommand

        Try
            Dim DvwContactView As DataView
            Clear()


            OpenConnection()

            SelCommand = New OleDbCommand
            SelCommand.Connection = SqlConnection
            SelCommand.CommandType = CommandType.Text
            _Number = Number

            Dim GlDataSet As DataSet

            Dim SqlText As String
            SqlText = "Select * From ContactView where 	Number = @Number"

            SelCommand = New OleDbCommand(SqlText, SqlConnection)

            ' The key is sent as a Double parameter mapped to the Number column, while AddNew and
            ' Update send it as Integer.
            SelCommand.Parameters.Add(New OleDbParameter("@Number", OleDbType.Double, 0, "Number"))
            SelCommand.Parameters("@Number").Value = Number

            Dim SelDataAdapter As New OleDbDataAdapter(SelCommand)

            GlDataSet = New DataSet()
            SelDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                DvwContactView = GlDataSet.Tables(0).DefaultView
                If DvwContactView.Count = 1 Then

				    If Not IsDBNull(DvwContactView(0)("Number")) Then
				    	Me.Number = CInt(DvwContactView(0)("Number"))
				    End If
				    If Not IsDBNull(DvwContactView(0)("TitleView")) Then
				      Me.TitleView = CStr(DvwContactView(0)("TitleView"))
				    End If
				    If Not IsDBNull(DvwContactView(0)("DefaultValue")) Then
				    	Me.DefaultValue = CBool(DvwContactView(0)("DefaultValue"))
				    End If


					Dim TheCryptoClass As New CryptoCore()


                    Return True
                 Else
                    Return False
                End If
            End If


        Catch ex As OleDbException
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function
	''' <summary>
	''' The only rule is the 50-character TitleView limit, which matches the VarWChar size used when
	''' saving. It relies on the TitleView getter never returning Nothing.
	''' </summary>
	Public Function CheckData() As Boolean

        If TitleView.Length > 50 Then
            ErrorMessage = "TitleView can have maximum 50 characters"
            Return False
        End If

        Return True

    End Function
	Public Property Number() As Long
        Get
            Number = _Number
        End Get
        Set(ByVal Value As Long)
            _Number = Value
        End Set
    End Property

    Public Property TitleView() As String
        Get
            ' Normalises Nothing to "", so the Length check in CheckData and the <> "" tests in
            ' Update and AddNew work on an unset value.
            If _TitleView = Nothing Then
                _TitleView = ""
            End If
            TitleView = _TitleView
        End Get
        Set(ByVal Value As String)
            _TitleView = Value
        End Set
    End Property

    Public Property DefaultValue() As Boolean
        Get
            DefaultValue = _DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property
	''' <summary>
	''' Always returns True; it performs no checks.
	''' </summary>
	Public Function BeforeUpdate() As Boolean
 
   	    BeforeUpdate = True	
	    
    End Function
	''' <summary>
	''' Removes every row because there is no Where clause. The cached list is not refreshed, so
	''' call ResetList afterwards to see the change.
	''' </summary>
	Public Function DeleteAll() As Boolean


        Try

            OpenConnection()

            Dim DelCommandStr As String

            DelCommandStr = "Delete * From ContactView "
            Dim DelCommand As New OleDbCommand(DelCommandStr, SqlConnection)

            DelCommand.ExecuteNonQuery()
            Return True
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try

    End Function
	 ''' <summary>
	 ''' Deletes the row matching the current Number property; like DeleteAll, it leaves GlDataView
	 ''' stale until ResetList runs.
	 ''' </summary>
	 Public Function Delete() As Boolean


        Try

            OpenConnection()

            Dim DelCommandStr As String

            DelCommandStr = "Delete From ContactView Where "
            DelCommandStr = DelCommandStr & " Number = @Number"

            Dim DelCommand As New OleDbCommand(DelCommandStr, SqlConnection)
            DelCommand.Parameters.Add(New OleDbParameter("Number", OleDbType.Double, 0, "Number"))
            DelCommand.Parameters("Number").Value = Number

            DelCommand.ExecuteNonQuery()
            Return True
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the highest Number in the table. On an empty table Max returns one row with a NULL
    ''' MaxID, CInt of DBNull throws, the empty Catch swallows it and the function returns its
    ''' default 0. A missing table also ends with 0.
    ''' </summary>
    Private Function GetNewId() As Long
        Dim SelCommand As OleDbCommand

        Try
            Dim DvwContactView As DataView

            OpenConnection()

            SelCommand = New OleDbCommand
            SelCommand.Connection = SqlConnection
            SelCommand.CommandType = CommandType.Text

            Dim GlDataSet As DataSet

            Dim SqlText As String
            SqlText = "Select Max(Number) as MaxID From ContactView"

            SelCommand = New OleDbCommand(SqlText, SqlConnection)
            Dim SelDataAdapter As New OleDbDataAdapter(SelCommand)

            GlDataSet = New DataSet()
            SelDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                DvwContactView = GlDataSet.Tables(0).DefaultView
                If DvwContactView.Count = 1 Then

                    Return CInt(DvwContactView(0)("MaxID"))
                Else
                    Return 0
                End If
            End If

        Catch
        End Try

    End Function
	 ''' <summary>
	 ''' When the list is empty, resets Number to 0, inserts a row with the current TitleView and
	 ''' DefaultValue, reloads the list and returns AddNew's result. Otherwise it fetches the row at
	 ''' position 0 of the cached view.
	 ''' </summary>
	 Public Function FetchFirst() As Boolean

        If DvwContactView.Count = 0 Then
            GetDefaulValues()
            FetchFirst = AddNew()
            ResetList()
        Else
            FetchFirst = Fetch(CInt(DvwContactView(0)("Number")))
        End If

    End Function
	 ''' <summary>
	 ''' Only Number is reset here; TitleView and DefaultValue keep whatever they held.
	 ''' </summary>
	 Public Sub GetDefaulValues()
 
        Number = CInt(0)

    End Sub
	 ''' <summary>
	 ''' Assigning Nothing gives 0 for the Long and False for the Boolean; GetDefaulValues then sets
	 ''' Number to 0 again.
	 ''' </summary>
	 Public Sub Clear()
        
        Number = Nothing
        TitleView = ""
        DefaultValue = Nothing
 
       GetDefaulValues()

    End Sub
	Public Sub SaveAll ()
 
    End Sub

    Public Sub ResetList()
        GlDataView = GetListContactView("")
    End Sub

    ''' <summary>
    ''' The first read loads the full unfiltered list. Later reads return the cached view, including
    ''' any filtered view left by GetListContactView. The setter stores nothing and only shows a
    ''' message box.
    ''' </summary>
    Public Property DvwContactView() As DataView
        Get
            If (GlDataView Is Nothing) Then
                GlDataView = GetListContactView("")
            End If
            DvwContactView = GlDataView
        End Get
        Set(ByVal Value As DataView)
            MsgBox("Unexpected")
        End Set
    End Property
	
	''' <summary>
	''' Clears the flag on every row. Running it before Update or AddNew with DefaultValue True
	''' leaves that record as the only flagged row.
	''' </summary>
	Function PutDefaultOff() As Boolean


        Try

            OpenConnection()

            Dim UpdCommandStr As String

            UpdCommandStr = "Update ContactView  Set"
            UpdCommandStr = UpdCommandStr & "[DefaultValue] = False"
            
            Dim UpdCommand As New OleDbCommand(UpdCommandStr, SqlConnection)

            UpdCommand.ExecuteNonQuery()

            Return True
        Catch Ex As OleDbException
            ErrorMessage = Ex.Message
            Return False
        End Try
    End Function
		''' <summary>
		''' Returns the Number of the first flagged row, or 0 when no row is flagged. Errors and a
		''' missing table also end with the default 0, the same value as a stored Number 0 such as
		''' the one FetchFirst can insert.
		''' </summary>
		Public Function GetDefaultID() As Long

           Dim SelCommand As OleDbCommand

        Try
            Dim DvwContactView As DataView

            OpenConnection()

            SelCommand = New OleDbCommand
            SelCommand.Connection = SqlConnection
            SelCommand.CommandType = CommandType.Text

            Dim GlDataSet As DataSet

            Dim SqlText As String
            SqlText = "Select Number From ContactView Where DefaultValue = -1 " 

            SelCommand = New OleDbCommand(SqlText, SqlConnection)
            Dim SelDataAdapter As New OleDbDataAdapter(SelCommand)

            GlDataSet = New DataSet()
            SelDataAdapter.Fill(GlDataSet)
            If GlDataSet.Tables.Count > 0 Then
                DvwContactView = GlDataSet.Tables(0).DefaultView
                If DvwContactView.Count > 0 Then

                    Return CLng(DvwContactView(0)("Number"))
                Else
                    Return 0
                End If
            End If

        Catch
        End Try

    End Function
		Property NoNewGuid() As Boolean
		Get
			NoNewGuid = _noNewguid
		End Get
		Set(ByVal Value As Boolean)
			_noNewguid = Value
		End Set
	End Property
	End Class
