' Lets the user pick one contact detail from an embedded list and returns its ID to the caller.
' The list is loaded in the constructor with one of its elements collapsed. OK, Enter and a list
' item click share OkClick, which only accepts a selection. Cancel and Escape share CancelClick,
' and both paths just hide the window.
Imports Crm
Imports System.Windows
Imports System.Windows.Input
Imports ValteTo

Partial Public Class ScrContactDetailSelection

    Public Property ReturnOk As Boolean

    Private _ContactDetailID As Guid = Nothing
    Public Property ContactDetailID() As Guid
        Get
            Return _ContactDetailID
        End Get
        Set(ByVal value As Guid)
            _ContactDetailID = value
        End Set
    End Property
    Public Sub New()

        ' Llamada necesaria por el diseñador.
        InitializeComponent()
        ContactDetail.Load()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ContactDetail.Rmatagrid.Visibility = Visibility.Collapsed
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' If nothing is selected, the window stays open and ContactDetailID keeps its old value.
        If ContactDetail.IsItemSelected Then
            ContactDetailID = ContactDetail.GetContactDetailID
            ReturnOk = True
            Hide()
        End If
    End Sub
    Public Sub Extrafilter(filter As String)
        ContactDetail.ExtraFilter = filter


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
    Private Sub ContactDetail_ClickItem(ContactDetailID As Guid) Handles ContactDetail.ClickItem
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
