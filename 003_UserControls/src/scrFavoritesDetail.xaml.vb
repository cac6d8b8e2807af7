' Wraps the embedded FavoritesDetail editor in a window and turns its outcome into values a caller
' can read once the window is hidden. The caller assigns Favorites, and DefaulValues when adding,
' then calls StatusUpdate or StatusAddNew, which hand these to the editor and ask it to show a
' record. If the editor raises HideScreenOk, its ID is stored in FavoriteID and Tag becomes "OK".
' The editor's cancel event and the Escape key set Tag to "CANCEL". The window hides rather than
' closes, so Tag and FavoriteID stay readable.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports NorviTia.EventArgs

Public Class ScrFavoritesDetail

#Region "Property Events"
    Event HideScreenOk()
    Event HideScreenCancel()
#End Region

#Region "Form"
    Public DefaulValues As New Hashtable
    Private _Favorites As Crm.ClsFavorites
    Private status As Mode
    Public Property Favorites() As Crm.ClsFavorites
        Get
            Return _Favorites
        End Get
        Set(ByVal value As Crm.ClsFavorites)
            _Favorites = value
        End Set
    End Property
    ''' <summary>
    ''' Favorites is copied into the editor at call time, so it must be assigned before this call.
    ''' Assigning it later does not reach the editor.
    ''' </summary>
    Public Sub StatusUpdate(ByVal FavoriteID As Guid)
        FavoritesDetail.Favorites = Favorites
        FavoritesDetail.ShowForUpdate(FavoriteID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        FavoritesDetail.Favorites = Favorites
        FavoritesDetail.DefaulValues = DefaulValues
        FavoritesDetail.ShowForAddNew()
    End Sub
    Private _FavoriteID As Guid = New Guid()
    Public Property FavoriteID() As Guid
        Get
            Return _FavoriteID
        End Get
        Set(ByVal value As Guid)
            _FavoriteID = value
        End Set
    End Property
    ''' <summary>
    ''' FavoriteID keeps its earlier value unless this handler runs, so a caller should check Tag
    ''' for "OK" before using it.
    ''' </summary>
    Private Sub FavoritesDetail_HideScreenOk(ByVal FavoriteID As System.Guid) Handles FavoritesDetail.HideScreenOk
        _FavoriteID = FavoriteID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub FavoritesDetail_HideScreenCancel() Handles FavoritesDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Hidden, unlike Collapsed, keeps the button's layout space, so neighbouring
                ' buttons do not move.
                FavoritesDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                FavoritesDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The window size follows the editor. For example, an editor 600 wide and 400 high gives a
        ' window of 615 by 430.
        Me.Width = FavoritesDetail.Width + 15
        Me.Height = FavoritesDetail.Height + 30
    End Sub
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
#End Region

End Class
