' Hosts an embedded MultipleSearchDetail control in a window and opens it either for an existing
' record or for a new one. StatusUpdate and StatusAddNew first copy the MultipleSearch property
' into the inner control, so that property has to be assigned before either call. The inner
' control reports back through its HideScreenOk and HideScreenCancel events. The window then
' records the outcome in Tag ("OK" or "CANCEL"), keeps the returned id in MultipeSearchID, and
' hides. Callers read those two values once the window is hidden.
Imports System.Windows


Partial Public Class ScrMultipleSearchDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    ''' <summary>
    ''' These defaults reach the inner control only through StatusAddNew; StatusUpdate does not pass
    ''' them on.
    ''' </summary>
    Public DefaulValues As New Hashtable

    Property MultipleSearch As Crm.ClsMultipleSearch

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode

    ''' <summary>
    ''' The inner control loads the record identified by this id, using whatever MultipleSearch
    ''' object was assigned here beforehand.
    ''' </summary>
    Public Sub StatusUpdate(MultipeSearchID As Guid)
        MultipleSearchDetail.MultipleSearch = MultipleSearch
        MultipleSearchDetail.ShowForUpdate(MultipeSearchID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleSearchDetail.MultipleSearch = MultipleSearch
        MultipleSearchDetail.DefaulValues = DefaulValues
        MultipleSearchDetail.ShowForAddNew()
    End Sub

    Private _MultipeSearchID As New Guid
    Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal value As Guid)
            _MultipeSearchID = value
        End Set
    End Property


    ''' <summary>
    ''' The id from the inner control becomes the value callers read back, and Tag "OK" marks it as
    ''' a confirmed result rather than a cancel.
    ''' </summary>
    Private Sub MultipleSearchDetail_HideScreenOk(MultipeSearchID As System.Guid) Handles MultipleSearchDetail.HideScreenOk
        _MultipeSearchID = MultipeSearchID
        Tag = "OK"
        Hide()
    End Sub

    Private Sub MultipleSearchDetail_HideScreenCancel() Handles MultipleSearchDetail.HideScreenCancel
        CancelClick()
    End Sub

    ''' <summary>
    ''' Both the inner control's cancel event and the Escape key end up here. The window is hidden,
    ''' not closed, so its Tag stays readable.
    ''' </summary>
    Public Sub CancelClick()
        Tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    ''' <summary>
    ''' True sets BtnNew to Hidden, which keeps its layout space. False makes it visible again.
    ''' </summary>
    Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value Then
                MultipleSearchDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleSearchDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Width = MultipleSearchDetail.Width + 15
        ' The size is taken from the inner control after InitializeComponent has created it. For
        ' example, a 600 by 400 inner control gives a 615 by 430 window.
        Height = MultipleSearchDetail.Height + 30
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub
End Class
