''' <summary>
''' The form of a cloud application (ClsClouds), hosted by ScrCloudsDetail.
''' </summary>
Public Class CtrlCloudsDetail
    Public Property Clouds As Crm.ClsClouds

    Public Sub New()
        InitializeComponent()
        Describe("Cloud application", "CloudID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Clouds
        End Get
    End Property
End Class
