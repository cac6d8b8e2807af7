''' <summary>
''' The form of a folder (ClsMap), hosted by ScrMapDetail.
''' </summary>
Public Class CtrlMapDetail
    Public Property Map As Crm.ClsMap

    Public Sub New()
        InitializeComponent()
        Describe("Folder", "MapID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Map
        End Get
    End Property

    Protected Overrides Sub PutLists()
        CmbSpecialMapID.Init(New Crm.ClsMapSpecial().DvwMapSpecial, "NameSpecialMap", "MapSpecialID", CStr(Map.SpecialMapID))
    End Sub
End Class
