''' <summary>
''' The logon of a user (in Clouds' ScreenLogon): his logon and password are checked against the
''' users (ClsUsers.CheckLogon); HideScreenOk gives the user who logged on.
''' </summary>
Public Class CtrlScreenPassWordDetail
    Public Event HideScreenOk(ByVal UserID As Guid)
    Public Event HideScreenCancel()

    ''' <summary>
    ''' Shows the logon of the user to log on, so only his password is asked.
    ''' </summary>
    Public Sub setLogon(ByVal Logon As String)
        TxtLogon.Text = Logon
        TxtPassWord.Focus()
    End Sub

    Private Sub BtnOK_Click() Handles BtnOK.Click
        Dim User As New Crm.ClsUsers
        If User.CheckLogon(TxtLogon.Text, TxtPassWord.Password) Then
            RaiseEvent HideScreenOk(User.UserID)
        Else
            NorviTia.clsMessageBox.MessageBoxOK("The logon or the password is wrong.", "Log on", Window.GetWindow(Me))
            TxtPassWord.Focus()
        End If
    End Sub

    Private Sub BtnCancel_Click() Handles BtnCancel.Click
        RaiseEvent HideScreenCancel()
    End Sub
End Class
