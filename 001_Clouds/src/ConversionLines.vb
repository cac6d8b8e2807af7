' Turns a short HTML-like string into a WPF Span. After line breaks are removed and the text
' trimmed, each pass of the loop consumes the leading tag of zin: text before the tag becomes a
' plain Run, and whatever follows the last tag is added as a plain Run.
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes

Module ConversionLines
    Function Convert(ByVal txt As String) As Span
        Dim bFoundHtml As Boolean
        Dim sp As New Span
        txt = Replace(txt, Chr(13), "")
        txt = Replace(txt, Chr(10), "")
        txt = Trim(txt)
        sp.Inlines.Clear()
        Dim testcolor As Color
        ' pos stays 1 because zin is shortened after each tag, so every search starts at the head
        ' of what is left.
        Dim pos As Integer = 1
        Dim zin As String = txt
        Do
            Dim openPos As Integer = InStr(pos, zin, "<")
            If openPos <> 0 Then
                Dim closePos As Integer = InStr(openPos + 1, zin, ">")
                ' nextOpenPos and nextclosePos bound the closing tag. For "Hi <b>there</b> you"
                ' they are 12 and 15, so "there" becomes a blue Bold run and zin becomes " you".
                Dim nextOpenPos As Integer = InStr(closePos + 1, zin, "</")
                Dim nextclosePos As Integer = InStr(nextOpenPos + 1, zin, ">")
                If closePos <> 0 Then
                    If openPos > 1 Then
                        bFoundHtml = True
                        sp.Inlines.Add(New Run(Strings.Left(zin, openPos - 1)))
                    End If
                    Dim tagName As String = HTMLHelper.GetTagName(Mid(zin, openPos)).ToString.ToUpper
                    Select Case tagName
                        Case "P", "BR"
                            ' A Line is added only after some text or formatted run has come
                            ' first, so a leading P or BR adds no line.
                            If bFoundHtml Then sp.Inlines.Add(New Line())
                            zin = Mid(zin, closePos + 1)
                        Case "BR", "EM", "/EM", "B"
                            bFoundHtml = True
                            Dim r As New Run
                            If nextOpenPos = 0 Then
                                nextOpenPos = Len(zin) + 1
                                nextclosePos = Len(zin)
                            End If
                            r.Foreground = Brushes.Blue
                            r.Text = Mid(zin, closePos + 1, nextOpenPos - closePos - 1)
                            sp.Inlines.Add(New Bold(r))
                            zin = Mid(zin, nextclosePos + 1)
                        Case Else
                            ' Unknown tags drop everything up to the end of the next closing tag,
                            ' including the text between the tags.
                            zin = Mid(zin, nextclosePos + 1)

                    End Select
                    If zin = "" Then Exit Do
                Else
                    sp.Inlines.Add(New Run(zin))
                    Exit Do
                End If
            Else
                sp.Inlines.Add(New Run(zin))
                Exit Do
            End If
        Loop
        Return sp
    End Function

End Module
