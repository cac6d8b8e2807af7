Imports Microsoft.Win32

''' <summary>
''' Reads the registry, such as the start page of Internet Explorer.
''' </summary>
Public Class ClsRegistry
    ''' <summary>
    ''' The value as text, or Default when the key or the value is not there.
    ''' </summary>
    Public Shared Function RegValue(ByVal Hive As RegistryHive, ByVal KeyPath As String, ByVal ValueName As String, ByVal [Default] As String) As String
        Using Key = RegistryKey.OpenBaseKey(Hive, RegistryView.Default).OpenSubKey(KeyPath)
            If Key Is Nothing Then Return [Default]
            Return If(Key.GetValue(ValueName), [Default]).ToString
        End Using
    End Function
End Class
