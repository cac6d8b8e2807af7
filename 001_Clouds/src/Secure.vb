Imports Microsoft.Win32

''' <summary>
''' The browser's warnings when a page crosses between a secure and an insecure connection or sends
''' a certificate that does not fit: SetOff switches them off for a page of a secured connection,
''' SetToOriginal puts back what the user had.
''' </summary>
Public Class Secure
    Private Const Settings As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings"
    Private ReadOnly Warnings As String() = {"WarnonZoneCrossing", "WarnonBadCertRecving"}
    Private ReadOnly Original As New Dictionary(Of String, Object)

    Public Sub SetOff()
        Using Key = Registry.CurrentUser.CreateSubKey(Settings)
            For Each Warning In Warnings
                If Not Original.ContainsKey(Warning) Then Original(Warning) = Key.GetValue(Warning)
                Key.SetValue(Warning, 0, RegistryValueKind.DWord)
            Next
        End Using
    End Sub

    Public Sub SetToOriginal()
        Using Key = Registry.CurrentUser.CreateSubKey(Settings)
            For Each Warning In Original
                If Warning.Value Is Nothing Then
                    Key.DeleteValue(Warning.Key, False)
                Else
                    Key.SetValue(Warning.Key, Warning.Value, RegistryValueKind.DWord)
                End If
            Next
        End Using
        Original.Clear()
    End Sub
End Class
