''' <summary>
''' The edit tab of the contacts, like MasterDetail_Users: the contacts above, added, changed and
''' deleted through ScrContactsDetail, and the links and addresses of the contact chosen there below.
''' </summary>
Public Class MasterDetail_Contacts
    Public Sub New()
        InitializeComponent()
        DataGridContacts.Contacts = New Crm.ClsContacts
        DataGridContacts.BindData()
        If Not DataGridContacts.SelectFirstRow() Then DataGridContacts_SelectionChanged(Guid.Empty)
    End Sub

    ''' <summary>
    ''' The details follow the chosen contact, and the new ones are his.
    ''' </summary>
    Private Sub DataGridContacts_SelectionChanged(ByVal ContactID As Guid) Handles DataGridContacts.SelectionChanged
        ContactDetails.ExtraFilter = "ContactID = '" & ContactID.ToString & "'"
        ContactDetails.DefaulValues("ContactID") = ContactID
        ContactDetails.Load()
    End Sub
End Class
