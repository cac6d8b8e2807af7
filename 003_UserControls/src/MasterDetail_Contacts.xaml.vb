''' <summary>
''' The edit tab of the contacts, like MasterDetail_Users: the contacts above and the links and
''' addresses of the contact chosen there below.
''' </summary>
Public Class MasterDetail_Contacts
    Public Sub New()
        InitializeComponent()
        Contacts.Load()
        ContactDetails.ExtraFilter = "ContactID = '" & Guid.Empty.ToString & "'"
        ContactDetails.Load()
    End Sub

    Private Sub Contacts_ClickItem(ByVal ContactID As Guid) Handles Contacts.ClickItem
        ContactDetails.ExtraFilter = "ContactID = '" & ContactID.ToString & "'"
        ContactDetails.Load()
    End Sub
End Class
