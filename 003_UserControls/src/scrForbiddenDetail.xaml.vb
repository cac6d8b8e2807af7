' Hosts the embedded ForbiddenDetail editor in a window. The caller sets Forbidden, and
' DefaulValues for a new record, then calls StatusUpdate or StatusAddNew to have the editor show a
' record. The editor's OK event stores the returned ID in ForBiddenID and sets Tag to "OK". Its
' cancel event, or Escape, sets Tag to "CANCEL". The window only hides, so the caller can read Tag
' and ForBiddenID once it is hidden.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports NorviTia.EventArgs

Public Class ScrForbiddenDetail

#Region "Property Events"
    Event HideScreenOk()
    Event HideScreenCancel()
#End Region

#Region "Form"
    Public DefaulValues As New Hashtable
    Private _Forbidden As Crm.ClsForbidden
    Private status As Mode
    Public Property Forbidden() As Crm.ClsForbidden
        Get
            Return _Forbidden
        End Get
        Set(ByVal value As Crm.ClsForbidden)
            _Forbidden = value
        End Set
    End Property
    ''' <summary>
    ''' The editor receives Forbidden when this runs, so the property has to be set first.
    ''' DefaulValues goes to the editor only on the add-new path below.
    ''' </summary>
    Public Sub StatusUpdate(ByVal ForBiddenID As Guid)
        ForbiddenDetail.Forbidden = Forbidden
        ForbiddenDetail.ShowForUpdate(ForBiddenID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        ForbiddenDetail.Forbidden = Forbidden
        ForbiddenDetail.DefaulValues = DefaulValues
        ForbiddenDetail.ShowForAddNew()
    End Sub
    Private _ForBiddenID As Guid = New Guid()
    Public Property ForBiddenID() As Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal value As Guid)
            _ForBiddenID = value
        End Set
    End Property
    Private Sub ForbiddenDetail_HideScreenOk(ByVal ForBiddenID As System.Guid) Handles ForbiddenDetail.HideScreenOk
        _ForBiddenID = ForBiddenID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub ForbiddenDetail_HideScreenCancel() Handles ForbiddenDetail.HideScreenCancel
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
                ' Hidden keeps the button's space in the layout, where Collapsed would release it
                ' and shift the other buttons.
                ForbiddenDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ForbiddenDetail.BtnNew.Visibility = Windows.Visibility.Visible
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
        ' The window takes the editor's size plus 15 in width and 30 in height. For example, 500
        ' by 300 gives 515 by 330.
        Me.Width = ForbiddenDetail.Width + 15
        Me.Height = ForbiddenDetail.Height + 30
    End Sub
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
#End Region

End Class
