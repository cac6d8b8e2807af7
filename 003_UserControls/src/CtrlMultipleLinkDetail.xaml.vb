''' <summary>
''' The form of a favorite group (ClsMultipleLink), hosted by ScrMultipleLinkDetail.
''' </summary>
Public Class CtrlMultipleLinkDetail
    Public Property MultipleLink As Crm.ClsMultipleLink

    Public Sub New()
        InitializeComponent()
        Describe("Favorite group", "MutipleLinkID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return MultipleLink
        End Get
    End Property

    ''' <summary>
    ''' The favorite group marked default is the only default one.
    ''' </summary>
    Protected Overrides Sub BeforeSave()
        If MultipleLink.DefaultValue Then MultipleLink.PutDefaultOff()
    End Sub
End Class
