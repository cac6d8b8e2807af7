''' <summary>
''' The list of the favorite groups (ClsMultipleLink), changed through ScrMultipleLinkDetail.
''' </summary>
Public Class GridMultipleLink
    Public Sub New()
        InitializeComponent()
        Describe(LstMultipleLink, GetType(Crm.ClsMultipleLink), "MultipleLink", "MutipleLinkID", "Name", "Sequence", GetType(ScrMultipleLinkDetail))
    End Sub

    Public Property MultipleLink As Crm.ClsMultipleLink
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsMultipleLink)
            Record = value
        End Set
    End Property
End Class
