Imports System.Windows
Imports System.Windows.Forms

Public Class Nummeric

    Private Sub TextBox1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox1.KeyDown

        ' This checks only the last character of the key name, so D5 and NumPad5 both pass.
        ' Back and the comma, period and decimal keys are also let through.
        ' Any other key, including Tab, is swallowed.
        If InStr(1, "1234567890,.", Right(e.Key.ToString, 1)) = 0 _
            AndAlso e.Key <> System.Windows.Input.Key.Back _
            AndAlso e.Key <> System.Windows.Input.Key.OemComma _
            AndAlso e.Key <> System.Windows.Input.Key.OemPeriod _
            AndAlso e.Key <> System.Windows.Input.Key.Decimal Then
            e.Handled = True
        Else

            e.Handled = False
        End If
    End Sub

    Public Property Text() As String
        Get
            Return TextBox1.Text
        End Get

        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

End Class
