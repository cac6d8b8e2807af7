''' <summary>
''' The list of the contacts (ClsContacts), changed through ScrContactsDetail.
''' </summary>
Public Class GridContacts
    Public Sub New()
        InitializeComponent()
        Describe(LstContacts, GetType(Crm.ClsContacts), "Contacts", "ContactID", "Name", "Name", GetType(ScrContactsDetail))
    End Sub

    Public Property Contacts As Crm.ClsContacts
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsContacts)
            Record = value
        End Set
    End Property
End Class
