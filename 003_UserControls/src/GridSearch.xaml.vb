''' <summary>
''' The list of the search sites of the multiple searches (ClsSearch), changed through ScrSearchDetail.
''' </summary>
Public Class GridSearch
    Public Sub New()
        InitializeComponent()
        Describe(LstSearch, GetType(Crm.ClsSearch), "Search", "SearchID", "Name", "Name", GetType(ScrSearchDetail))
    End Sub

    Public Property Search As Crm.ClsSearch
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsSearch)
            Record = value
        End Set
    End Property

    Public ReadOnly Property DvwSearch As DataView
        Get
            Return View
        End Get
    End Property
End Class
