''' <summary>
''' Supplies Logon, PassWrd and Hint for a target. The constructor's values are kept unless LogonID
''' starts with "USER:" in any case; then the rest, such as "Bank" from "user:Bank", names a stored
''' password entry of the current user, which SetVariables copies in. If no entry is found, a
''' prefilled dialog for adding one opens; its entry is read on Tag "OK", and otherwise Logon and
''' PassWrd are cleared.
''' </summary>
Public Class getLogon
    Private UserPassWord As New Crm.ClsPsWds
    Private Function SetVariables(ByVal Loguser As String) As Boolean
        ' Doubles single quotes so the name stays one literal in the filter; with no match, the
        ' function returns False by default.
        Dim MyPsWds As DataView = UserPassWord.GetListPsWds(" UserID = {guid {" & user.UserID.ToString & "}} And PassWordName = '" & Replace(Loguser, "'", "''") & "'")

        If MyPsWds.Count > 0 Then
            UserPassWord.Fetch(MyPsWds(0)("PsWdID"))
            Logon = UserPassWord.LogonID
            PassWrd = UserPassWord.Pswd
            Hint = UserPassWord.Hint
            Return True
        End If

    End Function
    Public Sub New(ByVal LogonID As String, ByVal psw As String, ByVal title As String, ByVal hintPassword As String)
        PassWrd = psw
        Logon = LogonID
        Hint = hintPassword

        If Left(LogonID, 5).ToUpper = "USER:" Then
            Dim loguser As String = Mid(Logon, 6)
            If SetVariables(loguser) Then Exit Sub
            Dim ScrPsWdsDetail As New UserControls.ScrPsWdsDetail

            ScrPsWdsDetail.Title = "Please Enter the logon and password for " & title
            ScrPsWdsDetail.PsWds = UserPassWord
            ScrPsWdsDetail.DefaulValues.Add("UserID", user.UserID)
            ScrPsWdsDetail.DefaulValues.Add("PassWordName", loguser)
            ScrPsWdsDetail.StatusAddNew()
            ScrPsWdsDetail.ShowDialog()
            If ScrPsWdsDetail.Tag = "OK" Then
                SetVariables(loguser)
                Exit Sub
            Else
                PassWrd = ""
                Logon = ""
            End If
        End If
    End Sub

    Public Property PassWrd As String
    Public Property Logon As String
    Public Property Hint As String

End Class
