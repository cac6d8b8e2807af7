Option Explicit On 

Imports System.Data.OleDb

''' <summary>
''' Reads and writes rows of the GroupToWindowsProgram table over OleDb, where each row links a user
''' group ID to a window program ID under its own GUID key. The three GUID properties hold one
''' current row: Fetch fills them from the database, while AddNew, Update and Delete send them back.
''' GetListGroupToWindowsProgram fills a DataView that is cached in GlDataView, and FetchFirst reads
''' the first row of that view to pick a record. Every database method first calls OpenConnection. A
''' database error is reported by returning False and storing the provider's text in ErrorMessage.
''' </summary>
Public Class ClsGroupToWindowsProgram
	''' ----------------------------------------------------------------
	''' <Summary>
	''' Description:    Access to Table GroupToWindowsProgram
	''' </Summary>
	''' ----------------------------------------------------------------

	''Table GroupToWindowsProgram
	''WindowsProgramToGroupID               uniqueidentifier                 16
	''UserGroupID                           uniqueidentifier                 16
	''WindowProgramID                       uniqueidentifier                 16

       Public XmlFileName As String
       ''' <summary>
       ''' Cache shared by GetListGroupToWindowsProgram, ResetList and the DvwGroupToWindowsProgram
       ''' property. Whatever list was loaded last, filtered or not, is the one FetchFirst reads.
       ''' </summary>
       Dim GlDataView As DataView

       ' Primary Key
       Private _WindowsProgramToGroupID As Guid

       Public SqlConnection As New OleDbConnection


       ''' <summary>
       ''' Set by Update, AddNew, Fetch, Delete and DeleteAll when an OleDbException is caught. A
       ''' later successful call does not clear it, so read it only after a call returns False.
       ''' </summary>
       Public ErrorMessage As String

       Public TheConnectionString As String


       Private _SqlSpecial As String = ""
       ''' <summary>
       ''' Defaults to False, so AddNew generates a fresh key unless the caller sets NoNewGuid.
       ''' </summary>
       Private _noNewguid As Boolean


       ''' <summary>
       ''' Any exception, including a failed connection, gives False. When the query runs but finds
       ''' no row, the If is skipped and the function ends with the Boolean default, False.
       ''' </summary>
       Public Function HasItems() As Boolean
           'to use for instance in a form to determine if one of these objects has been configured 
           Try
               Dim Rs As DataView = Query("Select Top 1 WindowsProgramToGroupID from GroupToWindowsProgram")
               If Rs.Count > 0 Then
                   Return True
               End If
           Catch ex As Exception
               Return False
           End Try
       End Function

       ''' <summary>
       ''' When this is not empty, its text replaces the whole default Select in
       ''' GetListGroupToWindowsProgram. Any Criteria is still appended after it.
       ''' </summary>
       Public Property SqlSpecial As String
           Get
               Return _SqlSpecial
           End Get
           Set(ByVal Value As String)
               _SqlSpecial = Value
           End Set
       End Property


       ''' <summary>
       ''' Criteria is raw SQL text placed after " Where ". For example, Criteria "UserGroupID =
       ''' {…}" with an empty SqlSpecial gives "Select GroupToWindowsProgram.* From
       ''' GroupToWindowsProgram  Where UserGroupID = {…}". The result also replaces the cached
       ''' view. Exceptions are not caught here.
       ''' </summary>
       Public Function GetListGroupToWindowsProgram(Optional ByVal Criteria As String = "") As DataView
           ' Read all GroupToWindowsPrograms
           OpenConnection()
           Dim SqlCmd As New OleDbCommand()
           GetListGroupToWindowsProgram = Nothing
           SqlCmd.Connection = SqlConnection
           SqlCmd.CommandType = CommandType.Text
           Dim SqlStmt As String
           If SqlSpecial = "" Then
               SqlStmt = "Select  GroupToWindowsProgram.* "
               SqlStmt += "From GroupToWindowsProgram "
           Else
               SqlStmt = SqlSpecial
           End If
           If Criteria <> "" Then
               SqlStmt += " Where " & Criteria
           End If
           SqlCmd.CommandText = SqlStmt
           Dim DaGroupToWindowsProgram As New OleDbDataAdapter(SqlCmd)
           Dim DsGroupToWindowsProgram As New DataSet()
           DaGroupToWindowsProgram.Fill(DsGroupToWindowsProgram)
           ' A query that returns no table yields Nothing. That Nothing is also stored in
           ' GlDataView, so the next read of DvwGroupToWindowsProgram queries again.
           If DsGroupToWindowsProgram.Tables.Count > 0 Then
               GetListGroupToWindowsProgram = DsGroupToWindowsProgram.Tables(0).DefaultView
           Else
               GetListGroupToWindowsProgram = Nothing
           End If
           GlDataView = GetListGroupToWindowsProgram
           Return GetListGroupToWindowsProgram
       End Function

       ''' <summary>
       ''' Every data method calls this before building its command, so SqlConnection is replaced
       ''' with the object from GetConnection on each operation.
       ''' </summary>
       Private Sub OpenConnection()
           SqlConnection = GetConnection()
       End Sub

       Public Function Update() As Boolean
           ' CheckData is the validation hook. It currently always passes, so this branch never
           ' returns early.
           If Not CheckData() Then
               Return False
           End If
           Try
               Dim gCryptoCore As New CommonLib.CryptoCore
               OpenConnection()
               Dim SqlStmt As String

               SqlStmt = "Update GroupToWindowsProgram Set"
               SqlStmt += "[UserGroupID] = @UserGroupID,"
               SqlStmt += "[WindowProgramID] = @WindowProgramID"
               SqlStmt += " Where [WindowsProgramToGroupID] = @WindowsProgramToGroupID"
               ' OleDb binds parameters by position, not by name. The Add calls below must stay in
               ' the same order as the markers in the statement: UserGroupID, then
               ' WindowProgramID, then the key.
               Dim SqlCommand As New OleDbCommand(SqlStmt, SqlConnection)

               SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
               SqlCommand.Parameters("UserGroupID").Value = UserGroupID

               SqlCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
               SqlCommand.Parameters("WindowProgramID").Value = WindowProgramID

               SqlCommand.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
               SqlCommand.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID

               ' The row-count result is ignored. An Update whose key matches no row still returns
               ' True.
               SqlCommand.ExecuteNonQuery()
               Return True
           Catch SqlError As OleDbException
               Update = False
               ErrorMessage = SqlError.Message
           End Try


       End Function

       Public Function AddNew() As Boolean
           ' return True upon success, 
           If Not CheckData() Then
               Return False
           End If
           ' OpenConnection and the command setup are outside the Try, so a connection failure
           ' propagates instead of returning False.
           Dim gCryptoCore As New CommonLib.CryptoCore
           OpenConnection()
           Dim SqlStmt As String
           SqlStmt = "Insert Into GroupToWindowsProgram (  [WindowsProgramToGroupID], " & _
                                              " [UserGroupID], " & _
                                              " [WindowProgramID])"
           SqlStmt += "Values ( @WindowsProgramToGroupID ,  @UserGroupID ,  @WindowProgramID )"

           Dim SqlCommand As New OleDbCommand(SqlStmt, SqlConnection)
           SqlCommand.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
           ' With NoNewGuid set, the caller's WindowsProgramToGroupID is inserted as given.
           ' Otherwise a new GUID is generated and written back to the property, so a later Update
           ' or Delete on this object targets the row just inserted.
           If NoNewGuid Then
               SqlCommand.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID
           Else
               Dim newGuid As Guid = System.Guid.NewGuid()
               SqlCommand.Parameters("WindowsProgramToGroupID").Value = newGuid
               WindowsProgramToGroupID = newGuid
           End If

           ' Parameter order again matches the Values list: key, UserGroupID, then
           ' WindowProgramID.
           SqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
           SqlCommand.Parameters("UserGroupID").Value = UserGroupID

           SqlCommand.Parameters.Add(New OleDbParameter("WindowProgramID", OleDbType.Guid, 8, "WindowProgramID"))
           SqlCommand.Parameters("WindowProgramID").Value = WindowProgramID

           Try
               SqlCommand.ExecuteNonQuery()
               Return True
           Catch SqlError As OleDbException
               Dim msg As String
               msg = SqlError.Message
               ErrorMessage = SqlError.Message
               Return False
           End Try

       End Function


       ''' <summary>
       ''' Returns True only when exactly one row matches. Zero rows or several leave the properties
       ''' cleared, except that the key keeps the requested value.
       ''' </summary>
       Public Function Fetch(ByVal WindowsProgramToGroupID As Guid) As Boolean
           Try
               ' Clear runs first so a failed lookup never leaves values from an earlier record in
               ' the properties.
               Clear()
               OpenConnection()
               Dim SqlCmd As OleDbCommand = New OleDbCommand()
               SqlCmd.Connection = SqlConnection
               SqlCmd.CommandType = CommandType.Text
               _WindowsProgramToGroupID = WindowsProgramToGroupID
               Dim SqlStmt As String
               SqlStmt = "Select * From GroupToWindowsProgram where 	WindowsProgramToGroupID = @WindowsProgramToGroupID"
               SqlCmd = New OleDbCommand(SqlStmt, SqlConnection)
               SqlCmd.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
               SqlCmd.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID

               Dim DaGroupToWindowsProgram As New OleDbDataAdapter(SqlCmd)
               Dim DsGroupToWindowsProgram As New DataSet()
               DaGroupToWindowsProgram.Fill(DsGroupToWindowsProgram)
               Dim DvwGroupToWindowsProgram As DataView

               If DsGroupToWindowsProgram.Tables.Count > 0 Then
                   DvwGroupToWindowsProgram = DsGroupToWindowsProgram.Tables(0).DefaultView
                   If DvwGroupToWindowsProgram.Count = 1 Then
                       'APPLY DB VALUES TO PROPERTIES

                       If Not IsDBNull(DvwGroupToWindowsProgram.Item(0)("WindowsProgramToGroupID")) Then
                           Dim gc1 As New System.ComponentModel.GuidConverter
                           ' GuidConverter turns the column value into text, and New Guid parses
                           ' it back. This reads the same way whether the provider returns a Guid
                           ' or a string.
                           WindowsProgramToGroupID = New Guid(gc1.ConvertToString(DvwGroupToWindowsProgram.Item(0)("WindowsProgramToGroupID")))
                       End If

                       If Not IsDBNull(DvwGroupToWindowsProgram.Item(0)("UserGroupID")) Then
                           Dim gc As System.ComponentModel.GuidConverter
                           gc = New System.ComponentModel.GuidConverter
                           UserGroupID = New Guid(gc.ConvertToString(DvwGroupToWindowsProgram.Item(0)("UserGroupID")))
                       End If

                       If Not IsDBNull(DvwGroupToWindowsProgram.Item(0)("WindowProgramID")) Then
                           Dim gc As System.ComponentModel.GuidConverter
                           gc = New System.ComponentModel.GuidConverter
                           WindowProgramID = New Guid(gc.ConvertToString(DvwGroupToWindowsProgram.Item(0)("WindowProgramID")))
                       End If

                       Dim gc3 As New CommonLib.CryptoCore
                       Fetch = True
                   Else
                       Fetch = False
                   End If
               Else
                   Fetch = False
               End If
           Catch SqlError As OleDbException
               ErrorMessage = SqlError.Message
               Fetch = False
           End Try

       End Function

       ''' <summary>
       ''' Always returns True. Update and AddNew refuse to write when it returns False, so real
       ''' validation belongs here.
       ''' </summary>
       Public Function CheckData() As Boolean
           CheckData = True
       End Function


       Public Property WindowsProgramToGroupID() As Guid
           Get
               WindowsProgramToGroupID = _WindowsProgramToGroupID
           End Get
           Set(ByVal Value As Guid)
               _WindowsProgramToGroupID = Value
           End Set
       End Property

       Private _UserGroupID As Guid
       Public Property UserGroupID() As Guid
           Get
               UserGroupID = _UserGroupID
           End Get
           Set(ByVal Value As Guid)
               _UserGroupID = Value
           End Set
       End Property

       Private _WindowProgramID As Guid
       Public Property WindowProgramID() As Guid
           Get
               WindowProgramID = _WindowProgramID
           End Get
           Set(ByVal Value As Guid)
               _WindowProgramID = Value
           End Set
       End Property

       Public Function BeforeUpdate() As Boolean
           Return True
       End Function

       ''' <summary>
       ''' Removes every row of the table, with no filter and no parameters.
       ''' </summary>
       Public Function DeleteAll() As Boolean
           ' Returns True upon success, 
           Try
               OpenConnection()
               Dim SqlStmt As String
               SqlStmt = "Delete * From GroupToWindowsProgram "
               Dim SqlCommand As New OleDbCommand(SqlStmt, SqlConnection)

               SqlCommand.ExecuteNonQuery()
               Return True
           Catch SqlError As OleDbException
               ErrorMessage = SqlError.Message
               Return False
           End Try

       End Function

       ''' <summary>
       ''' Deletes the row whose key equals the current WindowsProgramToGroupID property. True means
       ''' only that the statement ran, not that a row existed.
       ''' </summary>
       Public Function Delete() As Boolean
           ' Returns True upon success, 
           Try
               OpenConnection()
               Dim SqlStmt As String
               SqlStmt = "Delete From GroupToWindowsProgram Where "
               SqlStmt += " WindowsProgramToGroupID = @WindowsProgramToGroupID"
               Dim SqlCommand As New OleDbCommand(SqlStmt, SqlConnection)

               SqlCommand.Parameters.Add(New OleDbParameter("WindowsProgramToGroupID", OleDbType.Guid, 8, "WindowsProgramToGroupID"))
               SqlCommand.Parameters("WindowsProgramToGroupID").Value = WindowsProgramToGroupID

               SqlCommand.ExecuteNonQuery()
               Return True
           Catch SqlError As OleDbException
               ' Non-OleDb exceptions are not caught and reach the caller.
               Delete = False
               ErrorMessage = SqlError.Message
           End Try

       End Function

       Private Function GetNewId() As Long
           Try
               OpenConnection()
               Dim SqlCmd As New OleDbCommand()
               SqlCmd.Connection = SqlConnection
               SqlCmd.CommandType = CommandType.Text
               Dim SqlStmt As String
               SqlStmt = "Select Max(WindowsProgramToGroupID) as MaxID "
               SqlStmt += "From GroupToWindowsProgram"
               SqlCmd = New OleDbCommand(SqlStmt, SqlConnection)
               Dim DaGroupToWindowsProgram As New OleDbDataAdapter(SqlCmd)
               Dim DsGroupToWindowsProgram As New DataSet()
               DaGroupToWindowsProgram.Fill(DsGroupToWindowsProgram)
               If DsGroupToWindowsProgram.Tables.Count > 0 Then
                   Dim DvwGroupToWindowsProgram As DataView = DsGroupToWindowsProgram.Tables(0).DefaultView
                   If DvwGroupToWindowsProgram.Count = 1 Then
                       GetNewId = CType(DvwGroupToWindowsProgram.Item(0)("MaxID"), Integer)
                   Else
                       GetNewId = 0
                   End If
               End If
           Catch
               Return 0
           End Try

       End Function

       ''' <summary>
       ''' Reading DvwGroupToWindowsProgram loads the unfiltered list if nothing is cached, but a
       ''' filtered list loaded earlier is used as it is. An empty view causes a new row to be
       ''' inserted from the current property values. A non-empty one loads its first row by key.
       ''' </summary>
       Public Function FetchFirst() As Boolean
           ' Fetch the first record in the data view
           If DvwGroupToWindowsProgram.Count = 0 Then
               GetDefaulValues()
               FetchFirst = AddNew()
           Else
               ' The key is taken through ToString and parsed with New Guid, so a null key in that
               ' row throws here.
               FetchFirst = Fetch(New Guid(DvwGroupToWindowsProgram.Item(0)("WindowsProgramToGroupID").ToString()))
           End If
       End Function

       ''' <summary>
       ''' Hook called by Clear and FetchFirst for setting defaults before a new record. It
       ''' currently sets nothing.
       ''' </summary>
       Public Sub GetDefaulValues()
       End Sub

       ''' <summary>
       ''' Resets all three GUIDs to Guid.Empty, so a following AddNew without other assignments
       ''' inserts empty IDs. The key is the only exception, because AddNew generates a new key
       ''' unless NoNewGuid is set.
       ''' </summary>
       Public Sub Clear()
           WindowsProgramToGroupID = Guid.Empty
           UserGroupID = Guid.Empty
           WindowProgramID = Guid.Empty
           GetDefaulValues()
       End Sub

       Public Sub SaveAll()

       End Sub

       ''' <summary>
       ''' Forces a reload of the unfiltered list. Use it after inserts or deletes, because the
       ''' cached view is not refreshed by them.
       ''' </summary>
       Public Sub ResetList()
           GlDataView = GetListGroupToWindowsProgram("")
       End Sub

       ''' <summary>
       ''' The getter loads the full list on first use and then keeps returning the cached view
       ''' until ResetList or another list call replaces it.
       ''' </summary>
       Public Property DvwGroupToWindowsProgram() As DataView
           Get
               If GlDataView Is Nothing Then
                   GlDataView = GetListGroupToWindowsProgram("")
               End If
               DvwGroupToWindowsProgram = GlDataView
           End Get
           Set(ByVal Value As DataView)
               ' Assigning a view only shows a message box. The value is discarded and the cache
               ' is unchanged.
               MsgBox("Unexpected")
           End Set
       End Property

       ''' <summary>
       ''' Read only by AddNew, to choose between the caller's key and a generated one.
       ''' </summary>
       Public Property NoNewGuid() As Boolean
           Get
               NoNewGuid = _noNewguid

           End Get
           Set(ByVal Value As Boolean)
               _noNewguid = Value
           End Set
       End Property

   End Class
