''' <summary>
''' The form of a member of a favorite group (ClsMultipleLink_To_Link), hosted by ScrMultipleLink_To_LinkDetail.
''' </summary>
Public Class CtrlMultipleLink_To_LinkDetail
    Public Property MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link

    Public Sub New()
        InitializeComponent()
        Describe("Group member", "MultipleToLinkID", TxtSequence)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return MultipleLink_To_Link
        End Get
    End Property

    Protected Overrides Sub PutLists()
        CmbTypeLinkId.Init(New Crm.ClsTypeLink().DvwTypeLink, "TypeLinkName", "TypeLinkId", CStr(MultipleLink_To_Link.TypeLinkId))
    End Sub
End Class
