' Wraps a MultipleSearch list control in a selection window. The constructor loads the list and
' collapses several of its grids and separators. The user confirms through the OK button, the
' Return key or a click on an item, and all three go through OkClick. OkClick only proceeds when
' the list reports a selection: it copies the selected id into MultipeSearchID, sets ReturnOk to
' True and hides the window. Cancel and Escape set ReturnOk to False and hide it, so callers check
' ReturnOk before using the id.
Partial Public Class ScrMultipleSearchSelection


    Private Sub BtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' With nothing selected this does nothing at all. The window stays open and ReturnOk and
    ''' MultipeSearchID keep their earlier values.
    ''' </summary>
    Public Sub OkClick()
        If MultipleSearch.IsItemSelected Then
            MultipeSearchID = MultipleSearch.GetMultipeSearchID
            ReturnOk = True
            Hide()
        End If
    End Sub

    Private _ReturnOk As Boolean

    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _MultipeSearchID As New Guid
    Public Property MultipeSearchID() As Guid
        Get
            Return _MultipeSearchID
        End Get
        Set(ByVal value As Guid)
            _MultipeSearchID = value
        End Set
    End Property

    ''' <summary>
    ''' The filter goes straight to the list control's ExtraFilter. By this point the list has
    ''' already been loaded in the constructor.
    ''' </summary>
    Public Sub Extrafilter(filter As String)
        MultipleSearch.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub

    Public Sub CancelClick()
        ReturnOk = False
        Hide()
    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MultipleSearch.Load()

        ' Collapsed, unlike Hidden, also removes these parts of the list from the layout.
        MultipleSearch.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmICOatagrid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.SepTRHide.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmTRHid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.SepHide.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmHid.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.SepICOHide.Visibility = Windows.Visibility.Collapsed
        MultipleSearch.RmICOHid.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' The id carried by the event is ignored. OkClick reads the selection from the list again.
    ''' </summary>
    Private Sub MultipleSearch_ClickItem(MultipeSearchID As System.Guid) Handles MultipleSearch.ClickItem
        OkClick()
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Windows.Input.Key.Escape Then
            CancelClick()
        End If
        ' Return acts like the OK button, so it also needs a selection first.
        If e.Key = Windows.Input.Key.Return Then
            OkClick()
        End If

    End Sub

End Class
