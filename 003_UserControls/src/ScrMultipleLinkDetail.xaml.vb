''' <summary>
''' Wraps the MultipleLinkDetail editor in a window sized to fit it. A caller sets MultipleLink, and
''' DefaulValues when adding, then calls StatusUpdate or StatusAddNew; each copies these into the
''' editor before showing it. When the editor raises OK or cancel, the window sets Tag to "OK" or
''' "CANCEL" and hides. The caller then checks Tag and reads MutipleLinkID.
''' </summary>
Public Class ScrMultipleLinkDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Public Property MultipleLink As Crm.ClsMultipleLink
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Public Sub New()
        InitializeComponent()
        ' The window takes the editor's design size plus fixed margins, so an editor of 600 by 400
        ' gives a 615 by 430 window.
        Me.Width = MultipleLinkDetail.Width + 15
        Me.Height = MultipleLinkDetail.Height + 30
    End Sub

    Public Sub StatusUpdate(ByVal MutipleLinkID As Guid)
        ' MultipleLink is handed over only at this point, so it must be assigned before
        ' StatusUpdate or StatusAddNew is called.
        MultipleLinkDetail.MultipleLink = MultipleLink
        MultipleLinkDetail.ShowForUpdate(MutipleLinkID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleLinkDetail.MultipleLink = MultipleLink
        MultipleLinkDetail.DefaulValues = DefaulValues
        MultipleLinkDetail.ShowForAddNew()

    End Sub

    Public Property MutipleLinkID As Guid = Nothing


    Private Sub MultipleLinkDetail_HideScreenOk(MutipleLinkID As System.Guid) Handles MultipleLinkDetail.HideScreenOk
        ' Stores the ID reported by the editor in the property's backing field, so it can still be
        ' read after the window hides.
        _MutipleLinkID = MutipleLinkID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub MultipleLinkDetail_HideScreenCancel() Handles MultipleLinkDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Public Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(value As Boolean)
            ' Hidden, unlike Collapsed, keeps the space BtnNew takes in the layout.
            If value = True Then
                Me.MultipleLinkDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.MultipleLinkDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property
    Private _HideSaveAndNew As Boolean

    Private Sub msgboxxaml_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Input.Key.Escape Then
            CancelClick()
        End If

        If e.Key = Input.Key.Escape Then
        End If
    End Sub
End Class
