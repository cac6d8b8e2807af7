' Hosts the SearchRobotsDetail control in a window and passes on its result. Callers set
' SearchRobots, plus DefaulValues when adding, then call StatusUpdate or StatusAddNew, which hand
' these to the inner control. When the inner control raises HideScreenOk or HideScreenCancel, the
' window puts "OK" or "CANCEL" in Tag and hides. After OK, SearchRobotsID holds the ID the control
' reported.
#Region "Imports"
Imports System.Windows.Input

#End Region

Partial Public Class ScrSearchRobotsDetail

#Region "Events"
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
#End Region

#Region "Properties"

    Public DefaulValues As New Hashtable
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
    Private _SearchRobots As Crm.ClsSearchRobots
    Private status As Mode
    Private _SearchRobotsID As Guid = Nothing

#End Region

    ''' <summary>
    ''' The window is sized from the inner control's designed size plus 15 across and 30 down, so a
    ''' 600 by 400 control gives a 615 by 430 window; this must follow InitializeComponent, which
    ''' creates the control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Width = SearchRobotsDetail.Width + 15
        Me.Height = SearchRobotsDetail.Height + 30

    End Sub

#Region "Screen functions"
    ''' <summary>
    ''' Only read when StatusUpdate or StatusAddNew runs, so it must be set before either call.
    ''' </summary>
    Public Property SearchRobots() As Crm.ClsSearchRobots
        Get
            Return _SearchRobots
        End Get
        Set(ByVal pSearchRobots As Crm.ClsSearchRobots)
            _SearchRobots = pSearchRobots
        End Set
    End Property
    Public Sub StatusUpdate(ByVal SearchRobotsID As Guid)
        SearchRobotsDetail.SearchRobots = SearchRobots
        SearchRobotsDetail.ShowForUpdate(SearchRobotsID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew

        SearchRobotsDetail.SearchRobots = SearchRobots
        SearchRobotsDetail.DefaulValues = DefaulValues
        SearchRobotsDetail.ShowForAddNew()
    End Sub
    Public Property SearchRobotsID() As Guid
        Get
            Return _SearchRobotsID
        End Get
        Set(ByVal Value As Guid)
            _SearchRobotsID = Value
        End Set
    End Property
    Private Sub SearchRobotsDetail_HideScreenOk(ByVal SearchRobotsID As Guid) Handles SearchRobotsDetail.HideScreenOk
        _SearchRobotsID = SearchRobotsID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub SearchRobotsDetail_HideScreenCancel() Handles SearchRobotsDetail.HideScreenCancel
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
            If value Then
                SearchRobotsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                SearchRobotsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property
    ''' <summary>
    ''' Escape cancels the same way as the inner control's cancel event.
    ''' </summary>
    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
    End Sub
#End Region
End Class
