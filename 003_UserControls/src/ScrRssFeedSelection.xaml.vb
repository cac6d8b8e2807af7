' Selection window around the embedded RssFeed list. The constructor loads the list and collapses
' a set of its columns and separators. OkClick is reached from the OK button, Enter or an item
' click. It accepts only a selected item, then stores its ID in RssFeedID and sets ReturnOk to
' True. CancelClick sets ReturnOk to False. Both hide the window.
Imports System.Windows.Input
Public Class ScrRssFeedSelection
    Private _ReturnOk As Boolean
    Property ReturnOk As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _RssFeedID As Guid = Nothing

    Property RssFeedID As Guid
        Get
            Return _RssFeedID
        End Get
        Set(value As Guid)
            _RssFeedID = value
        End Set
    End Property
    Sub Extrafilter(ByVal filter As String)
        RssFeed.extraFilter = filter
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    Sub OkClick()
        ' Without a selection nothing changes: the window stays visible and the earlier RssFeedID
        ' and ReturnOk remain.
        If RssFeed.IsItemSelected Then
            RssFeedID = RssFeed.GetRssFeedID()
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

    Private Sub RssFeed_ClickItem(ByVal RssFeedID As System.Guid) Handles RssFeed.ClickItem
        OkClick()
    End Sub

    Sub New()
        InitializeComponent()
        RssFeed.Load()
        RssFeed.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmICOatagrid.Visibility = Windows.Visibility.Collapsed

        ' Collapsed removes these elements from layout entirely, so the remaining list content
        ' takes the freed space.
        RssFeed.SepTRHide.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmTRHid.Visibility = Windows.Visibility.Collapsed
        RssFeed.SepHide.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmHid.Visibility = Windows.Visibility.Collapsed
        RssFeed.SepICOHide.Visibility = Windows.Visibility.Collapsed
        RssFeed.RmICOHid.Visibility = Windows.Visibility.Collapsed
    End Sub


    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
End Class
