''' <summary>
''' Reads an INI file, such as a .url shortcut of the Internet Explorer favorites, whose address is
''' the URL key of its [InternetShortcut] section.
''' </summary>
Public Class tlxIni
    Private ReadOnly Lines As String()

    Public Sub New(ByVal FileName As String)
        Lines = IO.File.ReadAllLines(FileName)
    End Sub

    ''' <summary>
    ''' The value of Key in Section (both in any case), or Default when there is none.
    ''' </summary>
    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
        Dim InSection As Boolean = False
        For Each Line In Lines.Select(Function(l) l.Trim)
            If Line.StartsWith("[") Then
                InSection = String.Equals(Line.Trim("["c, "]"c), Section, StringComparison.OrdinalIgnoreCase)
            ElseIf InSection AndAlso Line.Contains("=") Then
                Dim Parts = Line.Split({"="c}, 2)
                If String.Equals(Parts(0).Trim, Key, StringComparison.OrdinalIgnoreCase) Then Return Parts(1).Trim
            End If
        Next
        Return [Default]
    End Function
End Class
