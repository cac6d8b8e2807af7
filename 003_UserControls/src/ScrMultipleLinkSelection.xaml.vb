' Turns the MultipleLink list into a selection dialog. The constructor loads the list and
' collapses its extra grids and hide controls. OK, Enter and item clicks all go through OkClick;
' Cancel and Escape go through CancelClick. Each path hides the window instead of closing it, so
' ReturnOk and MutipleLinkID remain on the instance for the caller.
Imports System.Windows.Input

Public Class ScrMultipleLinkSelection

    Public Property ReturnOk As Boolean

    Public Property MutipleLinkID As Guid = Nothing

    Public Sub New()
        InitializeComponent()
        MultipleLink.Load()
        MultipleLink.Rmatagrid.Visibility = Windows.Visibility.Collapsed

        MultipleLink.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleLink.RmICOatagrid.Visibility = Windows.Visibility.Collapsed

        MultipleLink.SepTRHide.Visibility = Windows.Visibility.Collapsed
        MultipleLink.RmTRHid.Visibility = Windows.Visibility.Collapsed
        MultipleLink.SepHide.Visibility = Windows.Visibility.Collapsed
        MultipleLink.RmHid.Visibility = Windows.Visibility.Collapsed
        MultipleLink.SepICOHide.Visibility = Windows.Visibility.Collapsed
        MultipleLink.RmICOHid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' Without a selected item nothing changes, so OK or Enter leaves the dialog open.
        If MultipleLink.IsItemSelected Then
            Me.MutipleLinkID = MultipleLink.GetMutipleLinkID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Only forwards the string to MultipleLink.ExtraFilter; that control decides how the filter is
    ''' used.
    ''' </summary>
    Public Sub Extrafilter(filter As String)
        MultipleLink.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The Guid passed in is not used; the ID is read back through MultipleLink.GetMutipleLinkID.
    ''' </summary>
    Private Sub MultipleLink_ClickItem(MutipleLinkID As System.Guid) Handles MultipleLink.ClickItem
        OkClick()
    End Sub

    Private Sub msgboxxaml_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
End Class
