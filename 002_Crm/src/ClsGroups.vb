' Reads and writes rows of a Groups table through OleDb, holding one group's fields in this object
' between calls. Fetch loads a row into the properties; the caller then edits them, and Update or
' AddNew writes them back once CheckData passes. Delete removes the row whose ID is in the GroupID
' property. Each database method first replaces SqlConnection through OpenConnection, and OleDb
' errors come back as a False result with their text in ErrorMessage. A list of all groups is
' cached in GlDataView: it is loaded on the first read of DvwGroups and refreshed by GetListGroups
' or ResetList.
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.ComponentModel
Imports CommonLib

Public Class ClsGroups

    Public XmlFileName As String

    ''' <summary>
    ''' Cache of the last list loaded by GetListGroups. DvwGroups returns it, so a call with
    ''' criteria leaves the filtered list in place until ResetList runs.
    ''' </summary>
    Private GlDataView As DataView

    Private _GroupID As Guid
    Private _GroupName As String = ""
    Private _Description As String = ""
    Private _Fixed As Boolean
    Private _DefaultValue As Boolean

    'ADO Connection to MSAccess database
    Public SqlConnection As New OleDbConnection

    ''' <summary>
    ''' Set by CheckData and by the OleDb exception handlers. It is never cleared when a call
    ''' succeeds, so read it only after a method has returned False.
    ''' </summary>
    Public ErrorMessage As String
    Public TheConnectionString As String

    ''' <summary>
    ''' When not empty, this replaces the whole default Select in GetListGroups.
    ''' </summary>
    Private _SqlSpecial As String = ""

    'Public Functions
    Public Function HasItems() As Boolean
        Try
            Dim dvw As DataView
            ' Top 1 limits the query to at most one row. Any exception from the query makes the
            ' method return False.
            dvw = ClsGlobal.Query("Select Top 1 GroupID from Groups")
            If dvw.Count > 0 Then Return True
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
    ''' Criteria is added to the SQL as raw text after " Where ". For example, "Fixed = True" gives
    ''' "Select  Groups.* From Groups  Where Fixed = True". This means a SqlSpecial statement must
    ''' not already contain its own Where clause.
    ''' </summary>
    Public Function GetListGroups(Optional ByVal Criteria As String = "") As DataView
        OpenConnection()

        Dim sqlCmd As New OleDbCommand
        Dim Dvw As DataView = Nothing

        sqlCmd.Connection = SqlConnection
        sqlCmd.CommandType = CommandType.Text

        Dim sql As String
        If SqlSpecial = "" Then
            sql = "Select  Groups.* "
            sql += "From Groups "
        Else
            sql = SqlSpecial
        End If

        If Criteria <> "" Then
            sql += " Where " & Criteria
        End If
        sqlCmd.CommandText = sql

        Dim Adapter As New OleDbDataAdapter(sqlCmd)
        Dim Ds As New DataSet
        Dim Table As DataTable
        ' Fill opens the connection itself if it is closed, so this query does not depend on the
        ' state the connection is in.
        Adapter.Fill(Ds)

        If Ds.Tables.Count > 0 Then
            Table = (Ds.Tables(0))
            Dvw = Table.DefaultView
        End If
        ' The list is stored even when it is Nothing, and Nothing makes the next read of DvwGroups
        ' query again.
        GlDataView = Dvw
        Return Dvw
    End Function

    Private Sub OpenConnection()

        ' The ExecuteNonQuery calls in this class never call Open themselves, so they rely on the
        ' connection returned here being usable for commands.
        SqlConnection = ClsGlobal.GetConnection()

    End Sub


    Public Function Update() As Boolean
        ' The 50-character limit is checked before any database work, matching the size given to
        ' the GroupName parameter below.
        If Not CheckData() Then
            Return False
        End If
        Try
            Dim objCrypt As New CryptoCore
            OpenConnection()

            Dim sql As String
            sql = "Update Groups Set"
            sql += "[GroupName] = @GroupName,"
            sql += "[Description] = @Description,"
            sql += "[Fixed] = @Fixed,"
            sql += "[DefaultValue] = @DefaultValue"
            sql += " Where [GroupID] = @GroupID"

            ' OleDb binds parameters by position, not by the @names. The Add calls below must
            ' therefore follow the order of the placeholders in the SQL, with GroupID last.
            Dim sqlCmd As New OleDbCommand(sql, SqlConnection)

            sqlCmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            sqlCmd.Parameters("GroupName").Size = 50
            ' An empty name is stored as NULL rather than as an empty string. Fetch skips NULL
            ' columns, so it reads the name back as "" through the property getter.
            If GroupName <> "" Then
                sqlCmd.Parameters("GroupName").Value = GroupName
            Else
                sqlCmd.Parameters("GroupName").Value = DBNull.Value
            End If

            sqlCmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
            ' A size of 0 lets the provider take the length from the value, so Description has no
            ' length limit here.
            sqlCmd.Parameters("Description").Size = 0
            If Description <> "" Then
                sqlCmd.Parameters("Description").Value = Description
            Else
                sqlCmd.Parameters("Description").Value = DBNull.Value
            End If

            sqlCmd.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
            sqlCmd.Parameters("Fixed").Value = Fixed

            sqlCmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
            sqlCmd.Parameters("DefaultValue").Value = DefaultValue

            sqlCmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            sqlCmd.Parameters("GroupID").Value = GroupID
            ' The affected-row count is not checked, so this returns True even when no row has the
            ' given GroupID.
            sqlCmd.ExecuteNonQuery()

            Return True
        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' When True, AddNew inserts the current GroupID instead of generating one. ImportDataView sets
    ''' it for the duration of an import.
    ''' </summary>
    Public Property NoNewGuid As Boolean
    Public Function AddNew() As Boolean
        If Not CheckData() Then
            Return False
        End If

        Dim objCrypt As New CryptoCore

        OpenConnection()

        Dim sql As String

        sql = "Insert Into Groups ( " &
            " [GroupID], " &
            " [GroupName], " &
            " [Description], " &
            " [Fixed], " &
            " [DefaultValue])"
        sql += "Values ( " &
            "@GroupID , " &
            " @GroupName , " &
            " @Description , " &
            " @Fixed , " &
            " @DefaultValue " &
            ")"

        ' Construction and parameter setup sit outside the Try, so only the ExecuteNonQuery
        ' failure is turned into a False result.
        Dim sqlCmd As New OleDbCommand(sql, SqlConnection)

        ' Placeholder order in the Insert is GroupID, GroupName, Description, Fixed, DefaultValue,
        ' and the parameters are added in that same positional order.
        sqlCmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
        If (NoNewGuid) Then
            sqlCmd.Parameters("GroupID").Value = GroupID
        Else
            Dim newId As Guid = Guid.NewGuid
            sqlCmd.Parameters("GroupID").Value = newId
            ' The generated ID is written back so that a later Update, Delete or Fetch on this
            ' object targets the new row.
            GroupID = newId
        End If
        sqlCmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
        sqlCmd.Parameters("GroupName").Size = 50

        If GroupName <> "" Then
            sqlCmd.Parameters("GroupName").Value = GroupName
        Else
            sqlCmd.Parameters("GroupName").Value = System.DBNull.Value
        End If
        sqlCmd.Parameters.Add(New OleDbParameter("Description", OleDbType.VarWChar))
        sqlCmd.Parameters("Description").Size = 0

        If Description <> "" Then
            sqlCmd.Parameters("Description").Value = Description
        Else
            sqlCmd.Parameters("Description").Value = System.DBNull.Value
        End If
        sqlCmd.Parameters.Add(New OleDbParameter("Fixed", OleDbType.Boolean))
        sqlCmd.Parameters("Fixed").Value = Fixed
        sqlCmd.Parameters.Add(New OleDbParameter("DefaultValue", OleDbType.Boolean))
        sqlCmd.Parameters("DefaultValue").Value = DefaultValue
        Try
            sqlCmd.ExecuteNonQuery()
            Return True
        Catch oExcept As OleDbException
            Dim sErrorMessage As String = oExcept.Message
            ErrorMessage = oExcept.Message
            Return False
        End Try

    End Function


    Public Function Fetch(ByVal GroupID As Guid) As Boolean
        Try
            ' Clear runs first, so a failed lookup leaves default values in the fields rather than
            ' values from an earlier record.
            Clear()
            OpenConnection()

            Dim sqlCmd As New OleDbCommand
            Dim sql As String
            ' Open connection.
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text

            ' Inside this method the name GroupID refers to the parameter, which hides the
            ' property. The backing field is therefore set directly here, and the assignment on
            ' the Guid conversion line below changes only the parameter.
            _GroupID = GroupID
            sql = "Select * From Groups where 	GroupID = @GroupID"
            sqlCmd = New OleDbCommand(sql, SqlConnection)

            sqlCmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            sqlCmd.Parameters("GroupID").Value = GroupID

            Dim Adapter As New OleDbDataAdapter(sqlCmd)
            Dim Ds As New DataSet
            Dim Table As DataTable
            Adapter.Fill(Ds)

            If Ds.Tables.Count > 0 Then
                Dim Dvw As DataView
                Table = (Ds.Tables(0))
                Dvw = Table.DefaultView
                ' Only exactly one matching row counts as found. Zero rows return False, and so
                ' does a missing table, because the function then reaches its end with the Boolean
                ' default.
                If Dvw.Count = 1 Then
                    If Not IsDBNull(Dvw(0)("GroupID")) Then
                        Dim ConvertToGuid As New GuidConverter
                        GroupID = New Guid(ConvertToGuid.ConvertToString((Dvw(0)("GroupID"))))
                    End If
                    If Not IsDBNull(Dvw(0)("GroupName")) Then
                        GroupName = CType(Dvw(0)("GroupName"), String)
                    End If
                    If Not IsDBNull(Dvw(0)("Description")) Then
                        Description = CType(Dvw(0)("Description"), String)
                    End If
                    If Not IsDBNull(Dvw(0)("Fixed")) Then
                        Fixed = CType(Dvw(0)("Fixed"), Boolean)
                    End If
                    If Not IsDBNull(Dvw(0)("DefaultValue")) Then
                        DefaultValue = CType(Dvw(0)("DefaultValue"), Boolean)
                    End If
                    Dim objCrypt As New CryptoCore
                    Return True
                Else
                    Return False
                End If

            End If
        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Return False
        End Try

    End Function
'FIN: Function Fetch

    Public Function CheckData() As Boolean
        ' GroupName never returns Nothing, so reading Length here is always possible.
        If GroupName.Length > 50 Then
            ErrorMessage = "GroupName can have maximum 50 characters"
            Return False
        End If
        Return True

    End Function

    ' PROPERTIES
    '''METADATA: VB:EntityKeyProperty
    Public Property GroupID() As Guid
        Get
            Return Me._GroupID
        End Get
        Set(ByVal Value As Guid)
            _GroupID = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            ' In VB, comparing a string with Nothing treats Nothing as "", so this turns a Nothing
            ' value into "" before returning it.
            If _GroupName = Nothing Then _GroupName = ""
            Return Me._GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            If _Description = Nothing Then _Description = ""
            Return Me._Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
    Public Property Fixed() As Boolean
        Get
            Return Me._Fixed
        End Get
        Set(ByVal Value As Boolean)
            _Fixed = Value
        End Set
    End Property
    Public Property DefaultValue() As Boolean
        Get
            Return Me._DefaultValue
        End Get
        Set(ByVal Value As Boolean)
            _DefaultValue = Value
        End Set
    End Property
    ' END: PROPERTIES

    ' BeforeUpdate Logic for CreateOn columns
    ' The object calls its BeforeUpdate_Logic when
    ' it's about to be added or updated in the DB.
    ' By default it does nothing.

    'Deletes are left intact, without "automation"
    Public Function BeforeUpdate() As Boolean
        ' Update and AddNew in this class do not call this method, and it always reports True.
        Return True
    End Function
    ' END: BeforeUpdate
    Public Function DeleteAll() As Boolean
        Try
            OpenConnection()
            ' This is the Access "Delete *" form, and it removes every row in Groups without any
            ' condition.
            Dim sql As String = "Delete * From Groups "
            Dim sqlCmd As New OleDbCommand(sql, SqlConnection)
            sqlCmd.ExecuteNonQuery()

            Return True
        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Return False
        End Try
    End Function
    Public Function Delete() As Boolean
        Try
            OpenConnection()
            ' The row to delete is taken from the GroupID property, so Fetch or set that property
            ' first. When no row matches, the method still returns True.
            Dim sql As String = "Delete From Groups Where "
            sql += " GroupID = @GroupID"
            Dim sqlCmd As New OleDbCommand(sql, SqlConnection)

            sqlCmd.Parameters.Add(New OleDbParameter("GroupID", OleDbType.Guid, 8, "GroupID"))
            sqlCmd.Parameters("GroupID").Value = GroupID

            sqlCmd.ExecuteNonQuery()
            Return True
        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Any exception is swallowed, and the function then returns 0, which is the Long default.
    ''' </summary>
    Private Function GetNewId() As Long
        Try
            ' Open connection.
            OpenConnection()

            Dim sqlCmd As New OleDbCommand
            Dim sql As String
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text

            sql = "Select Max(GroupID) as MaxID From Groups"
            sqlCmd = New OleDbCommand(sql, SqlConnection)

            Dim Adapter As New OleDbDataAdapter(sqlCmd)
            Dim Ds As New DataSet
            Dim Table As DataTable
            Adapter.Fill(Ds)

            If Ds.Tables.Count > 0 Then
                Dim Dvw As DataView
                Table = (Ds.Tables(0))
                Dvw = Table.DefaultView
                If Dvw.Count = 1 Then
                    Return CType(Dvw(0)("MaxID"), Int32)
                Else
                    Return 0
                End If

            End If
        Catch
        End Try
    End Function

    Public Function FetchFirst() As Boolean
        ' Reading DvwGroups loads the cached list if it is empty. When the table has no rows, a
        ' record is inserted from the current field values with a new ID, and the cache is
        ' refreshed so that it shows that record.
        If DvwGroups.Count = 0 Then
            GetDefaulValues()
            Dim Added As Boolean = AddNew()
            ResetList()
            Return Added
        Else
            ' The first row is taken in the order the list query returned, and no sort is applied.
            Return Fetch(New Guid(Convert.ToString(DvwGroups(0)("GroupID"))))
        End If
    End Function
    ''' <summary>
    ''' This is an empty hook, called by Clear and by FetchFirst before inserting.
    ''' </summary>
    Public Sub GetDefaulValues()

    End Sub
    Public Sub Clear()
        GroupID = System.Guid.Empty
        GroupName = ""
        Description = ""
        Fixed = False
        DefaultValue = False
        ' Because GetDefaulValues is empty, the values assigned above are the final defaults.
        GetDefaulValues()
    End Sub 'END ClassMethods Public Clear
    Public Sub SaveAll()
    End Sub 'END ClassMethods Public SaveAll
    Public Sub ResetList()
        ' This repeats the assignment GetListGroups already makes, and it drops any criteria used
        ' earlier.
        GlDataView = GetListGroups("")
    End Sub
    Public Property DvwGroups() As DataView
        Get
            If GlDataView Is Nothing Then
                GlDataView = GetListGroups("")
            End If
            Return GlDataView
        End Get
        Set(ByVal Value As DataView)
            ' The setter only shows a message box. The assigned view is discarded, and the cache
            ' can be changed only through GetListGroups or ResetList.
            MsgBox("Unexpected")
        End Set
    End Property
    Public Function PutDefaultOff() As Boolean
        Try
            OpenConnection()

            Dim sql As String
            sql = "Update Groups  Set"
            ' This sets DefaultValue to False on every row, without a Where clause. It is
            ' typically followed by an Update that marks a single group as the default.
            sql += "[DefaultValue] = False"
            Dim sqlCmd As New OleDbCommand(sql, SqlConnection)

            sqlCmd.ExecuteNonQuery()

            Return True
        Catch oExcept As OleDbException
            ErrorMessage = oExcept.Message
            Return False
        End Try
    End Function
    Public Function GetDefaultID() As Guid
        Try
            OpenConnection()
            Dim Dvw As DataView

            Dim sqlCmd As New OleDbCommand
            ' Open connection.
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text

            Dim sql As String
            ' -1 is how Access stores True. If several rows are marked, the first one returned
            ' wins. Both no match and an exception give Guid.Empty, which is the Guid default.
            sql = "Select GroupID From Groups Where DefaultValue = -1 "

            sqlCmd = New OleDbCommand(sql, SqlConnection)

            Dim Adapter As New OleDbDataAdapter(sqlCmd)
            Dim Ds As New DataSet
            Dim Table As DataTable
            Adapter.Fill(Ds)

            If Ds.Tables.Count > 0 Then
                Table = (Ds.Tables(0))
                Dvw = Table.DefaultView
                If Dvw.Count > 0 Then
                    Return Dvw(0)("GroupID")
                Else
                    Return System.Guid.Empty
                End If
            End If
        Catch
        End Try
    End Function
    Public Function ExistsGroupName(ByVal GroupName As String) As Boolean
        Try
            OpenConnection()

            Dim sqlCmd As New OleDbCommand
            ' Open connection.
            sqlCmd.Connection = SqlConnection
            sqlCmd.CommandType = CommandType.Text

            Dim sql As String
            sql = "Select [GroupName] From Groups "
            sql += "where GroupName = @GroupName"
            sqlCmd = New OleDbCommand(sql, SqlConnection)
            sqlCmd.Parameters.Add(New OleDbParameter("GroupName", OleDbType.VarWChar))
            ' The parameter GroupName hides the property here, and Nothing is sent as "". The
            ' comparison is done by the database, so its case rules apply. An exception makes the
            ' function return False.
            sqlCmd.Parameters("GroupName").Value = If(GroupName, "")

            ' Fill the DataSet.
            Dim Adapter As New OleDbDataAdapter(sqlCmd)
            Dim Ds As New DataSet
            Adapter.Fill(Ds)

            If Ds.Tables(0).Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
        End Try
    End Function
    Public Function ImportDataView(Dvw As DataView)
        ' NoNewGuid makes AddNew keep each imported ID. The Finally block restores it even if a
        ' row throws part way through the import.
        NoNewGuid = True
        Try
        For I As Integer = 0 To Dvw.Count - 1
            GroupID = New Guid(Convert.ToString(Dvw(I)("GroupID")))
            ' Rows whose ID already exists are skipped and are not updated. When Fetch fails, it
            ' has already cleared the fields, so columns missing from the view get default values
            ' rather than values from the previous row.
            If Not Fetch(GroupID) Then
                If FieldExist("GroupID", Dvw) Then
                    If Not IsDBNull(Dvw(I)("GroupID")) Then
                        GroupID = New Guid(Convert.ToString(Dvw(I)("GroupID")))
                    End If
                End If
                If FieldExist("GroupName", Dvw) Then
                    If Not IsDBNull(Dvw(I)("GroupName")) Then
                        GroupName = Dvw(I)("GroupName")
                    End If
                End If
                If FieldExist("Description", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Description")) Then
                        Description = Dvw(I)("Description")
                    End If
                End If
                If FieldExist("Fixed", Dvw) Then
                    If Not IsDBNull(Dvw(I)("Fixed")) Then
                        Fixed = Dvw(I)("Fixed")
                    End If
                End If
                If FieldExist("DefaultValue", Dvw) Then
                    If Not IsDBNull(Dvw(I)("DefaultValue")) Then
                        DefaultValue = Dvw(I)("DefaultValue")
                    End If
                End If
                ' The result of AddNew is ignored. A row that fails validation or insertion is
                ' skipped, and the loop moves on to the next row.
                AddNew()
            End If
        Next
        Finally
        NoNewGuid = False
        End Try
    End Function

    Public Function FieldExist(ByVal Name As String, ByVal dvw As DataView) As Boolean
        For i As Integer = 0 To dvw.Table.Columns.Count - 1
            ' The column name is matched without regard to case, so "groupname" finds a column
            ' named GroupName.
            If Name.ToUpper = dvw.Table.Columns(i).ColumnName.ToUpper Then Return True
        Next
        Return False
    End Function
End Class

#Region "Revision 			Column			 Control			 ControlTypeID		 DataType			 Tablename			 Ignore"
' 1			GroupID			 txtGroupID			 base.TextBoxNumber				 Guid				 Groups
' 1			GroupName			 txtGroupName			 base.TextBoxText				 VarChar				 Groups
' 1			Description			 txtDescription			 base.TextBoxText				 VarChar				 Groups
' 1			Fixed			 txtFixed			 base.CheckBoxBoolean				 Boolean				 Groups
' 1			DefaultValue			 txtDefaultValue			 base.CheckBoxBoolean				 Boolean				 Groups
#End Region
#Region "Revision 			Table			 Description"
#End Region
