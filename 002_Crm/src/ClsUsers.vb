Imports System.Data.OleDb

''' <summary>
''' One Users row: a user of the program, member of one user group (UserGroups), with his logon,
''' password and the personal data the browser can fill into web forms. Methods that fail return
''' False with ErrorMessage set.
''' </summary>
Public Class ClsUsers
    Public ErrorMessage As String
    ''' <summary>
    ''' The last list read by GetListUsers, with whatever Criteria it used; DvwUsers returns it and
    ''' ResetList replaces it.
    ''' </summary>
    Private GlDataView As DataView
    Public Property UserID As Guid
    ''' <summary>
    ''' Guid.Empty when the column is Null.
    ''' </summary>
    Public Property UserGroupID As Guid
    Public Property Name As String = ""
    Public Property FirstName As String = ""
    Public Property Logon As String = ""
    Public Property PassWord As String = ""
    Public Property Email As String = ""
    Public Property SecondEmail As String = ""
    Public Property Street As String = ""
    Public Property Zip As String = ""
    Public Property City As String = ""
    Public Property State As String = ""
    Public Property Country As String = ""
    Public Property MobilePhone As String = ""
    Public Property PhoneWork As String = ""
    Public Property PhoneHome As String = ""
    Public Property Fax As String = ""
    Public Property WebsiteProf As String = ""
    Public Property WebsiteHome As String = ""
    Public Property CompanyName As String = ""
    Public Property JobTitle As String = ""
    Public Property Free1 As String = ""
    Public Property Free2 As String = ""
    Public Property Free3 As String = ""
    Public Property Free4 As String = ""
    Public Property Free5 As String = ""

    ''' <summary>
    ''' The users with the name of their group (UserGroupsGroupName). Criteria is SQL text appended
    ''' after " Where "; columns that both tables hold are written Users.X.
    ''' </summary>
    Public Function GetListUsers(Optional ByVal Criteria As String = "") As DataView
        ' The left join keeps users without a group, or whose group is missing from UserGroups;
        ' for them UserGroupsGroupName is Null. The alias gives the group name a fixed column name
        ' beside Users.*.
        Dim Sql As String = "Select Users.*, UserGroups.GroupName as UserGroupsGroupName From Users left join UserGroups on Users.UserGroupID = UserGroups.UserGroupID"
        ' An empty Criteria adds no Where clause and lists every user.
        If Criteria <> "" Then Sql &= " Where " & Criteria
        GlDataView = ClsGlobal.Query(Sql)
        Return GlDataView
    End Function

    ''' <summary>
    ''' The last list read, loaded on the first use; ResetList reads it again.
    ''' </summary>
    Public ReadOnly Property DvwUsers As DataView
        Get
            ' Only the first read happens here; later calls return the cached view until
            ' GetListUsers or ResetList runs.
            If GlDataView Is Nothing Then GetListUsers()
            Return GlDataView
        End Get
    End Property

    Public Sub ResetList()
        ' Reads again with no Criteria, so any filter of the previous call is dropped.
        GetListUsers()
    End Sub

    Private Function Parameters() As OleDbParameter()
        ' OleDb binds by position, so this order, with UserID last, must be the same for the
        ' statement InsertSql or UpdateSql builds and for the values Execute binds; each comes
        ' from a separate call that reads the current properties.
        Return {Parameter("UserGroupID", OleDbType.Guid, UserGroupID),
                Parameter("Name", OleDbType.VarWChar, Name),
                Parameter("FirstName", OleDbType.VarWChar, FirstName),
                Parameter("Logon", OleDbType.VarWChar, Logon),
                Parameter("PassWord", OleDbType.VarWChar, PassWord),
                Parameter("Email", OleDbType.VarWChar, Email),
                Parameter("SecondEmail", OleDbType.VarWChar, SecondEmail),
                Parameter("Street", OleDbType.VarWChar, Street),
                Parameter("Zip", OleDbType.VarWChar, Zip),
                Parameter("City", OleDbType.VarWChar, City),
                Parameter("State", OleDbType.VarWChar, State),
                Parameter("Country", OleDbType.VarWChar, Country),
                Parameter("MobilePhone", OleDbType.VarWChar, MobilePhone),
                Parameter("PhoneWork", OleDbType.VarWChar, PhoneWork),
                Parameter("PhoneHome", OleDbType.VarWChar, PhoneHome),
                Parameter("Fax", OleDbType.VarWChar, Fax),
                Parameter("WebsiteProf", OleDbType.VarWChar, WebsiteProf),
                Parameter("WebsiteHome", OleDbType.VarWChar, WebsiteHome),
                Parameter("CompanyName", OleDbType.VarWChar, CompanyName),
                Parameter("JobTitle", OleDbType.VarWChar, JobTitle),
                Parameter("Free1", OleDbType.VarWChar, Free1),
                Parameter("Free2", OleDbType.VarWChar, Free2),
                Parameter("Free3", OleDbType.VarWChar, Free3),
                Parameter("Free4", OleDbType.VarWChar, Free4),
                Parameter("Free5", OleDbType.VarWChar, Free5),
                Parameter("UserID", OleDbType.Guid, UserID)}
    End Function

    ''' <summary>
    ''' Fetch does not call Clear, so when no row is found every property keeps its earlier value.
    ''' </summary>
    Public Function Fetch(ByVal UserID As Guid) As Boolean
        Dim Row = FetchRow("Users", Parameter("UserID", OleDbType.Guid, UserID), ErrorMessage)
        If Row Is Nothing Then Return False
        Me.UserID = UserID
        UserGroupID = Row.Field(Of Guid?)("UserGroupID").GetValueOrDefault
        ' Null text columns become "" through ToString.
        Name = Row("Name").ToString
        FirstName = Row("FirstName").ToString
        Logon = Row("Logon").ToString
        PassWord = Row("PassWord").ToString
        Email = Row("Email").ToString
        SecondEmail = Row("SecondEmail").ToString
        Street = Row("Street").ToString
        Zip = Row("Zip").ToString
        City = Row("City").ToString
        State = Row("State").ToString
        Country = Row("Country").ToString
        MobilePhone = Row("MobilePhone").ToString
        PhoneWork = Row("PhoneWork").ToString
        PhoneHome = Row("PhoneHome").ToString
        Fax = Row("Fax").ToString
        WebsiteProf = Row("WebsiteProf").ToString
        WebsiteHome = Row("WebsiteHome").ToString
        CompanyName = Row("CompanyName").ToString
        JobTitle = Row("JobTitle").ToString
        Free1 = Row("Free1").ToString
        Free2 = Row("Free2").ToString
        Free3 = Row("Free3").ToString
        Free4 = Row("Free4").ToString
        Free5 = Row("Free5").ToString
        Return True
    End Function

    Public Function AddNew() As Boolean
        ' Set before the parameters are built so the row is stored under it; a failed insert
        ' leaves this unsaved key in UserID.
        UserID = Guid.NewGuid
        Return Execute(InsertSql("Users", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Update() As Boolean
        Return Execute(UpdateSql("Users", Parameters()), ErrorMessage, Parameters())
    End Function

    Public Function Delete() As Boolean
        ' Removes only the row keyed by UserID; the properties keep their values afterwards, so a
        ' later AddNew would store them again under a new key.
        Return Execute("Delete From Users Where UserID = @UserID", ErrorMessage, Parameter("UserID", OleDbType.Guid, UserID))
    End Function

    ''' <summary>
    ''' True, with that user fetched, when a user has this logon (in any case) and this password.
    ''' </summary>
    Public Function CheckLogon(ByVal Logon As String, ByVal PassWord As String) As Boolean
        ' Every user with this logon is read, since nothing here makes a logon unique; the logon
        ' is bound as a parameter and how it matches is left to the database.
        Dim Found = ClsGlobal.Query("Select UserID, PassWord From Users Where Logon = @Logon", Parameter("Logon", OleDbType.VarWChar, Logon))
        For Each Row As DataRowView In Found
            ' The password is compared in code, and the first matching row wins: if two users
            ' share logon "sales" with passwords "x" and "y", password "y" skips the first row and
            ' fetches the second. The result is that of Fetch, so a row removed between the two
            ' reads gives False.
            If Row("PassWord").ToString = PassWord Then Return Fetch(CType(Row("UserID"), Guid))
        Next
        ' No such logon or no matching password gives False without touching ErrorMessage or the
        ' properties.
        Return False
    End Function

    Public Sub Clear()
        ' Resets the object to a new user, so AddNew after Clear stores no values left from an
        ' earlier row.
        UserID = Guid.Empty
        UserGroupID = Guid.Empty
        Name = ""
        FirstName = ""
        Logon = ""
        PassWord = ""
        Email = ""
        SecondEmail = ""
        Street = ""
        Zip = ""
        City = ""
        State = ""
        Country = ""
        MobilePhone = ""
        PhoneWork = ""
        PhoneHome = ""
        Fax = ""
        WebsiteProf = ""
        WebsiteHome = ""
        CompanyName = ""
        JobTitle = ""
        Free1 = ""
        Free2 = ""
        Free3 = ""
        Free4 = ""
        Free5 = ""
    End Sub
End Class
