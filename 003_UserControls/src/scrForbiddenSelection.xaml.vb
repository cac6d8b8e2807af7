' Lets the user choose one entry from the Forbidden list in a window. The choice is returned
' through ReturnOk and ForBiddenID. The OK button, Enter and an item click all lead to OkClick,
' while Cancel and Escape lead to CancelClick. Each path hides the window without closing it.
Imports System.Windows.Input
Imports NorviTia

Public Class ScrForbiddenSelection
    Private _ReturnOk As Boolean
    Private _ForBiddenID As New Guid()

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    ''' <summary>
    ''' OkClick acts only when the list reports a selection; otherwise the window simply stays open.
    ''' </summary>
    Public Sub OkClick()
        If Forbidden.IsItemSelected() Then
            ForBiddenID = Forbidden.GetForBiddenID
            ReturnOk = True
            Me.Hide()
        End If
    End Sub
    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property
    Public Property ForBiddenID() As Guid
        Get
            Return _ForBiddenID
        End Get
        Set(ByVal value As Guid)
            _ForBiddenID = value
        End Set
    End Property

    Public Sub Extrafilter(ByVal filter As String)
        Forbidden.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        CancelClick()
    End Sub
    Public Sub CancelClick()
        ReturnOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The event's own ID is not used; the ID is read back from the list in OkClick.
    ''' </summary>
    Private Sub Forbidden_ClickItem(ByVal ForBiddenID As System.Guid) Handles Forbidden.ClickItem
        OkClick()
    End Sub
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Enter Then
            OkClick()
        End If
    End Sub
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' The list is loaded as the window is built, before any Extrafilter call, and one of its
        ' parts is then collapsed out of the layout.
        Forbidden.Load()
        Forbidden.Rmatagrid.Visibility = Windows.Visibility.Collapsed
    End Sub
End Class
