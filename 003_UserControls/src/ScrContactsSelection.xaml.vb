' Lets the user pick one contact from an embedded list and passes its ID back. Before use, the
' constructor loads the list and collapses nine of its elements. A choice is confirmed by the OK
' button, Enter or a click on an item, all through OkClick, while Cancel and Escape go through
' CancelClick. The window is hidden, not closed, so ReturnOk and ContactID stay readable on the
' instance.
Imports Crm
Imports System.Windows
Imports System.Windows.Input
Imports ValteTo

Partial Public Class ScrContactsSelection

    ''' <summary>
    ''' Check this before ContactID, because it is True only after an accepted selection.
    ''' </summary>
    Public Property ReturnOk As Boolean

    Private _ContactID As Guid = Nothing
    Public Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal value As Guid)
            _ContactID = value
        End Set
    End Property
    Public Sub New()

        ' Llamada necesaria por el diseñador.
        InitializeComponent()
        Contacts.Load()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Contacts.Rmatagrid.Visibility = Visibility.Collapsed
        Contacts.RmTRatagrid.Visibility = Visibility.Collapsed
        Contacts.RmICOatagrid.Visibility = Visibility.Collapsed
        Contacts.SepTRHide.Visibility = Visibility.Collapsed
        Contacts.RmTRHid.Visibility = Visibility.Collapsed
        Contacts.SepHide.Visibility = Visibility.Collapsed
        Contacts.RmHid.Visibility = Visibility.Collapsed
        Contacts.SepICOHide.Visibility = Visibility.Collapsed
        Contacts.RmICOHid.Visibility = Visibility.Collapsed

    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' A confirm without a selected row is ignored and the window stays open.
        If Contacts.IsItemSelected Then
            ContactID = Contacts.GetContactID
            ReturnOk = True
            Hide()
        End If
    End Sub
    Public Sub Extrafilter(filter As String)
        Contacts.ExtraFilter = filter


    End Sub
    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    Private Sub Contacts_ClickItem(ContactID As Guid) Handles Contacts.ClickItem
        OkClick()
    End Sub
    'Recibe los eventos de Keydown para todo el formularioy segun la tecla precinada dispara la funcion
    Private Sub msgboxxaml_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape and Enter are tested separately, so each key triggers exactly one action.
        If e.Key = Key.Escape Then

            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
End Class
