' Hosts the HistoryDetail control in a window whose size is the control's plus 15 in width and 30
' in height. History, and for new records DefaulValues, must be assigned first, because
' StatusUpdate and StatusAddNew pass them on to the control only when called. The control's
' HideScreenOk and HideScreenCancel events end the session: the window sets Tag to "OK" or
' "CANCEL", stores the returned HistoryID on OK, and hides so the caller can still read both.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrHistoryDetail
    Inherits System.Windows.Window
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum


    Public Event HideScreenOk()
    Public Event HideScreenCancel()


    Public DefaulValues As New Hashtable
    Private _History As Crm.ClsHistory
    Dim status As Mode

    Public Sub New()
        MyBase.New()

        ' necesaria para el diseñador
        InitializeComponent()
        Width = HistoryDetail.Width + 15
        Height = HistoryDetail.Height + 30

    End Sub
    Public Property History() As Crm.ClsHistory
        Get
            Return _History
        End Get
        Set(ByVal value As Crm.ClsHistory)
            _History = value
        End Set
    End Property
    ''' <summary>
    ''' Only History is forwarded here; the control is told which existing record to show through
    ''' HistoryID.
    ''' </summary>
    Public Sub StatusUpdate(ByVal HistoryID As Guid)
        HistoryDetail.History = History
        HistoryDetail.ShowForUpdate(HistoryID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        HistoryDetail.History = History
        HistoryDetail.DefaulValues = DefaulValues
        HistoryDetail.ShowForAddNew()
    End Sub
    Private _HistoryID As Guid = Nothing
    Public Property HistoryID() As Guid
        Get
            Return _HistoryID
        End Get
        Set(ByVal value As Guid)
            _HistoryID = value
        End Set
    End Property

    Private Sub HistoryDetail_HideScreenOk(ByVal HistoryID As System.Guid) Handles HistoryDetail.HideScreenOk
        _HistoryID = HistoryID
        tag = "OK"
        Hide()
    End Sub

    Private Sub HistoryDetail_HideScreenCancel() Handles HistoryDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden rather than Collapsed, so BtnNew keeps its space in the control's layout.
            If value Then
                HistoryDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                HistoryDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape takes the same path as the control's own cancel, leaving Tag as "CANCEL".
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub

End Class
