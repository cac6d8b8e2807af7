Imports System.Data.OleDb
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

    <Fact>
    Public Sub TheDatabaseNamedOnTheCommandLineOrANewCopyIsOpenedWithItsSettings()
        Dim Remembered = options.Database
        Dim Copy = IO.Path.Combine(IO.Path.GetTempPath(), "new-" & Guid.NewGuid.ToString("N") & ".alb")
        Try
            IO.File.Copy(IO.Path.Combine(AppContext.BaseDirectory, "new.alb"), Copy)
            options.Database = Copy
            OpenAsSetDatabase(options.Database)
            Assert.Equal(Copy, ClsGlobal.MSAccesFile)
            Assert.Equal(10, options.Version)
            Assert.Equal("Clouds", options.NameDatabase)
            Assert.Equal(250, options.PanelWidth)
            Assert.Equal("", options.LastUser)

            OpenAsSetDatabase(DatabaseFile)
            options.NameDatabase = "Family"
            OpenAsSetDatabase(Copy)
            Assert.Equal("Clouds", options.NameDatabase)
        Finally
            options.Database = Remembered
            ClsGlobal.CloseConnection()
            IO.File.Delete(Copy)
        End Try
    End Sub

    <Fact>
    Public Sub TheUpgradeStatementsFailHarmlesslyOnceTheColumnsExist()
        For Each Statement In {" ALTER TABLE Search  ADD COLUMN Checked Bit ", " ALTER TABLE PsWds  ADD COLUMN Hint TEXT(100) ", " ALTER TABLE History  ADD COLUMN NameUrl TEXT(100) ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN Version Number ", "ALTER TABLE ScreenSettings  ADD COLUMN AlbatrossWebsite Bit ", "ALTER TABLE ScreenSettings  ADD COLUMN Code TEXT(10) ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN CodeText TEXT(30) ", "ALTER TABLE ScreenSettings  ADD COLUMN FTPAddress TEXT(150) ", "ALTER TABLE ScreenSettings  ADD COLUMN logon TEXT(50) ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN Pswd TEXT(50) ", "ALTER TABLE ScreenSettings  ADD COLUMN DatabaseGuid TEXT(40) ", "ALTER TABLE ScreenSettings  ADD COLUMN ViewWebCloud Number ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN ViewContacts  Number ", "ALTER TABLE favorites  ADD COLUMN ExcludeCloudWeb Bit ", "ALTER TABLE ScreenSettings  ADD COLUMN PhoneExe TEXT(150) ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN PhoneCommand TEXT(50) ", "ALTER TABLE ScreenSettings  ADD COLUMN MapDocuments TEXT(150) ", "ALTER TABLE ScreenSettings  ADD COLUMN CheckCloudWebsite Bit ",
                               "ALTER TABLE ScreenSettings  ADD COLUMN StartPage TEXT(150) ", "ALTER TABLE Contacts  ADD COLUMN ExcludeCloudWebsite Bit ", "ALTER TABLE ContactDetail  ADD COLUMN ExcludeCloudWebsite Bit ",
                               "ALTER TABLE ContactDetail  ADD COLUMN ImageUrl TEXT(250) "}
            Assert.Throws(Of OleDbException)(Sub() ClsGlobal.QueryNoView(Statement))
        Next
        options.setCon(ClsGlobal.GetConnectionString)
        options.init()
        Assert.Equal(10, options.Version)
        Assert.Equal(1, ClsGlobal.Query("Select * From ScreenSettings").Count)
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
        Assert.True(Users.Fetch(CType(Members.Item(0).Item("UserId"), Guid)))
        Assert.Equal(AdminUserID, Users.UserID)
        Assert.Equal("", Users.PassWord)
        Dim Rights As New ClsUserGroups
        Assert.True(Rights.Fetch(Users.UserGroupID))
        Assert.True(Rights.Administrator)
    End Sub
End Class
