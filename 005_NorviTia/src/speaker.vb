Imports System.Speech.Synthesis
''' <summary>
''' Reads a text aloud with the system voice; a new text stops the one still being spoken.
''' </summary>
Public Class speaker
    Private Shared Synthesizer As SpeechSynthesizer

    Public Shared Sub Speak(ByVal Text As String)
        If Synthesizer Is Nothing Then Synthesizer = New SpeechSynthesizer
        Synthesizer.SpeakAsyncCancelAll()
        Synthesizer.SpeakAsync(Text)
    End Sub
End Class
