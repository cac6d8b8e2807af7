' Hosts the WindowsProgramDetail control in a screen sized around it and passes the control's
' outcome back to the caller. The caller sets WindowsProgram, and DefaulValues when adding, then
' calls StatusUpdate or StatusAddNew, which hand those values to the inner control before it shows
' a record. When the inner control raises HideScreenOk, the ID it reports goes into
' WindowProgramID and Tag becomes "OK". Cancelling through the control, through CancelClick or
' with Escape sets Tag to "CANCEL". The screen is only hidden, so the caller reads Tag and
' WindowProgramID afterwards.
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ScrWindowsProgramDetail.xaml
''' </summary>
Partial Public Class ScrWindowsProgramDetail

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
        Width = WindowsProgramDetail.Width + 15
        ' The screen takes its size from the inner control's declared size plus a fixed margin of
        ' 15 across and 30 down. This only works after InitializeComponent, which creates
        ' WindowsProgramDetail.
        Height = WindowsProgramDetail.Height + 30

    End Sub

    Private _WindowsProgram As Crm.ClsWindowsProgram
    Public Property WindowsProgram() As Crm.ClsWindowsProgram
        Get
            Return _WindowsProgram
        End Get
        Set(ByVal value As Crm.ClsWindowsProgram)
            _WindowsProgram = value
        End Set
    End Property

    Private status As Mode
    Public Sub StatusUpdate(ByVal WindowProgramID As Guid)
        ' WindowsProgram must be set before this call, because it is handed to the inner control
        ' before the record with this ID is shown.
        WindowsProgramDetail.WindowsProgram = WindowsProgram
        WindowsProgramDetail.ShowForUpdate(WindowProgramID)
    End Sub

    Public Sub StatusAddNew()
        status = Mode.Addnew
        WindowsProgramDetail.WindowsProgram = WindowsProgram
        WindowsProgramDetail.DefaulValues = DefaulValues
        WindowsProgramDetail.ShowForAddNew()
    End Sub

    Private _WindowProgramID As New Guid
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal value As Guid)
            _WindowProgramID = value
        End Set
    End Property

    Private Sub WindowsProgramDetail_HideScreenOk(ByVal WindowProgramID As System.Guid) Handles WindowsProgramDetail.HideScreenOk
        _WindowProgramID = WindowProgramID
        Tag = "OK"
        Hide()
    End Sub

    Private Sub WindowsProgramDetail_HideScreenCancel() Handles WindowsProgramDetail.HideScreenCancel
        CancelClick()
    End Sub

    ''' <summary>
    ''' The caller can also call this directly to dismiss the screen as cancelled. Tag "CANCEL"
    ''' separates this path from the OK path.
    ''' </summary>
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
                ' Hidden keeps the button's space in the layout, so the remaining buttons do not
                ' shift.
                WindowsProgramDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                WindowsProgramDetail.BtnNew.Visibility = Windows.Visibility.Visible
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
