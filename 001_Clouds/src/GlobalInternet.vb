Imports System.Web
Imports System.Windows
Imports CommonLib
Imports System.Windows.Markup
Imports mshtml
Imports [Global]
Imports [Global].[Global]


Module GlobalInternet

    Public firstCheck As Boolean = False
    ''' <summary>
    ''' Handles callto:, mailto: and speak: links itself, matching the prefix in any case, and
    ''' returns True; any other url returns False.
    ''' </summary>
    Public Function EvaluateUrlString(ByVal url As String, ByVal txtSpeak As String) As Boolean
        ' Only %20 is decoded, so the text after speak: may contain spaces.
        url = Replace(url, "%20", " ")
        If url.ToString.ToUpper.StartsWith("CALLTO:") Then
            Dim pro As New Process
            ' Mid from position 8 drops the seven-character prefix, so "CallTo:123" opens
            ' "callto:123" through the shell.
            Call System.Diagnostics.Process.Start(New ProcessStartInfo("callto:" & Mid(url, 8)) With {.UseShellExecute = True})
            Return True
        ElseIf url.ToString.ToUpper.StartsWith("MAILTO:") Then
            Dim pro As New Process
            Call System.Diagnostics.Process.Start(New ProcessStartInfo("mailto:" & Mid(url, 8)) With {.UseShellExecute = True})
            Return True
        ElseIf url.ToString.ToUpper.StartsWith("SPEAK:") Then

            Dim MySpeak As New Speech.Synthesis.SpeechSynthesizer
            ' Disposes the synthesizer once the asynchronous speech ends, since no other reference
            ' to it is kept.
            AddHandler MySpeak.SpeakCompleted, Sub(s, e) DirectCast(s, Speech.Synthesis.SpeechSynthesizer).Dispose()
            If Not Mid(url, 7) = "" Then
                MySpeak.SpeakAsync(Mid(url, 7))
            Else
                MySpeak.SpeakAsync(txtSpeak)
            End If


            Return True
        Else
            Return False
        End If
    End Function

   
End Module
