' Shows a message window whose buttons depend on the box style, and reports the user's choice
' through Tag instead of a dialog result. The constructor sets the captions and which buttons
' show. Button clicks, Escape and Return all go through the two hide methods, which write "OK" or
' "CANCEL" into Tag. Loaded then sizes the window to the text panel. The window is hidden rather
' than closed, so the object stays alive for the caller to read Tag.
Imports System.Windows

Partial Public Class msgboxxaml
    Inherits Window

    Public Sub New(ByVal Message As String, ByVal Title As String, ByVal BoxStype As IboxStyle)

        InitializeComponent()

        Me.Title = Title

        Select Case BoxStype
            Case IboxStyle.OK, IboxStyle.Alert
                BtnCancel.Visibility = System.Windows.Visibility.Hidden
                BtnOk.ButtonType = ButtonStyle.Ok
                ' A Hidden element still takes up layout space, so the width is also set to zero
                ' to take the Cancel button out of the layout.
                BtnCancel.Width = 0
            Case IboxStyle.OkCancel
                BtnCancel.Visibility = System.Windows.Visibility.Visible
                BtnOk.ButtonType = ButtonStyle.Ok
                BtnCancel.ButtonType = ButtonStyle.Cancel
            Case IboxStyle.YesNo
                BtnCancel.Visibility = System.Windows.Visibility.Visible
                BtnOk.ButtonType = ButtonStyle.Yes
                BtnCancel.ButtonType = ButtonStyle.no

        End Select

        TxtTitle.Text = Title
        TxtText.Text = Message

    End Sub

    Private Sub Button_AccessKeyPressed(ByVal sender As System.Object, ByVal e As System.Windows.Input.AccessKeyPressedEventArgs)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        HideWindowOK()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        HideWindowCancel()
    End Sub

    Public Sub HideWindowOK()
        Me.Tag = "OK"
        Me.Hide()

    End Sub

    Public Sub HideWindowCancel()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub

    Private Sub msgboxxaml_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' These keys work with every box style, so Escape yields "CANCEL" even on an OK or Alert
        ' box that shows no Cancel button.
        If e.Key = System.Windows.Input.Key.Escape Then Me.HideWindowCancel()
        If e.Key = System.Windows.Input.Key.Return Then Me.HideWindowOK()

    End Sub

    Private Sub msgboxxaml_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' ActualHeight is only known once layout has run, which is why this is done in Loaded. For
        ' example, a 100-pixel panel gives a height of 150.
        Me.Height = 30 + Pnltxt.ActualHeight + 20
    End Sub

    Private Sub msgboxxaml_PreviewMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseDoubleClick

    End Sub
End Class
