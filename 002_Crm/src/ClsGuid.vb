''' <summary>
''' Guid column values of a DataRowView in the form New Guid(...) takes.
''' </summary>
Public Class ClsGuid
    ''' <summary>
    ''' The text of a Guid, or of a Guid's text.
    ''' </summary>
    Public Shared Function ToGuid(ByVal Value As Object) As String
        Return Value.ToString
    End Function
End Class
