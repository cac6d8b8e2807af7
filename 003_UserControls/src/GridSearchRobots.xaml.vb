''' <summary>
''' The list of the search sites (ClsSearchRobots), changed through ScrSearchRobotsDetail.
''' </summary>
Public Class GridSearchRobots
    Public Sub New()
        InitializeComponent()
        Describe(LstSearchRobots, GetType(Crm.ClsSearchRobots), "SearchRobots", "SearchRobotsID", "Name", "Sequence", GetType(ScrSearchRobotsDetail))
    End Sub

    Public Property SearchRobots As Crm.ClsSearchRobots
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsSearchRobots)
            Record = value
        End Set
    End Property
End Class
