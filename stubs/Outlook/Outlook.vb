' Stand-in for Outlook (a host program that can't be had): CommonFunctions' mail code runs
' against it, and the mail it builds is shown in a message box instead of opened in Outlook.
Public Enum OlItemType
    olMailItem = 0
End Enum

Public Enum OlAttachmentType
    olByValue = 1
End Enum

Public Class Application
    Public Function CreateItem(ByVal ItemType As OlItemType) As MailItem
        Return New MailItem
    End Function
End Class

Public Class Attachments
    Inherits List(Of String)
    Public Overloads Sub Add(ByVal Source As String, ByVal Type As OlAttachmentType, ByVal Position As Integer, ByVal DisplayName As String)
        MyBase.Add(Source)
    End Sub
End Class

Public Class MailItem
    Public Property [To] As String
    Public Property Subject As String
    Public Property Body As String
    Public Property CC As String
    Public ReadOnly Property Attachments As New Attachments

    Public Sub Display(ByVal Modal As Boolean)
        Show("Outlook is not available; this mail was not opened.")
    End Sub

    Public Sub Send()
        Show("Outlook is not available; this mail was not sent.")
    End Sub

    Private Sub Show(ByVal Title As String)
        System.Windows.MessageBox.Show("To: " & [To] & vbCrLf & "CC: " & CC & vbCrLf & "Subject: " & Subject & vbCrLf & "Attachments: " & String.Join(", ", Attachments) & vbCrLf & vbCrLf & Body, Title)
    End Sub
End Class
