' Hosts the RssFeedDetail editor in its own window. StatusUpdate passes RssFeed and the ID to
' edit. StatusAddNew passes RssFeed together with DefaulValues. Both copy the values at call time,
' so set them on this window first. The editor's HideScreenOk records its RssFeed ID and sets Tag
' to OK. A cancel from the editor, Escape or CancelClick sets Tag to CANCEL. Every path hides the
' window instead of closing it.
Imports system.io
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Resources
Public Partial Class ScrRssFeedDetail
    Inherits System.Windows.Window
    Public Event HideScreenOk()
    Public Event HideScreenCancel() 'Cancel without selecting.
    ''' <summary>
    ''' Only StatusAddNew hands this table to the editor, by reference, so add entries before
    ''' calling it.
    ''' </summary>
    Public DefaulValues As New Collections.Hashtable


    Private _RssFeed As Crm.ClsRssFeed
    Property RssFeed As Crm.ClsRssFeed
        Get
            Return _RssFeed
        End Get
        Set(value As Crm.ClsRssFeed)
            _RssFeed = value
        End Set
    End Property

    Private status As Mode
    Private _RssFeedID As Guid = Nothing

    Public Sub StatusUpdate(ByVal RssFeedID As Guid)
        RssFeedDetail.RssFeed = RssFeed
        RssFeedDetail.ShowForUpdate(RssFeedID)
    End Sub

    Public Sub StatusAddNew()
        Me.status = Mode.Addnew
        RssFeedDetail.RssFeed = RssFeed
        RssFeedDetail.DefaulValues = DefaulValues
        RssFeedDetail.ShowForAddNew()
    End Sub

    Property RssFeedID As Guid
        Get
            Return _RssFeedID
        End Get
        Set(value As Guid)
            _RssFeedID = value
        End Set
    End Property

    Private Sub RssFeedDetail_HideScreenOk(ByVal RssFeedID As Guid) Handles RssFeedDetail.HideScreenOk
        ' Stores the editor's ID for the caller, who reads it from RssFeedID after checking that
        ' Tag is OK.
        _RssFeedID = RssFeedID
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub RssFeedDetail_HideScreenCancel() Handles RssFeedDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub


    Private _HideSaveAndNew As Boolean

    Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden rather than Collapsed keeps the button's layout slot, so neighbouring buttons
            ' stay where they are.
            If value Then
                RssFeedDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                RssFeedDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property


    Sub New()
        InitializeComponent()
        Me.Width = RssFeedDetail.Width + 15
        Me.Height = RssFeedDetail.Height + 30
    End Sub


    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum


    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
        If e.Key = Key.Escape Then
        End If
    End Sub
End Class
