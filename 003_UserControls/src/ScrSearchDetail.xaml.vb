' Puts the SearchDetail editor in a window. StatusUpdate and StatusAddNew forward Search, and for
' a new record also DefaulValues, to the editor before asking it to show, so those must be
' assigned first. The editor's HideScreenOk stores the returned ID and marks Tag OK.
' HideScreenCancel, Escape and CancelClick mark Tag CANCEL. Every path hides the window rather
' than closing it.
Imports system.io
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Resources
Public Partial Class ScrSearchDetail
    Inherits System.Windows.Window
    Public Event HideScreenOk()
    Public Event HideScreenCancel() 'Cancel without selecting.
    Public DefaulValues As New Collections.Hashtable


    Private _Search As Crm.ClsSearch
    Property Search As Crm.ClsSearch
        Get
            Return _Search
        End Get
        Set(value As Crm.ClsSearch)
            _Search = value
        End Set
    End Property

    Private status As Mode
    ''' <summary>
    ''' Nothing for a Guid is Guid.Empty, so SearchID reads as the empty Guid until the editor
    ''' reports an ID.
    ''' </summary>
    Private _SearchID As Guid = Nothing

    Public Sub StatusUpdate(ByVal SearchID As Guid)
        SearchDetail.Search = Search
        SearchDetail.ShowForUpdate(SearchID)
    End Sub

    Public Sub StatusAddNew()
        Me.status = Mode.Addnew
        SearchDetail.Search = Search
        SearchDetail.DefaulValues = DefaulValues
        SearchDetail.ShowForAddNew()
    End Sub

    Property SearchID As Guid
        Get
            Return _SearchID
        End Get
        Set(value As Guid)
            _SearchID = value
        End Set
    End Property

    Private Sub SearchDetail_HideScreenOk(ByVal SearchID As Guid) Handles SearchDetail.HideScreenOk
        _SearchID = SearchID
        ' Tag is how a caller tells the outcome once the window hides: OK here, CANCEL from
        ' CancelClick.
        Me.Tag = "OK"
        Me.Hide()
    End Sub

    Private Sub SearchDetail_HideScreenCancel() Handles SearchDetail.HideScreenCancel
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
            If value Then
                SearchDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                SearchDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property


    Sub New()
        InitializeComponent()
        ' Sizing adds 15 to the editor's width and 30 to its height, e.g. a 500 by 350 editor
        ' gives a 515 by 380 window.
        Me.Width = SearchDetail.Width + 15
        Me.Height = SearchDetail.Height + 30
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
