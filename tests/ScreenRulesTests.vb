Imports Crm
Imports UserControls

''' <summary>
''' The rules of the detail and grid screens that run without a window.
''' </summary>
Public Class ScreenRulesTests
    Inherits DatabaseTest

    ''' <summary>
    ''' CheckLogon ignores case in the logon but not in the password: "ANN" finds the user added as
    ''' "ann", while "secret" fails against "Secret". On a match it loads that user's UserID into
    ''' the object it was called on.
    ''' </summary>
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
        ' The template's administrator logs on as "admin" with an empty password.
        Assert.True(admin.CheckLogon("admin", ""))
        Assert.Equal(AdminUserID, admin.UserID)
    End Sub

    ''' <summary>
    ''' A new item of a detail form (CtrlDetail.ShowForAddNew) is the logged-on user's: a restricted
    ''' user finds what he added in his lists, another user of his group doesn't. A default that
    ''' names the user (a password added for the chosen user) goes before.
    ''' </summary>
    <Fact>
    Public Sub WhatARestrictedUserAddsIsHis()
        ' A group that may add private links, so its users' items can be kept to themselves.
        Dim kids As New ClsUserGroups With {.GroupName = "Kids", .UserCanAddPrivateLinks = True}
        kids.AddNew()
        Dim ann = Guid.NewGuid
        LogOn(ann, kids.UserGroupID, False)
        ' LogOn sets only the IDs and the two flags, so the group's right is copied to the user
        ' here.
        user.PrivateItem = kids.UserCanAddPrivateLinks
        Dim c As New ClsClouds
        ' The hashtable passes default field values to NewRecord. The new cloud falls into the
        ' default group, so only Name and Url remain to be set.
        NewRecord(c, New Hashtable From {{"GroupID", New ClsGroups().GetDefaultID}})
        c.Name = "Mail"
        c.Url = "http://mail.example"
        Assert.True(c.AddNew(), c.ErrorMessage)
        Assert.Equal({"Mail"}, New ClsClouds().GetListClouds("").Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))))
        Dim p As New ClsPsWds
        ' The default UserID of the administrator wins over the logged-on ann.
        NewRecord(p, New Hashtable From {{"UserID", AdminUserID}})
        Assert.Equal(AdminUserID, p.UserID)

        ' A new user ID in the same group sees nothing of what ann added.
        LogOn(Guid.NewGuid, kids.UserGroupID, False)
        Assert.Equal(0, New ClsClouds().GetListClouds("").Count)
    End Sub

    <Fact>
    Public Sub AGroupsRightToAnItemShowsItToItsUsersUntilItIsWithdrawn()
        Dim kids As New ClsUserGroups With {.GroupName = "Kids"}
        kids.AddNew()
        Dim m As New ClsMap With {.Name = "Games", .UserID = AdminUserID}
        m.AddNew()
        Dim site As New ClsForbidden With {.Name = "Casino", .Url = "casino.example"}
        site.AddNew()

        ' GetRights lists the maps and then the forbidden sites. Each row carries a Granted flag,
        ' and none is set while the group has no rights.
        Dim rights = GetRights(kids.UserGroupID)
        Assert.Equal({"Games", "Casino"}, rights.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))))
        Assert.All(rights.Cast(Of DataRowView), Sub(r) Assert.False(CBool(r("Granted"))))

        ' Granting the same map twice must still leave one GroupToMap row. The filter below uses
        ' the Access {guid {...}} literal.
        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, True)
        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, True)
        SetRight(kids.UserGroupID, GroupRights.ForbiddenSite, site.ForBiddenID, True)
        Assert.Equal(1, New ClsGroupToMap().GetListGroupToMap("UserGroupID = {guid {" & kids.UserGroupID.ToString & "}}").Count)
        ' Row 0 is the map "Games", now granted.
        Assert.True(CBool(GetRights(kids.UserGroupID)(0)("Granted")))
        Assert.Equal(1, New ClsGroupToForbidden().GetListGroupToForbidden("UserGroupID = {guid {" & kids.UserGroupID.ToString & "}}").Count)

        LogOn(Guid.NewGuid, kids.UserGroupID, False)
        Assert.Equal(1, New ClsMap().GetListMap("").Count)
        LogOn(AdminUserID, AdminGroupID, True)
        ' Withdrawing the right removes it, and a member of the group again sees no maps.
        SetRight(kids.UserGroupID, TypeControl.Map, m.MapID, False)
        Assert.False(HasRight(kids.UserGroupID, TypeControl.Map, m.MapID))
        LogOn(Guid.NewGuid, kids.UserGroupID, False)
        Assert.Equal(0, New ClsMap().GetListMap("").Count)
    End Sub
End Class
