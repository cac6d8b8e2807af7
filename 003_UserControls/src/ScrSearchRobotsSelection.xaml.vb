' Turns the SearchRobots list control into a pick dialog. The constructor loads the list and
' collapses several of its elements so that only selection remains. OK, Enter and clicking an item
' all go through OkClick, which stores the chosen ID and sets ReturnOk, while Cancel and Escape
' clear ReturnOk. Either path hides the window, so the caller can then read ReturnOk and
' SearchRobotsID.
#Region "Imports"
Imports System.Windows.Input
#End Region

Partial Public Class ScrSearchRobotsSelection
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SearchRobots.Load()
        SearchRobots.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmICOatagrid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.SepTRHide.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmTRHid.Visibility = Windows.Visibility.Collapsed
        SearchRobots.SepHide.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmHid.Visibility = Windows.Visibility.Collapsed

        SearchRobots.SepICOHide.Visibility = Windows.Visibility.Collapsed
        SearchRobots.RmICOHid.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' Without a selection nothing changes and the window stays open, so OK or Enter with nothing
    ''' chosen is ignored.
    ''' </summary>
    Public Sub OkClick()

        If SearchRobots.IsItemSelected Then
            SearchRobotsID = SearchRobots.GetSearchRobotsID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Private _ReturnOk As Boolean
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal Value As Boolean)
            _ReturnOk = Value
        End Set
    End Property
    ''' <summary>
    ''' Keeps its default until a successful OkClick, so it is meaningful only when ReturnOk is
    ''' True.
    ''' </summary>
    Private _SearchRobotsID As Guid = Nothing
    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As Guid)
            _SearchRobotsID = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwards the filter unchanged to the list control's ExtraFilter.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        SearchRobots.ExtraFilter = filter
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

#Region "Invoice"
    ''' <summary>
    ''' The ID passed by the event is not used; OkClick reads the selection from the control
    ''' instead.
    ''' </summary>
    Private Sub SearchRobots_ClickItem(ByVal SearchRobotsID As System.Guid) Handles SearchRobots.ClickItem
        ' NO ADD OR EDIT ON CATALOG
        OkClick()
    End Sub
#End Region

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
        If e.Key = Key.Enter Then OkClick()
    End Sub
End Class
