''' <summary>
''' The form of a search site of the multiple searches (ClsSearch), hosted by ScrSearchDetail.
''' </summary>
Public Class CtrlSearchDetail
    Public Property Search As Crm.ClsSearch

    Public Sub New()
        InitializeComponent()
        Describe("Search", "SearchID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Search
        End Get
    End Property
End Class
