''' <summary>
''' The list of the categories (ClsGroups), changed through ScrGroupsDetail.
''' </summary>
Public Class GridGroups
    Public Sub New()
        InitializeComponent()
        Describe(LstGroups, GetType(Crm.ClsGroups), "Groups", "GroupID", "GroupName", "GroupName", GetType(ScrGroupsDetail))
    End Sub

    Public Property Groups As Crm.ClsGroups
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsGroups)
            Record = value
        End Set
    End Property
End Class
