''' <summary>
''' The form of a search site of a multiple search (ClsMultipleSearch_To_Search), hosted by ScrMultipleSearch_To_SearchDetail.
''' </summary>
Public Class CtrlMultipleSearch_To_SearchDetail
    Public Property MultipleSearch_To_Search As Crm.ClsMultipleSearch_To_Search

    Public Sub New()
        InitializeComponent()
        Describe("Search of a multiple search", "MultipleSearch_To_SearchID", TxtSequence)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return MultipleSearch_To_Search
        End Get
    End Property
End Class
