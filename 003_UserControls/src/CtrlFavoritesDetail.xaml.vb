''' <summary>
''' The form of a favorite link (ClsFavorites), hosted by scrFavoritesDetail.
''' </summary>
Public Class CtrlFavoritesDetail
    Public Property Favorites As Crm.ClsFavorites

    Public Sub New()
        InitializeComponent()
        Describe("Favorite", "FavoriteID", TxtName)
    End Sub

    Protected Overrides ReadOnly Property Record As Object
        Get
            Return Favorites
        End Get
    End Property
End Class
