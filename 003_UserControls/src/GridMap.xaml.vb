''' <summary>
''' The list of the folders (ClsMap), changed through ScrMapDetail.
''' </summary>
Public Class GridMap
    Public Sub New()
        InitializeComponent()
        Describe(LstMap, GetType(Crm.ClsMap), "Map", "MapID", "Name", "Sequence", GetType(ScrMapDetail))
    End Sub

    Public Property Map As Crm.ClsMap
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsMap)
            Record = value
        End Set
    End Property
End Class
