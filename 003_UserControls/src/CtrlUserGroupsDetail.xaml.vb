''' <summary>
''' The form of a user group and its rights (ClsUserGroups), hosted by ScrUserGroupsDetail.
''' </summary>
Public Class CtrlUserGroupsDetail
    Public Property UserGroups As Crm.ClsUserGroups

    Public Sub New()
        InitializeComponent()
        Describe("User group", "UserGroupID", TxtGroupName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return UserGroups
        End Get
    End Property
End Class
