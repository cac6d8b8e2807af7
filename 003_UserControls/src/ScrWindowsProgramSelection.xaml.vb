' Lets the user pick one windows program from the WindowsProgram list control. The control is
' loaded while the screen is being built, and several of its parts are collapsed for this
' selection use. The OK button, the Enter key and clicking an item all go through OkClick. OkClick
' acts only when an item is selected: it stores the selected ID in WindowProgramID, sets ReturnOk
' and hides the screen. Cancel and Escape set ReturnOk to False and hide the screen, so the caller
' checks ReturnOk before using WindowProgramID.
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ScrWindowsProgramSelection.xaml
''' </summary>
Partial Public Class ScrWindowsProgramSelection

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        WindowsProgram.Load()
        ' Collapsed removes these parts of the list control from the layout entirely, so they take
        ' no space on this screen.
        WindowsProgram.Rmatagrid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmTRatagrid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmICOatagrid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.SepTRHide.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmTRHid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.SepHide.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmHid.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.SepICOHide.Visibility = Windows.Visibility.Collapsed
        WindowsProgram.RmICOHid.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click

        OkClick()

    End Sub

    Public Sub OkClick()

        ' Without a selection, OK, Enter and item clicks leave the screen open and leave
        ' WindowProgramID and ReturnOk unchanged.
        If WindowsProgram.IsItemSelected = True Then
            WindowProgramID = WindowsProgram.GetWindowProgramID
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


    Private _WindowProgramID As New Guid
    Public Property WindowProgramID() As Guid
        Get
            Return _WindowProgramID
        End Get
        Set(ByVal value As Guid)
            _WindowProgramID = value
        End Set
    End Property

    ''' <summary>
    ''' The filter string goes unchanged to the list control's ExtraFilter; that control decides how
    ''' it narrows the list.
    ''' </summary>
    Public Sub Extrafilter(ByVal filter As String)
        WindowsProgram.ExtraFilter = filter
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click

        CancelClick()

    End Sub

    Public Sub CancelClick()
        ReturnOk = False

        Hide()

    End Sub

    Private Sub WindowsProgram_ClickItem(ByVal WindowProgramID As System.Guid) Handles WindowsProgram.ClickItem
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
