''' <summary>
''' The list of the forbidden sites (ClsForbidden), changed through ScrForbiddenDetail.
''' </summary>
Public Class GridForbidden
    Public Sub New()
        InitializeComponent()
        Describe(LstForbidden, GetType(Crm.ClsForbidden), "Forbidden", "ForBiddenID", "Name", "Name", GetType(ScrForbiddenDetail))
    End Sub

    Public Property Forbidden As Crm.ClsForbidden
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsForbidden)
            Record = value
        End Set
    End Property
End Class
