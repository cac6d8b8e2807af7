' Lets the user pick one user from the Users list control, which is loaded while the screen is
' being built. The OK button, the Enter key and clicking an item all go through OkClick. OkClick
' does nothing unless an item is selected; otherwise it copies the selected ID into UserID, sets
' ReturnOk and hides the screen. Cancel and Escape set ReturnOk to False and hide the screen, so
' the caller checks ReturnOk before using UserID.
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ScrUsersSelection.xaml
''' </summary>
Partial Public Class ScrUsersSelection

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Users.Load()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        If Users.IsItemSelected = True Then
            UserID = Users.GetUserID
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


    Private _UserID As New Guid
    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal value As Guid)
            _UserID = value
        End Set
    End Property

    ''' <summary>
    ''' The filter string goes unchanged to the list control's ExtraFilter; that control decides how
    ''' it narrows the list.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        Users.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click

        CancelClick()

    End Sub

    Public Sub CancelClick()
        ReturnOk = False

        Hide()
    End Sub

    Private Sub Users_ClickItem(ByVal UserID As System.Guid) Handles Users.ClickItem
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
End Class
