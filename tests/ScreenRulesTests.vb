Imports Crm
Imports UserControls

''' <summary>
''' The rules of the detail and grid screens that run without a window.
''' </summary>
Public Class ScreenRulesTests
    Inherits DatabaseTest

    <Fact>
    Public Sub LogonChecksTheLogonAndThePasswordOfAUser()
        Dim u As New ClsUsers With {.UserGroupID = AdminGroupID, .Name = "Smith", .Logon = "ann", .PassWord = "Secret"}
        u.AddNew()
        Dim check As New ClsUsers
        Assert.True(check.CheckLogon("ANN", "Secret"))
        Assert.Equal(u.UserID, check.UserID)
        Assert.False(New ClsUsers().CheckLogon("ann", "secret"))
        Assert.False(New ClsUsers().CheckLogon("bob", "Secret"))
        Dim admin As New ClsUsers
        Assert.True(admin.CheckLogon("admin", ""))
        Assert.Equal(AdminUserID, admin.UserID)
    End Sub

    <Fact>
    Public Sub DefaultValuesOfANewRecordAreSetByPropertyName()
        Dim group = Guid.NewGuid
        Dim f As New ClsFavorites With {.Name = "old"}
        f.Clear()
        Correction(f, New Hashtable From {{"Name", "Paper"}, {"GroupID", group.ToString}, {"UserID", AdminUserID}, {"PrivateItem", True}, {"Sequence", "4"}, {"DataGridSearch", "x"}})
        Assert.Equal("Paper", f.Name)
        Assert.Equal(group, f.GroupID)
        Assert.Equal(AdminUserID, f.UserID)
        Assert.True(f.PrivateItem)
        Assert.Equal(4L, f.Sequence)
    End Sub

    <Fact>
    Public Sub AGroupsRightToAnItemShowsItToItsUsersUntilItIsWithdrawn()
        Dim kids As New ClsUserGroups With {.GroupName = "Kids"}
        kids.AddNew()
        Dim m As New ClsMap With {.Name = "Games", .UserID = AdminUserID}
        m.AddNew()
        Dim site As New ClsForbidden With {.Name = "Casino", .Url = "casino.example"}
        site.AddNew()

        Dim rights = GetRights(kids.UserGroupID)
        Assert.Equal({"Games", "Casino"}, rights.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))))
        Assert.All(rights.Cast(Of DataRowView), Sub(r) Assert.False(CBool(r("Granted"))))

        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, True)
        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, True)
        SetRight(kids.UserGroupID, GroupRights.ForbiddenSite, site.ForBiddenID, True)
        Assert.Equal(1, New ClsGroupToMap().GetListGroupToMap("UserGroupID = {guid {" & kids.UserGroupID.ToString & "}}").Count)
        Assert.True(CBool(GetRights(kids.UserGroupID)(0)("Granted")))
        Assert.Equal(1, New ClsGroupToForbidden().GetListGroupToForbidden("UserGroupID = {guid {" & kids.UserGroupID.ToString & "}}").Count)

        LogOn(Guid.NewGuid, kids.UserGroupID, False)
        Assert.Equal(1, New ClsMap().GetListMap("").Count)
        LogOn(AdminUserID, AdminGroupID, True)
        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, False)
        Assert.False(HasRight(kids.UserGroupID, TypeControl.Map, m.MapID))
        LogOn(Guid.NewGuid, kids.UserGroupID, False)
        Assert.Equal(0, New ClsMap().GetListMap("").Count)
    End Sub
End Class
