''' <summary>
''' The form of a multiple search (ClsMultipleSearch), hosted by ScrMultipleSearchDetail.
''' </summary>
Public Class CtrlMultipleSearchDetail
    Public Property MultipleSearch As Crm.ClsMultipleSearch

    Public Sub New()
        InitializeComponent()
        Describe("Multiple search", "MultipeSearchID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return MultipleSearch
        End Get
    End Property
End Class
