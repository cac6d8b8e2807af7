' Lets the user pick one cloud from an embedded list and hands its ID back to the caller. The
' constructor loads the list and collapses nine of its elements. The OK button, the Enter key and
' a click on a list item all go through OkClick, while the Cancel button and Escape go through
' CancelClick. Both hide the window rather than close it, so the caller reads ReturnOk and CloudID
' from the same instance afterwards.
Imports Crm
Imports System.Windows
Imports System.Windows.Input
Imports ValteTo

Partial Public Class ScrCloudsSelection

    ''' <summary>
    ''' Starts False. Only OkClick sets it True, and CancelClick sets it back to False.
    ''' </summary>
    Public Property ReturnOk As Boolean

    Private _CloudID As Guid = Nothing
    Public Property CloudID() As Guid
        Get
            Return _CloudID
        End Get
        Set(ByVal value As Guid)
            _CloudID = value
        End Set
    End Property
    Public Sub New()

        ' Llamada necesaria por el diseñador.
        InitializeComponent()
        Clouds.Load()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Clouds.Rmatagrid.Visibility = Visibility.Collapsed
        Clouds.RmTRatagrid.Visibility = Visibility.Collapsed
        Clouds.RmICOatagrid.Visibility = Visibility.Collapsed
        Clouds.SepTRHide.Visibility = Visibility.Collapsed
        Clouds.RmTRHid.Visibility = Visibility.Collapsed
        Clouds.SepHide.Visibility = Visibility.Collapsed
        Clouds.RmHid.Visibility = Visibility.Collapsed
        Clouds.SepICOHide.Visibility = Visibility.Collapsed
        Clouds.RmICOHid.Visibility = Visibility.Collapsed

    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' With no selection the window stays open and neither property changes.
        If Clouds.IsItemSelected Then
            CloudID = Clouds.GetCloudID
            ReturnOk = True
            Hide()
        End If
    End Sub
    Public Sub Extrafilter(filter As String)
        Clouds.ExtraFilter = filter


    End Sub
    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    ''' <summary>
    ''' The ID carried by the event is not used, because OkClick reads it again from the list.
    ''' </summary>
    Private Sub Clouds_ClickItem(CloudID As Guid) Handles Clouds.ClickItem
        OkClick()
    End Sub
    'Recibe los eventos de Keydown para todo el formularioy segun la tecla precinada dispara la funcion
    Private Sub msgboxxaml_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then

            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
End Class
