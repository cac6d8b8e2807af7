''' <summary>
''' The form of a search site (ClsSearchRobots), hosted by ScrSearchRobotsDetail.
''' </summary>
Public Class CtrlSearchRobotsDetail
    Public Property SearchRobots As Crm.ClsSearchRobots

    Public Sub New()
        InitializeComponent()
        Describe("Search site", "SearchRobotsID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return SearchRobots
        End Get
    End Property
End Class
