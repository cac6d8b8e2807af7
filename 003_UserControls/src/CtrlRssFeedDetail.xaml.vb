''' <summary>
''' The form of a news feed (ClsRssFeed), hosted by ScrRssFeedDetail.
''' </summary>
Public Class CtrlRssFeedDetail
    Public Property RssFeed As Crm.ClsRssFeed

    Public Sub New()
        InitializeComponent()
        Describe("News feed", "RssFeedID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return RssFeed
        End Get
    End Property
End Class
