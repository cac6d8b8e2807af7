' Shows the Favorites list in a window so the user can pick one entry, then reports the choice
' through ReturnOk and FavoriteID after the window hides. The OK button, the Enter key and a click
' on a list item all go through OkClick. The Cancel button and Escape go through CancelClick.
' Because the window is hidden and not closed, the caller reads both properties afterwards.
Imports System.Windows.Input
Imports NorviTia

Public Class ScrFavoritesSelection
    Private _ReturnOk As Boolean
    Private _FavoriteID As New Guid()

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' With no item selected nothing changes and the window stays open, so ReturnOk and FavoriteID
    ''' keep whatever values they had before.
    ''' </summary>
    Public Sub OkClick()
        If Favorites.IsItemSelected() Then
            FavoriteID = Favorites.GetFavoriteID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal value As Guid)
            _FavoriteID = value
        End Set
    End Property

    Public Sub Extrafilter(ByVal filter As String)
        Favorites.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The ID carried by the event is ignored; OkClick reads the selection from the list again.
    ''' </summary>
    Private Sub Favorites_ClickItem(ByVal FavoriteID As System.Guid) Handles Favorites.ClickItem
        OkClick()
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The list loads during construction, so it is filled before any caller can call
        ' Extrafilter. The named parts of the control are then collapsed, which removes them from
        ' layout entirely.
        Favorites.Load()
        Favorites.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        Favorites.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        Favorites.RmICOatagrid.Visibility = Windows.Visibility.Collapsed
        Favorites.SepTRHide.Visibility = Windows.Visibility.Collapsed
        Favorites.RmTRHid.Visibility = Windows.Visibility.Collapsed
        Favorites.SepHide.Visibility = Windows.Visibility.Collapsed
        Favorites.RmHid.Visibility = Windows.Visibility.Collapsed
        Favorites.SepICOHide.Visibility = Windows.Visibility.Collapsed
        Favorites.RmICOHid.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
