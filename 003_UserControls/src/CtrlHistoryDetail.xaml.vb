''' <summary>
''' The form of a page of the history (ClsHistory), hosted by ScrHistoryDetail.
''' </summary>
Public Class CtrlHistoryDetail
    Public Property History As Crm.ClsHistory

    Public Sub New()
        InitializeComponent()
        Describe("History", "HistoryID", TxtNameUrl)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return History
        End Get
    End Property
End Class
