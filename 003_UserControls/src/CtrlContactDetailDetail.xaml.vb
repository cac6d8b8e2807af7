''' <summary>
''' The form of a contact's link or address (ClsContactDetail), hosted by ScrContactDetailDetail.
''' </summary>
Public Class CtrlContactDetailDetail
    Public Property ContactDetail As Crm.ClsContactDetail

    Public Sub New()
        InitializeComponent()
        Describe("Contact detail", "ContactDetailID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return ContactDetail
        End Get
    End Property

    Protected Overrides Sub PutLists()
        CmbDetailType.Init(New Crm.ClsContactLinkType().DvwContactLinkType, "LinkType", "ContactLinkTypeID", CStr(ContactDetail.DetailType))
    End Sub
End Class
