Imports Crm

''' <summary>
''' The steps of the program's start that sit outside the main window, as setDatabase takes them.
''' </summary>
Public Class StartTests
    Inherits DatabaseTest

    ''' <summary>
    ''' setDatabase: the layer is pointed at options.Database, the settings row is read from it.
    ''' </summary>
    Private Shared Sub OpenAsSetDatabase(ByVal File As String)
        ClsGlobal.CloseConnection()
        ClsGlobal.MSAccesFile = File
        options.setCon(ClsGlobal.GetConnectionString)
        options.init()
    End Sub

    ''' <summary>
    ''' A database from before the upgrade: its settings row lacks the columns correctionDatabase
    ''' adds. The settings read before the upgrade still work, and the upgrade writes Version.
    ''' </summary>
    <Fact>
    Public Sub AnOlderDatabaseIsUpgradedWhenItOpens()
        ClsGlobal.QueryNoView("ALTER TABLE ScreenSettings DROP COLUMN Version")
        ClsGlobal.QueryNoView("ALTER TABLE ScreenSettings DROP COLUMN FTPAddress")
        OpenAsSetDatabase(DatabaseFile)
        Assert.Equal(0, options.Version)
        Assert.Equal("", options.FTPAddress)

        ClsGlobal.QueryNoView("ALTER TABLE ScreenSettings  ADD COLUMN Version Number ")
        ClsGlobal.QueryNoView("ALTER TABLE ScreenSettings  ADD COLUMN FTPAddress TEXT(150) ")
        options.Version = 10
        OpenAsSetDatabase(DatabaseFile)
        Assert.Equal(10, options.Version)
    End Sub

    <Fact>
    Public Sub TheFirstAdministratorGroupAndItsUserAreFound()
        Dim Other As New ClsUserGroups With {.GroupName = "Guests"}
        Other.AddNew()
        Dim Guest As New ClsUsers With {.UserGroupID = Other.UserGroupID, .Name = "Guest", .Logon = "guest", .PassWord = "x"}
        Guest.AddNew()

        Dim Groups = New ClsUserGroups().GetListUserGroups("Administrator = True")
        Assert.Equal(1, Groups.Count)
        Dim Users As New ClsUsers
        Dim Members = Users.GetListUsers("Users.UserGroupID = '" & Groups.Item(0).Item("UserGroupId").ToString & "'")
        Assert.Equal(1, Members.Count)
        Assert.Equal("Administrators", Members.Item(0).Item("UserGroupsGroupName"))
        Assert.True(Users.Fetch(CType(Members.Item(0).Item("UserId"), Guid)))
        Assert.Equal(AdminUserID, Users.UserID)
        Assert.Equal("", Users.PassWord)
        Dim Rights As New ClsUserGroups
        Assert.True(Rights.Fetch(Users.UserGroupID))
        Assert.True(Rights.Administrator)
    End Sub
End Class
