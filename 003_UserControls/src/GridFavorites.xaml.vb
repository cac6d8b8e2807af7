''' <summary>
''' The list of the favorites (ClsFavorites), changed through ScrFavoritesDetail.
''' </summary>
Public Class GridFavorites
    Public Sub New()
        InitializeComponent()
        Describe(LstFavorites, GetType(Crm.ClsFavorites), "Favorites", "FavoriteID", "Name", "Sequence", GetType(ScrFavoritesDetail))
    End Sub

    Public Property Favorites As Crm.ClsFavorites
        Get
            Return Record
        End Get
        Set(ByVal value As Crm.ClsFavorites)
            Record = value
        End Set
    End Property
End Class
