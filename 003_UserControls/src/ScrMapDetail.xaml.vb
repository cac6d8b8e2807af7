' Presents the MapDetail control as a window for creating or updating a map record, sized from the
' control: a 500 by 200 control gives a 515 by 230 window. The caller sets Map, plus DefaulValues
' when adding, then calls StatusUpdate with an existing MapID or StatusAddNew. Closing goes
' through the control's events or Escape; each stores the outcome in Tag, OK also keeps the
' returned MapID, and the window is hidden, not closed, so these remain readable afterwards.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ScrMapDetail
    Inherits System.Windows.Window
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum


    Public Event HideScreenOk()
    Public Event HideScreenCancel()


    Public DefaulValues As New Hashtable
    Private _Map As Crm.ClsMap
    Dim status As Mode

    Public Sub New()
        MyBase.New()

        ' necesaria para el diseñador
        InitializeComponent()
        Width = MapDetail.Width + 15
        Height = MapDetail.Height + 30

    End Sub
    Public Property Map() As Crm.ClsMap
        Get
            Return _Map
        End Get
        Set(ByVal value As Crm.ClsMap)
            _Map = value
        End Set
    End Property
    Public Sub StatusUpdate(ByVal MapID As Guid)
        MapDetail.Map = Map
        MapDetail.ShowForUpdate(MapID)
    End Sub
    Public Sub StatusAddNew()
        status = Mode.Addnew
        MapDetail.Map = Map
        ' DefaulValues is handed to the control only here, in add mode.
        MapDetail.DefaulValues = DefaulValues
        MapDetail.ShowForAddNew()
    End Sub
    Private _MapID As Guid = Nothing
    Public Property MapID() As Guid
        Get
            Return _MapID
        End Get
        Set(ByVal value As Guid)
            _MapID = value
        End Set
    End Property

    Private Sub MapDetail_HideScreenOk(ByVal MapID As System.Guid) Handles MapDetail.HideScreenOk
        _MapID = MapID
        tag = "OK"
        Hide()
    End Sub

    Private Sub MapDetail_HideScreenCancel() Handles MapDetail.HideScreenCancel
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
            ' Hidden keeps BtnNew's layout space, unlike Collapsed.
            If value Then
                MapDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                MapDetail.BtnNew.Visibility = Windows.Visibility.Visible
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
