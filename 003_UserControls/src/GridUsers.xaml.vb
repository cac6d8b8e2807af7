''' <summary>
''' The list of the users (ClsUsers), changed through ScrUsersDetail.
''' </summary>
Public Class GridUsers
    Public Sub New()
        InitializeComponent()
        Describe(LstUsers, GetType(Crm.ClsUsers), "Users", "UserID", "Name", "Name", GetType(ScrUsersDetail))
    End Sub

    Public Property Users As Crm.ClsUsers
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsUsers)
            Record = value
        End Set
    End Property
End Class
