''' <summary>
''' The form of a favorite group (ClsMultipleLink), hosted by ScrMultipleLinkDetail.
''' </summary>
Public Class CtrlMultipleLinkDetail
    Public Property MultipleLink As Crm.ClsMultipleLink

    Public Sub New()
        InitializeComponent()
        Describe("Favorite group", "MutipleLinkID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return MultipleLink
        End Get
    End Property
End Class
