' Wraps the GroupsDetail editing control in a window sized from it, 15 wider and 30 taller, so a
' 400 by 300 control gives a 415 by 330 window. The caller assigns Groups, and DefaulValues for a
' new record, before calling StatusUpdate or StatusAddNew, since both hand the current references
' to the control at call time. When the control reports OK or cancel, the window records the
' outcome in Tag as "OK" or "CANCEL", keeps the returned GroupID on OK, and hides rather than
' closes, leaving those results readable.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrGroupsDetail
    Inherits System.Windows.Window
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum


    Public Event HideScreenOk()
    Public Event HideScreenCancel()


    Public DefaulValues As New Hashtable
    Private _Groups As Crm.ClsGroups
    Dim status As Mode

    Public Sub New()
        MyBase.New()

        ' necesaria para el diseñador
        InitializeComponent()
        Width = GroupsDetail.Width + 15
        Height = GroupsDetail.Height + 30

    End Sub
    Public Property Groups() As Crm.ClsGroups
        Get
            Return _Groups
        End Get
        Set(ByVal value As Crm.ClsGroups)
            _Groups = value
        End Set
    End Property
    Public Sub StatusUpdate(ByVal GroupID As Guid)
        GroupsDetail.Groups = Groups
        GroupsDetail.ShowForUpdate(GroupID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        GroupsDetail.Groups = Groups
        GroupsDetail.DefaulValues = DefaulValues
        GroupsDetail.ShowForAddNew()
    End Sub
    Private _GroupID As Guid = Nothing
    Public Property GroupID() As Guid
        Get
            Return _GroupID
        End Get
        Set(ByVal value As Guid)
            _GroupID = value
        End Set
    End Property

    Private Sub GroupsDetail_HideScreenOk(ByVal GroupID As System.Guid) Handles GroupsDetail.HideScreenOk
        ' Set before Hide so the ID and Tag are already in place once the window is hidden.
        _GroupID = GroupID
        tag = "OK"
        Hide()
    End Sub

    Private Sub GroupsDetail_HideScreenCancel() Handles GroupsDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden, unlike Collapsed, keeps the space the button takes in the control's layout.
            If value Then
                GroupsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                GroupsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub

End Class
