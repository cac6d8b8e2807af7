''' <summary>
''' Decoder of the strings the code hides (upload's vendor server). No key ships with the
''' program, so nothing is decoded: DecryptString gives back an empty string.
''' </summary>
Public Class CryptoCore
    Public Function DecryptString(ByVal Value As String) As String
        Return ""
    End Function
End Class
