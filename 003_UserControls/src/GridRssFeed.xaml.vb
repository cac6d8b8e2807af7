''' <summary>
''' The list of the news feeds (ClsRssFeed), changed through ScrRssFeedDetail.
''' </summary>
Public Class GridRssFeed
    Public Sub New()
        InitializeComponent()
        Describe(LstRssFeed, GetType(Crm.ClsRssFeed), "RssFeed", "RssFeedID", "Name", "Sequence", GetType(ScrRssFeedDetail))
    End Sub

    Public Property RssFeed As Crm.ClsRssFeed
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsRssFeed)
            Record = value
        End Set
    End Property
End Class
