' Opens an embedded MultipleSearch_To_SearchDetail control inside a window, either for editing an
' existing record or for adding a new one. Both entry points copy the MultipleSearch_To_Search
' property into the inner control before showing it, so that property must be set first.
' DefaulValues is handed over only for the add-new case. The inner control's HideScreenOk event
' delivers the saved record's id, which is stored in MultipleSearch_To_SearchID with Tag set to
' "OK". A cancel from the inner control, or the Escape key, sets Tag to "CANCEL". Either way the
' window is hidden rather than closed.
Imports System.Windows


Partial Public Class ScrMultipleSearch_To_SearchDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable

    Property MultipleSearch_To_Search As Crm.ClsMultipleSearch_To_Search

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode
    
    ''' <summary>
    ''' No default values are passed here, so the inner control works from the record it loads for
    ''' this id.
    ''' </summary>
    Public Sub StatusUpdate(MultipleSearch_To_SearchID As Guid)
        MultipleSearch_To_SearchDetail.MultipleSearch_To_Search = MultipleSearch_To_Search
        MultipleSearch_To_SearchDetail.ShowForUpdate(MultipleSearch_To_SearchID)
    End Sub

    ''' <summary>
    ''' Assignment order matters: the inner control receives the data object and the defaults before
    ''' ShowForAddNew runs.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        MultipleSearch_To_SearchDetail.MultipleSearch_To_Search = MultipleSearch_To_Search
        MultipleSearch_To_SearchDetail.DefaulValues = DefaulValues
        MultipleSearch_To_SearchDetail.ShowForAddNew()
    End Sub

    Private _MultipleSearch_To_SearchID As New Guid
    Property MultipleSearch_To_SearchID() As Guid
        Get
            Return _MultipleSearch_To_SearchID
        End Get
        Set(ByVal value As Guid)
            _MultipleSearch_To_SearchID = value
        End Set
    End Property


    ''' <summary>
    ''' Tag is what lets a caller tell this confirmed result apart from a cancel once the window is
    ''' hidden.
    ''' </summary>
    Private Sub MultipleSearch_To_SearchDetail_HideScreenOk(MultipleSearch_To_SearchID As System.Guid) Handles MultipleSearch_To_SearchDetail.HideScreenOk
        _MultipleSearch_To_SearchID = MultipleSearch_To_SearchID
        Tag = "OK"
        Hide()
    End Sub

    Private Sub MultipleSearch_To_SearchDetail_HideScreenCancel() Handles MultipleSearch_To_SearchDetail.HideScreenCancel
        CancelClick()
    End Sub

    ''' <summary>
    ''' Shared by the inner control's cancel event and the Escape key handler.
    ''' </summary>
    Public Sub CancelClick()
        Tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    ''' <summary>
    ''' True hides BtnNew but keeps its layout space. False shows it. The setter acts on the inner
    ''' control at once, so it works only after construction.
    ''' </summary>
    Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value Then
                MultipleSearch_To_SearchDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MultipleSearch_To_SearchDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property


    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Width = MultipleSearch_To_SearchDetail.Width + 15
        ' The window is sized to the inner control plus a margin of 15 wide and 30 high. A 500 by
        ' 300 control gives a 515 by 330 window.
        Height = MultipleSearch_To_SearchDetail.Height + 30
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Windows.Input.Key.Escape Then
            CancelClick()
        End If
    End Sub
End Class
