''' <summary>
''' The list of the members of the favorite groups (ClsMultipleLink_To_Link), changed through ScrMultipleLink_To_LinkDetail.
''' </summary>
Public Class GridMultipleLink_To_Link
    Public Sub New()
        InitializeComponent()
        Describe(LstMultipleLink_To_Link, GetType(Crm.ClsMultipleLink_To_Link), "MultipleLink_To_Link", "MultipleToLinkID", "Name", "Sequence", GetType(ScrMultipleLink_To_LinkDetail))
    End Sub

    Public Property MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsMultipleLink_To_Link)
            Record = value
        End Set
    End Property

    Public ReadOnly Property DvwMultipleLink_To_Link As DataView
        Get
            Return View
        End Get
    End Property
End Class
