Imports System.Data.OleDb
Imports System.IO

Namespace Global
    ''' <summary>
    ''' The program's settings. Those of a database are its one ScreenSettings row: init reads the
    ''' row of the database setCon names, and each property writes its column back at once. Database,
    ''' the file opened last, is kept for the user outside any database. The class stands in the
    ''' global namespace, so callers that import NorviTia find it before the dialog NorviTia.options.
    ''' </summary>
    Public NotInheritable Class options
        ''' <summary>
        ''' Empty until setCon is called. While it stays empty, init leaves Row at Nothing and every
        ''' getter returns its default.
        ''' </summary>
        Private Shared ConnectionString As String = ""
        ''' <summary>
        ''' This is the cached copy of the settings row. Getters read only from it and never query
        ''' the database. Save updates it alongside the database, so a read right after a write sees
        ''' the new value without another init.
        ''' </summary>
        Private Shared Row As DataRow
        ''' <summary>
        ''' Under the user's local application data folder. It holds both the database.txt file and
        ''' the Icons folder, so neither depends on which database is open.
        ''' </summary>
        Private Shared ReadOnly UserFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Clouds")
        Private Shared ReadOnly DatabaseFile As String = Path.Combine(UserFolder, "database.txt")

        ''' <summary>
        ''' Only stores the string; nothing is read until init runs. The parameter hides the shared
        ''' field of the same name, which is why the assignment qualifies it with the class name.
        ''' </summary>
        Public Shared Sub setCon(ByVal ConnectionString As String)
            options.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' Reads the settings row of the database; before setCon there is none to read.
        ''' </summary>
        Public Shared Sub init()
            ' Cleared first, so that after switching to a database without a settings row, or with
            ' no connection string, the getters fall back to defaults rather than showing the
            ' previous database's values. If Fill throws, Row also stays Nothing.
            Row = Nothing
            If ConnectionString = "" Then Return
            Dim Ds As New DataSet
            ' The connection is handed over closed. Fill opens it for the query and closes it
            ' again, so init leaves no connection open.
            Dim Adapter As New OleDbDataAdapter(New OleDbCommand("Select * From ScreenSettings", New OleDbConnection(ConnectionString)))
            Adapter.Fill(Ds)
            ' Only the first row is used. An empty ScreenSettings table leaves Row at Nothing, so
            ' every setting reads as unset.
            If Ds.Tables(0).Rows.Count > 0 Then Row = Ds.Tables(0).Rows(0)
        End Sub

        ''' <summary>
        ''' A column the row lacks (a database the upgrade hasn't reached yet) reads as not set.
        ''' </summary>
        Private Shared Function Value(ByVal Column As String) As Object
            ' Three cases give Nothing: no row loaded, the column missing from the row's table, or
            ' a database null. Text, Flag and Number then substitute their own defaults for
            ' Nothing.
            If Row Is Nothing OrElse Not Row.Table.Columns.Contains(Column) OrElse IsDBNull(Row(Column)) Then Return Nothing
            Return Row(Column)
        End Function

        Private Shared Function Text(ByVal Column As String) As String
            ' The two-argument If picks "" when Value returns Nothing. A null or missing column
            ' therefore reads as an empty string, never Nothing.
            Return If(Value(Column), "").ToString
        End Function

        Private Shared Function Flag(ByVal Column As String) As Boolean
            ' A missing or null column gives False. Otherwise CBool converts whatever the column
            ' holds, so a Boolean True or a stored -1 both read as True.
            Return CBool(If(Value(Column), False))
        End Function

        Private Shared Function Number(ByVal Column As String) As Double
            ' Nothing becomes 0. Any other numeric value is widened to Double, so an integer
            ' column holding 3 comes back as 3.0 for the Integer properties to convert.
            Return CDbl(If(Value(Column), 0))
        End Function

        ''' <summary>
        ''' Writes one column of the settings row.
        ''' </summary>
        Private Shared Sub Save(ByVal Column As String, ByVal Type As OleDbType, ByVal NewValue As Object)
            ' The cached row changes only when it exists and has the column. Otherwise later reads
            ' keep returning the default even though the database was written. The cache is set
            ' before the update runs, so if the update throws, the cache already holds the new
            ' value.
            If Row IsNot Nothing AndAlso Row.Table.Columns.Contains(Column) Then Row(Column) = NewValue
            ' Each write opens its own connection and does not reuse the one init used.
            Dim Connection As New OleDbConnection(ConnectionString)
            Connection.Open()
            Try
                ' There is no Where clause, so the update sets the column in every row of
                ' ScreenSettings. The code relies on the table holding the single settings row.
                ' Only the value is a parameter; the column name is concatenated in brackets and
                ' comes from the property names fixed in this class.
                Dim Cmd As New OleDbCommand("Update ScreenSettings Set [" & Column & "] = @Value", Connection)
                ' The caller's OleDbType decides how the value is bound. For example,
                ' OleDbType.Boolean sends True as -1.
                Cmd.Parameters.Add(New OleDbParameter("Value", Type) With {.Value = NewValue})
                Cmd.ExecuteNonQuery()
            Finally
                ' The connection is closed even when ExecuteNonQuery throws. The exception still
                ' reaches the property setter's caller.
                Connection.Close()
            End Try
        End Sub

        ''' <summary>
        ''' The database file opened last, remembered for the next start.
        ''' </summary>
        Public Shared Property Database() As String
            Get
                ' The file is returned exactly as written, with no trimming. A missing file reads
                ' as "", the same as no database remembered.
                If File.Exists(DatabaseFile) Then Return File.ReadAllText(DatabaseFile)
                Return ""
            End Get
            Set(ByVal value As String)
                ' CreateDirectory does nothing when the folder exists, but it is needed before the
                ' very first write, when neither Clouds nor the file exists yet.
                Directory.CreateDirectory(UserFolder)
                ' Overwrites the whole file, so only the most recently set path is kept.
                File.WriteAllText(DatabaseFile, value)
            End Set
        End Property

        ''' <summary>
        ''' Nothing until Mapicons is first read. After that, the same path is returned without
        ''' touching the disk again.
        ''' </summary>
        Private Shared IconFolder As String

        ''' <summary>
        ''' The folder of the saved site icons, ending in a separator; made on the first read.
        ''' </summary>
        Public Shared ReadOnly Property Mapicons() As String
            Get
                If IconFolder Is Nothing Then
                    ' CreateDirectory returns the folder's information whether it was just made or
                    ' already existed. The appended separator lets callers add a file name
                    ' directly, giving something like the Clouds folder followed by Icons and a
                    ' trailing separator.
                    IconFolder = Directory.CreateDirectory(Path.Combine(UserFolder, "Icons")).FullName & Path.DirectorySeparatorChar
                End If
                Return IconFolder
            End Get
        End Property

        ''' <summary>
        ''' Like the other string settings, it reads "" when unset and writes as VarWChar. Because
        ''' of the cached row, a set followed by a get returns the new text.
        ''' </summary>
        Public Shared Property NameDatabase() As String
            Get
                Return Text("NameDatabase")
            End Get
            Set(ByVal value As String)
                Save("NameDatabase", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property DatabaseGuid() As String
            Get
                Return Text("DatabaseGuid")
            End Get
            Set(ByVal value As String)
                Save("DatabaseGuid", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property LastUser() As String
            Get
                Return Text("LastUser")
            End Get
            Set(ByVal value As String)
                Save("LastUser", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property WelcomeMessage() As String
            Get
                Return Text("WelcomeMessage")
            End Get
            Set(ByVal value As String)
                Save("WelcomeMessage", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property GoogleSearch() As String
            Get
                Return Text("GoogleSearch")
            End Get
            Set(ByVal value As String)
                Save("GoogleSearch", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property ImageStart() As String
            Get
                Return Text("ImageStart")
            End Get
            Set(ByVal value As String)
                Save("ImageStart", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property PageNotAllowed() As String
            Get
                Return Text("PageNotAllowed")
            End Get
            Set(ByVal value As String)
                Save("PageNotAllowed", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property StartPage() As String
            Get
                Return Text("StartPage")
            End Get
            Set(ByVal value As String)
                Save("StartPage", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property MapDocuments() As String
            Get
                Return Text("MapDocuments")
            End Get
            Set(ByVal value As String)
                Save("MapDocuments", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property Code() As String
            Get
                Return Text("Code")
            End Get
            Set(ByVal value As String)
                Save("Code", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property CodeText() As String
            Get
                Return Text("CodeText")
            End Get
            Set(ByVal value As String)
                Save("CodeText", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property FTPAddress() As String
            Get
                Return Text("FTPAddress")
            End Get
            Set(ByVal value As String)
                Save("FTPAddress", OleDbType.VarWChar, value)
            End Set
        End Property

        ''' <summary>
        ''' The column name is the lower-case "logon", both when reading and in the Update
        ''' statement.
        ''' </summary>
        Public Shared Property Logon() As String
            Get
                Return Text("logon")
            End Get
            Set(ByVal value As String)
                Save("logon", OleDbType.VarWChar, value)
            End Set
        End Property

        Public Shared Property Pswd() As String
            Get
                Return Text("Pswd")
            End Get
            Set(ByVal value As String)
                Save("Pswd", OleDbType.VarWChar, value)
            End Set
        End Property

        ''' <summary>
        ''' Boolean settings read False when the column is missing or null. A fresh database
        ''' therefore starts with every flag off until something is saved.
        ''' </summary>
        Public Shared Property HidePanels() As Boolean
            Get
                Return Flag("HidePanels")
            End Get
            Set(ByVal value As Boolean)
                Save("HidePanels", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property PreOpen() As Boolean
            Get
                Return Flag("PreOpen")
            End Get
            Set(ByVal value As Boolean)
                Save("PreOpen", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property Sound() As Boolean
            Get
                Return Flag("Sound")
            End Get
            Set(ByVal value As Boolean)
                Save("Sound", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property SimpleUserSwitch() As Boolean
            Get
                Return Flag("SimpleUserSwitch")
            End Get
            Set(ByVal value As Boolean)
                Save("SimpleUserSwitch", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property HistoryKeep() As Boolean
            Get
                Return Flag("HistoryKeep")
            End Get
            Set(ByVal value As Boolean)
                Save("HistoryKeep", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property HideEmptyGroups() As Boolean
            Get
                Return Flag("HideEmptyGroups")
            End Get
            Set(ByVal value As Boolean)
                Save("HideEmptyGroups", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property FullScreen() As Boolean
            Get
                Return Flag("FullScreen")
            End Get
            Set(ByVal value As Boolean)
                Save("FullScreen", OleDbType.Boolean, value)
            End Set
        End Property

        Public Shared Property CheckCloudWebsite() As Boolean
            Get
                Return Flag("CheckCloudWebsite")
            End Get
            Set(ByVal value As Boolean)
                Save("CheckCloudWebsite", OleDbType.Boolean, value)
            End Set
        End Property

        ''' <summary>
        ''' The value is written as a Double parameter and read back through Number, then CInt. A
        ''' whole number set here round-trips unchanged, while a stored 2.5 would round to the even
        ''' 2.
        ''' </summary>
        Public Shared Property Version() As Integer
            Get
                Return CInt(Number("Version"))
            End Get
            Set(ByVal value As Integer)
                Save("Version", OleDbType.Double, value)
            End Set
        End Property

        ''' <summary>
        ''' Each View setting follows the same pattern as Version: 0 when unset, stored as Double,
        ''' and returned as an Integer by rounding.
        ''' </summary>
        Public Shared Property ViewWebCloud() As Integer
            Get
                Return CInt(Number("ViewWebCloud"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewWebCloud", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewClouds() As Integer
            Get
                Return CInt(Number("ViewClouds"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewClouds", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewContacts() As Integer
            Get
                Return CInt(Number("ViewContacts"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewContacts", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewFavorites() As Integer
            Get
                Return CInt(Number("ViewFavorites"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewFavorites", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewMap() As Integer
            Get
                Return CInt(Number("ViewMap"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewMap", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewMix() As Integer
            Get
                Return CInt(Number("ViewMix"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewMix", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewMultipleLink() As Integer
            Get
                Return CInt(Number("ViewMultipleLink"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewMultipleLink", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewMultipleSearch() As Integer
            Get
                Return CInt(Number("ViewMultipleSearch"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewMultipleSearch", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewRssFeed() As Integer
            Get
                Return CInt(Number("ViewRssFeed"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewRssFeed", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewSearchRobots() As Integer
            Get
                Return CInt(Number("ViewSearchRobots"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewSearchRobots", OleDbType.Double, value)
            End Set
        End Property

        Public Shared Property ViewWindowsProgram() As Integer
            Get
                Return CInt(Number("ViewWindowsProgram"))
            End Get
            Set(ByVal value As Integer)
                Save("ViewWindowsProgram", OleDbType.Double, value)
            End Set
        End Property

        ''' <summary>
        ''' Read without rounding, so fractional widths survive a round trip. An unset column gives
        ''' 0, which callers receive as is since nothing here enforces a minimum.
        ''' </summary>
        Public Shared Property PanelWidth() As Double
            Get
                Return Number("PanelWidth")
            End Get
            Set(ByVal value As Double)
                Save("PanelWidth", OleDbType.Double, value)
            End Set
        End Property
    End Class
End Namespace
