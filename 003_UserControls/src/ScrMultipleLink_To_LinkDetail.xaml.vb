''' <summary>
''' Hosts the MultipleLink_To_LinkDetail editor in a window sized to fit it. A caller assigns
''' MultipleLink_To_Link, plus DefaulValues when adding, and then calls either StatusUpdate with an
''' ID or StatusAddNew. Both hand these values to the editor before it is shown. When the editor
''' reports OK or cancel, the window sets Tag to "OK" or "CANCEL" and hides. The caller then checks
''' Tag and reads MultipleToLinkID.
''' </summary>
Public Class ScrMultipleLink_To_LinkDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable
    Public Property MultipleLink_To_Link As Crm.ClsMultipleLink_To_Link
    Private status As Mode
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Public Sub New()
        InitializeComponent()
        ' Width and height add fixed margins to the editor's size; for example, an editor 500 wide
        ' gives a window 515 wide.
        Me.Width = MultipleLink_To_LinkDetail.Width + 15
        Me.Height = MultipleLink_To_LinkDetail.Height + 30
    End Sub

    Public Sub StatusUpdate(ByVal MultipleToLinkID As Guid)
        ' MultipleLink_To_Link is passed to the editor only here, so it must be set before
        ' StatusUpdate or StatusAddNew runs.
        MultipleLink_To_LinkDetail.MultipleLink_To_Link = MultipleLink_To_Link
        MultipleLink_To_LinkDetail.ShowForUpdate(MultipleToLinkID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleLink_To_LinkDetail.MultipleLink_To_Link = MultipleLink_To_Link
        MultipleLink_To_LinkDetail.DefaulValues = DefaulValues
        MultipleLink_To_LinkDetail.ShowForAddNew()

    End Sub

    Public Property MultipleToLinkID As Guid = Nothing


    Private Sub MultipleLink_To_LinkDetail_HideScreenOk(MultipleToLinkID As System.Guid) Handles MultipleLink_To_LinkDetail.HideScreenOk
        ' Writes the auto-property's backing field, so the ID reported by the editor can still be
        ' read after the hide.
        _MultipleToLinkID = MultipleToLinkID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub MultipleLink_To_LinkDetail_HideScreenCancel() Handles MultipleLink_To_LinkDetail.HideScreenCancel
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
            ' Hidden keeps BtnNew's layout space, whereas Collapsed would give it up.
            If value = True Then
                Me.MultipleLink_To_LinkDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                Me.MultipleLink_To_LinkDetail.BtnNew.Visibility = Windows.Visibility.Visible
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
