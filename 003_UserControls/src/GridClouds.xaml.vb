''' <summary>
''' The list of the cloud applications (ClsClouds), changed through ScrCloudsDetail.
''' </summary>
Public Class GridClouds
    Public Sub New()
        InitializeComponent()
        Describe(LstClouds, GetType(Crm.ClsClouds), "Clouds", "CloudID", "Name", "Sequence", GetType(ScrCloudsDetail))
    End Sub

    Public Property Clouds As Crm.ClsClouds
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsClouds)
            Record = value
        End Set
    End Property
End Class
