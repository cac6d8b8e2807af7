' Generates a random key and IV for DES, RC2, Rijndael and TripleDES in turn, Base64-encodes each,
' and formats them as VB array source text.
Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Public Class generate
    Public Key As String
    Public IV As String

    Sub a()

        Dim algoNames() As String = {"DES", "RC2", "Rijndael", "TripleDES"}
        Dim DevKey As New Text.StringBuilder
        Dim DevIV As New Text.StringBuilder
        DevKey.Append("Dim b64Keys() As String = { _" & vbCrLf)
        DevIV.Append(vbCrLf & "Dim b64IVs() As String = { _" & vbCrLf)
        Dim sep As String = ", _" & vbCrLf
        For i As Integer = 0 To 3
            Dim alg As SymmetricAlgorithm = SymmetricAlgorithm.Create(algoNames(i))

            'גנרירן דשא IV ()  key 
            alg.GenerateIV()
            alg.GenerateKey()
            ' Overwritten on each pass, so after a runs, Key and IV hold only the TripleDES
            ' values.
            Key = Convert.ToBase64String(alg.Key)
            IV = Convert.ToBase64String(alg.IV)

            DevKey.AppendFormat(vbTab & """" & Key & """" & sep)
            DevIV.AppendFormat(vbTab & """" & IV & """" & sep)
            ' Before the last algorithm the separator loses its comma and line continuation, so
            ' the final array entry ends with a space.
            If i = 2 Then
                sep = " "
            End If
        Next
    End Sub

    Public Function StrToByteArray(ByVal str As String) As Byte()
        ' ASCII encoding turns every non-ASCII character into "?".
        Dim encoding As New System.Text.ASCIIEncoding()
        Return encoding.GetBytes(str)
    End Function
End Class
