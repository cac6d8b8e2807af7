' Turns the Map list into a pick dialog. The constructor loads the list and collapses its extra
' grids and hide controls. The OK button, Enter and clicking an item all go through OkClick, while
' Cancel and Escape go through CancelClick. Both paths hide the window instead of closing it, so
' afterwards a caller reads ReturnOk and MapID from the instance.
Imports System.Windows.Input

Public Class ScrMapSelection

    Public Property ReturnOk As Boolean

    Public Property MapID As Guid = Nothing

    Public Sub New()
        InitializeComponent()
        Map.Load()
        Map.Rmatagrid.Visibility = Windows.Visibility.Collapsed

        Map.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        Map.RmICOatagrid.Visibility = Windows.Visibility.Collapsed

        Map.SepTRHide.Visibility = Windows.Visibility.Collapsed
        Map.RmTRHid.Visibility = Windows.Visibility.Collapsed
        Map.SepHide.Visibility = Windows.Visibility.Collapsed
        Map.RmHid.Visibility = Windows.Visibility.Collapsed
        Map.SepICOHide.Visibility = Windows.Visibility.Collapsed
        Map.RmICOHid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' With nothing selected the call does nothing, and the dialog stays open.
        If Map.IsItemSelected Then
            Me.MapID = Map.GetMapID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub

    Public Sub Extrafilter(filter As String)
        Map.ExtraFilter = filter
    End Sub


    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The event's MapID argument is ignored; OkClick reads the ID again from Map.GetMapID.
    ''' </summary>
    Private Sub Map_ClickItem(MapID As System.Guid) Handles Map.ClickItem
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
