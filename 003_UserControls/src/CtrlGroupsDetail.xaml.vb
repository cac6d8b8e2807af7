''' <summary>
''' The form of a category (ClsGroups), hosted by ScrGroupsDetail.
''' </summary>
Public Class CtrlGroupsDetail
    Public Property Groups As Crm.ClsGroups

    Public Sub New()
        InitializeComponent()
        Describe("Category", "GroupID", TxtGroupName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Groups
        End Get
    End Property

    ''' <summary>
    ''' The category marked default is the only default one.
    ''' </summary>
    Protected Overrides Sub BeforeSave()
        If Groups.DefaultValue Then Groups.PutDefaultOff()
    End Sub
End Class
