Imports Crm
Imports System.Windows
Imports System.Windows.Input
Imports ValteTo

Partial Public Class ScrContactsDetail
    'Declaro evento HideScreenOk para que avise que salio por Ok
    Public Event HideScreenOk()
    'Declaro evento HideScreenCancel para que avise que salio por Cancel
    Public Event HideScreenCancel()

    'Objeto que se utiliza para mantener los valores por defecto que va a tener el control cuando se cree un nuevo registro
    Public DefaulValues As New Hashtable
    Private _Contacts As ClsContacts
    'Declaro un enum para setear el estado de la pantalla: Added/Update
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode
    'guardo el ID del Contacts que se insertó o modifico
    Private _ContactID As Guid = Nothing

    Public Sub New()

        ' Llamada necesaria por el diseñador.
        InitializeComponent()
        ' The window is sized from the hosted control plus a fixed margin. This needs the
        ' control to have an explicit Width and Height.
        Me.Width = ContactsDetail.Width + 15
        Me.Height = ContactsDetail.Height + 30
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Set this before StatusUpdate or StatusAddNew, which pass it on to the hosted control.
    ''' </summary>
    Property Contacts() As ClsContacts
        Get
            Return _Contacts
        End Get
        Set(ByVal value As ClsContacts)
            _Contacts = value
        End Set
    End Property

    Public Sub StatusUpdate(ContactID As Guid)
        ContactsDetail.Contacts = Contacts
        ContactsDetail.ShowForUpdate(ContactID)

    End Sub
    ''' <summary>
    ''' The record and defaults must reach the control before ShowForAddNew. DefaulValues is the
    ''' same Hashtable instance, not a copy.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        ContactsDetail.Contacts = Contacts
        ContactsDetail.DefaulValues = DefaulValues
        ContactsDetail.ShowForAddNew()
    End Sub
    Property ContactID() As Guid
        Get
            Return _ContactID
        End Get
        Set(ByVal value As Guid)
            _ContactID = value
        End Set
    End Property
    ''' <summary>
    ''' Callers check Tag for "OK" or "CANCEL". Tag stays Nothing until one of them happens.
    ''' ContactID keeps the id reported by the control.
    ''' </summary>
    Private Sub ContactsDetail_HideScreenOk(ContactID As Guid) Handles ContactsDetail.HideScreenOk
        _ContactID = ContactID
        Me.Tag = "OK"
        Hide()
    End Sub
    Private Sub ContactsDetail_HideScreenCancel() Handles ContactsDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps the button's layout space, where Collapsed would not.
            If value Then
                ContactsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ContactsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    'Recibe los eventos de Keydown para todo el formularioy segun la tecla precinada dispara la funcion correspondiente)
    Private Sub msgboxxaml_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Only Escape is handled at window level.
        If e.Key = Key.Escape Then CancelClick()
        If e.Key = Key.Escape Then

        End If
    End Sub

End Class
