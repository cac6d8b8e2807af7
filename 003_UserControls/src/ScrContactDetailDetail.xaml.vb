Imports Crm
Imports System.Windows
Imports System.Windows.Input
Imports ValteTo

Partial Public Class ScrContactDetailDetail
    'Declaro evento HideScreenOk para que avise que salio por Ok
    Public Event HideScreenOk()
    'Declaro evento HideScreenCancel para que avise que salio por Cancel
    Public Event HideScreenCancel()

    'Objeto que se utiliza para mantener los valores por defecto que va a tener el control cuando se cree un nuevo registro
    Public DefaulValues As New Hashtable
    Private _ContactDetail As ClsContactDetail
    'Declaro un enum para setear el estado de la pantalla: Added/Update
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode
    'guardo el ID del ContactDetail que se insertó o modifico
    Private _ContactDetailID As Guid = Nothing

    Public Sub New()

        ' Llamada necesaria por el diseñador.
        InitializeComponent()
        ' The window takes its size from the hosted control plus a fixed margin. This depends
        ' on the control having an explicit Width and Height.
        Me.Width = ContactDetailDetail.Width + 15
        Me.Height = ContactDetailDetail.Height + 30
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Must be set before StatusUpdate or StatusAddNew, because both hand it to the hosted
    ''' control at that moment.
    ''' </summary>
    Property ContactDetail() As ClsContactDetail
        Get
            Return _ContactDetail
        End Get
        Set(ByVal value As ClsContactDetail)
            _ContactDetail = value
        End Set
    End Property

    Public Sub StatusUpdate(ContactDetailID As Guid)
        ContactDetailDetail.ContactDetail = ContactDetail
        ContactDetailDetail.ShowForUpdate(ContactDetailID)

    End Sub
    ''' <summary>
    ''' The record and the defaults are handed over before ShowForAddNew. DefaulValues goes as
    ''' the same Hashtable instance, so later changes to it are seen by the control.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        ContactDetailDetail.ContactDetail = ContactDetail
        ContactDetailDetail.DefaulValues = DefaulValues
        ContactDetailDetail.ShowForAddNew()
    End Sub
    Property ContactDetailID() As Guid
        Get
            Return _ContactDetailID
        End Get
        Set(ByVal value As Guid)
            _ContactDetailID = value
        End Set
    End Property
    ''' <summary>
    ''' The caller tells OK from cancel by Tag, "OK" or "CANCEL". Until one of them happens, Tag
    ''' is Nothing. ContactDetailID keeps the id reported by the control.
    ''' </summary>
    Private Sub ContactDetailDetail_HideScreenOk(ContactDetailID As Guid) Handles ContactDetailDetail.HideScreenOk
        _ContactDetailID = ContactDetailID
        Me.Tag = "OK"
        Hide()
    End Sub
    Private Sub ContactDetailDetail_HideScreenCancel() Handles ContactDetailDetail.HideScreenCancel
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
            ' Hidden, unlike Collapsed, keeps the button's space in the layout.
            If value Then
                ContactDetailDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ContactDetailDetail.BtnNew.Visibility = Windows.Visibility.Visible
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
