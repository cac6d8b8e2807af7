''' <summary>
''' The form of a user (ClsUsers), hosted by ScrUsersDetail.
''' </summary>
Public Class CtrlUsersDetail
    Public Property Users As Crm.ClsUsers

    Public Sub New()
        InitializeComponent()
        Describe("User", "UserID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Users
        End Get
    End Property

    Protected Overrides Sub PutLists()
        CmbUserGroupID.Init(New Crm.ClsUserGroups().DvwUserGroups, "GroupName", "UserGroupID", Users.UserGroupID)
        ' Only an administrator puts a user in another group, so no user makes himself one.
        CmbUserGroupID.IsEnabled = user.Administrator
    End Sub
End Class
