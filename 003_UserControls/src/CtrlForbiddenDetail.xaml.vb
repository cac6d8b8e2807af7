''' <summary>
''' The form of a forbidden site (ClsForbidden), hosted by scrForbiddenDetail.
''' </summary>
Public Class CtrlForbiddenDetail
    Public Property Forbidden As Crm.ClsForbidden

    Public Sub New()
        InitializeComponent()
        Describe("Forbidden site", "ForBiddenID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Forbidden
        End Get
    End Property
End Class
