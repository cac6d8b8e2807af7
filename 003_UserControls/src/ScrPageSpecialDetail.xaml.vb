' Wraps an embedded PageSpecialDetail control in a window and opens it to edit an existing record
' or add a new one. The PageSpecial property is copied into the inner control by both StatusUpdate
' and StatusAddNew, so it must be assigned before those calls. The result comes back through the
' inner control's events: OK stores the returned id in PageSpecialID and sets Tag to "OK", while
' cancel sets Tag to "CANCEL". Both outcomes hide the window. There is no keyboard shortcut here,
' so the window closes only through the inner control.
Imports System.Windows


Partial Public Class ScrPageSpecialDetail
    Public Event HideScreenOk()
    Public Event HideScreenCancel()
    Public DefaulValues As New Hashtable

    Property PageSpecial As Crm.ClsPageSpecial

    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum

    Private status As Mode

    Public Sub StatusUpdate(PageSpecialID As Guid)
        ' Without this assignment the inner control would show the record using whatever
        ' PageSpecial it held before.
        PageSpecialDetail.PageSpecial = PageSpecial
        PageSpecialDetail.ShowForUpdate(PageSpecialID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        PageSpecialDetail.PageSpecial = PageSpecial
        PageSpecialDetail.DefaulValues = DefaulValues
        PageSpecialDetail.ShowForAddNew()
    End Sub

    Private _PageSpecialID As New Guid
    Property PageSpecialID() As Guid
        Get
            Return _PageSpecialID
        End Get
        Set(ByVal value As Guid)
            _PageSpecialID = value
        End Set
    End Property


    ''' <summary>
    ''' The reported id replaces any earlier value, so PageSpecialID reflects the most recent
    ''' confirm.
    ''' </summary>
    Private Sub PageSpecialDetail_HideScreenOk(PageSpecialID As System.Guid) Handles PageSpecialDetail.HideScreenOk
        _PageSpecialID = PageSpecialID
        Tag = "OK"
        Hide()
    End Sub

    ''' <summary>
    ''' Cancel leaves PageSpecialID unchanged, so callers rely on Tag to tell the outcomes apart.
    ''' </summary>
    Private Sub PageSpecialDetail_HideScreenCancel() Handles PageSpecialDetail.HideScreenCancel
        Tag = "CANCEL"
        Hide()
    End Sub

    Private _HideSaveAndNew As Boolean
    Property HideSaveAndNew As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            ' Hidden keeps BtnNew's space in the layout rather than collapsing it.
            If value Then
                PageSpecialDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                PageSpecialDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Width = PageSpecialDetail.Width + 13
        ' The window is 13 wider and 30 taller than the inner control; a 400 by 250 control gives
        ' 413 by 280.
        Height = PageSpecialDetail.Height + 30
    End Sub
End Class
