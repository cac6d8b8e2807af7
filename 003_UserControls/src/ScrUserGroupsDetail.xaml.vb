' Hosts UserGroupsDetail in a window for adding or editing a user group. Callers set UserGroups,
' and DefaulValues for a new record, before StatusUpdate or StatusAddNew passes them to the inner
' control. The inner control's OK or cancel event leaves "OK" or "CANCEL" in Tag and hides the
' window. After OK, UserGroupID holds the ID the control reported.
#Region "Imports"
Imports System.Windows.Input

#End Region

Partial Public Class ScrUserGroupsDetail

#Region "Events"
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
#End Region

#Region "Properties"

    ''' <summary>
    ''' Passed to the inner control only by StatusAddNew; StatusUpdate does not use it.
    ''' </summary>
    Public DefaulValues As New Hashtable
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private _UserGroups As Crm.ClsUserGroups
    Private status As Mode
    Private _UserGroupID As Guid = Nothing

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Width = UserGroupsDetail.Width + 15
        ' The window size is the inner control's size plus 15 in width and 30 in height, so 500 by
        ' 300 becomes 515 by 330.
        Me.Height = UserGroupsDetail.Height + 30

    End Sub

#Region "Screen functions"
    Public Property UserGroups() As Crm.ClsUserGroups
        Get
            Return _UserGroups
        End Get
        Set(ByVal pUserGroups As Crm.ClsUserGroups)
            _UserGroups = pUserGroups
        End Set
    End Property
    Public Sub StatusUpdate(ByVal UserGroupID As Guid)
        UserGroupsDetail.UserGroups = UserGroups
        UserGroupsDetail.ShowForUpdate(UserGroupID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew

        UserGroupsDetail.UserGroups = UserGroups
        UserGroupsDetail.DefaulValues = DefaulValues
        UserGroupsDetail.ShowForAddNew()
    End Sub
    Public Property UserGroupID() As Guid
        Get
            Return _UserGroupID
        End Get
        Set(ByVal Value As Guid)
            _UserGroupID = Value
        End Set
    End Property
    Private Sub UserGroupsDetail_HideScreenOk(ByVal UserGroupID As Guid) Handles UserGroupsDetail.HideScreenOk
        _UserGroupID = UserGroupID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub UserGroupsDetail_HideScreenCancel() Handles UserGroupsDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps reserving the button's space in the layout, unlike Collapsed, which
            ' would remove it.
            If value Then
                UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                UserGroupsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
    End Sub
#End Region
End Class
