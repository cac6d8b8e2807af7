' Applies the same pick-dialog pattern to the Search list control. It loads the list and collapses
' one element. OK, Enter or an item click accept the selected ID through OkClick, while Cancel or
' Escape set ReturnOk to False. Both paths hide the window for the caller to read ReturnOk and
' SearchID.
#Region "Imports"
Imports System.Windows.Input
#End Region

Partial Public Class ScrSearchSelection
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Search.Load()
        Search.Rmatagrid.Visibility = Windows.Visibility.Collapsed

    End Sub

    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub
    ''' <summary>
    ''' Does nothing when no item is selected, leaving the dialog open.
    ''' </summary>
    Public Sub OkClick()

        If Search.IsItemSelected Then
            SearchID = Search.GetSearchID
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
    ''' Only updated by a successful OkClick, so it is valid only when ReturnOk is True.
    ''' </summary>
    Private _SearchID As Guid = Nothing
    Public Property SearchID() As Guid
        Get
            Return _SearchID
        End Get
        Set(ByVal Value As Guid)
            _SearchID = Value
        End Set
    End Property
    Public Sub Extrafilter(ByVal filter As String)
        Search.ExtraFilter = filter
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
    ''' Ignores its SearchID argument; OkClick reads the selection again from the control.
    ''' </summary>
    Private Sub Search_ClickItem(ByVal SearchID As System.Guid) Handles Search.ClickItem
        ' NO ADD OR EDIT ON CATALOG
        OkClick()
    End Sub
#End Region

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
        If e.Key = Key.Enter Then OkClick()
    End Sub
End Class
