' Shows a modal msgboxxaml window and turns the user's answer into a Boolean, after first passing
' the same text to speaker.Speak. The overloads that take an owner centre the window on that
' owner; the others leave placement to the window's defaults. The answer is read from the window's
' Tag after ShowDialog returns.
Imports System.Windows
Public Class clsMessageBox
    Public Shared Function MessageBoxOK(ByVal txt As String, ByVal Title As String, ByVal TheOwner As Window) As Boolean
        speaker.Speak(txt)
        Dim ib As New msgboxxaml(txt, Title, IboxStyle.OK)
        ib.Owner = TheOwner
        ib.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ' The result does not depend on how the window is closed, so this always returns True.
        ib.ShowDialog()
        Return True
    End Function

    Public Shared Function MessageBoxOkCancel(ByVal txt As String, ByVal Title As String) As Boolean
        speaker.Speak(txt)
        Dim ib As New msgboxxaml(txt, Title, IboxStyle.OkCancel)
        ib.ShowDialog()
        ' True only when the closed window's Tag equals "OK"; any other Tag value gives False.
        If ib.Tag = "OK" Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Shared Function MessageBoxYesNo(ByVal txt As String, ByVal Title As String, ByVal TheOwner As Window) As Boolean
        speaker.Speak(txt)
        Dim ib As New msgboxxaml(txt, Title, IboxStyle.YesNo)
        ib.Owner = TheOwner
        ib.WindowStartupLocation = WindowStartupLocation.CenterOwner
        ib.ShowDialog()
        ' A Yes answer is recognised only through a Tag of "OK", the same as in the OK/Cancel
        ' case.
        If ib.Tag = "OK" Then
            Return True
        Else
            Return False
        End If

    End Function


    Public Shared Function MessageBoxYesNo(ByVal txt As String, ByVal Title As String) As Boolean
        speaker.Speak(txt)
        Dim ib As New msgboxxaml(txt, Title, IboxStyle.YesNo)
        ib.ShowDialog()
        If ib.Tag = "OK" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
