' Lets the user pick one record from the embedded PsWds list and reports it through PsWdID and
' ReturnOk. The OK button, Enter and a click on a list item all go through OkClick, which accepts
' only when the list has a selection. Cancel and Escape go through CancelClick. Both paths hide
' the window, so the caller reads ReturnOk and PsWdID after it is no longer shown.
Imports System.Windows.Input
Public Class ScrPsWdsSelection
    Private _ReturnOk As Boolean
    Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _PsWdID As Guid = Nothing

    Property PsWdID As Guid
        Get
            Return _PsWdID
        End Get
        Set(value As Guid)
            _PsWdID = value
        End Set
    End Property
    Sub Extrafilter(ByVal filter As String)
        PsWds.extraFilter = filter
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Sub OkClick()
        ' With nothing selected the call does nothing: the window stays open, and ReturnOk and
        ' PsWdID keep their previous values.
        If PsWds.IsItemSelected Then
            PsWdID = PsWds.GetPsWdID()
            Me.ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Private Sub BtnCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Sub CancelClick()
        Me.ReturnOk = False
        Me.Hide()
    End Sub

    Private Sub PsWds_ClickItem(ByVal PsWdID As System.Guid) Handles PsWds.ClickItem
        OkClick()
    End Sub

    Sub New()
        InitializeComponent()
        PsWds.Load()
        PsWds.Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub


    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub

    Sub setEditInvisible()
        ' Hidden, unlike Collapsed, keeps these editing elements' space in the list's layout.
        Me.PsWds.SptExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        Me.PsWds.SptExtendedEditHeader.Visibility = System.Windows.Visibility.Hidden
        Me.PsWds.BrdExtendedEditFooter.Visibility = System.Windows.Visibility.Hidden
        Me.PsWds.imgEdit.Visibility = System.Windows.Visibility.Hidden
    End Sub
    Sub LoadAlfabet()
        Me.PsWds.loadAlfabet()
    End Sub
End Class
