''' <summary>
''' The form of a settings page (ClsPageSpecial), hosted by ScrPageSpecialDetail.
''' </summary>
Public Class CtrlPageSpecialDetail
    Public Property PageSpecial As Crm.ClsPageSpecial

    Public Sub New()
        InitializeComponent()
        Describe("Settings page", "PageSpecialID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return PageSpecial
        End Get
    End Property
End Class
