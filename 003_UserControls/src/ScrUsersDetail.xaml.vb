' Hosts the UsersDetail control in a screen sized around it and passes the control's outcome back
' to the caller. The caller sets Users, and DefaulValues when adding, then calls StatusUpdate or
' StatusAddNew, which hand those values to the inner control before it shows a record. When the
' inner control raises HideScreenOk, the ID it reports goes into UserID and Tag becomes "OK".
' Cancelling through the control, through CancelClick or with Escape sets Tag to "CANCEL". The
' screen is only hidden, never closed, so the caller reads Tag and UserID afterwards.
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ScrUsersDetail.xaml
''' </summary>
Partial Public Class ScrUsersDetail

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Event HideScreenOk()
    Event HideScreenCancel()

    Public DefaulValues As New Hashtable()

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Width = UsersDetail.Width + 15
        ' The screen takes its size from the inner control's declared size once
        ' InitializeComponent has run, plus a fixed margin of 15 across and 30 down.
        Height = UsersDetail.Height + 30

    End Sub

    Private _Users As Crm.ClsUsers
    Public Property Users() As Crm.ClsUsers
        Get
            Return _Users
        End Get
        Set(ByVal value As Crm.ClsUsers)
            _Users = value
        End Set
    End Property

    Private status As Mode
    Public Sub StatusUpdate(ByVal UserID As Guid)
        ' Users must be set before this call, because it is handed to the inner control before the
        ' record is shown.
        UsersDetail.Users = Users
        UsersDetail.ShowForUpdate(UserID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        UsersDetail.Users = Users
        UsersDetail.DefaulValues = DefaulValues
        UsersDetail.ShowForAddNew()
    End Sub

    Private _UserID As New Guid
    Public Property UserID() As Guid
        Get
            Return _UserID
        End Get
        Set(ByVal value As Guid)
            _UserID = value
        End Set
    End Property

    Private Sub UsersDetail_HideScreenOk(ByVal UserID As System.Guid) Handles UsersDetail.HideScreenOk
        _UserID = UserID
        Tag = "OK"
        Hide()
    End Sub

    Private Sub UsersDetail_HideScreenCancel() Handles UsersDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)

            If value Then
                ' Hidden, unlike Collapsed, keeps the button's space in the layout, so the buttons
                ' beside it stay where they are.
                UsersDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                UsersDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If

            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Escape Then
            CancelClick()
        End If

    End Sub
End Class
