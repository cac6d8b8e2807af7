''' <summary>
''' The text of the upload's wait message, the binding source of txtWait.
''' </summary>
Public Class TxtClass
    Public Property MyName As String = ""
End Class
