''' <summary>
''' A choice of the saved-query list of a search: its name, and whether it may be saved over or
''' deleted (the first choice, no saved query, may not).
''' </summary>
Public Class QueryItem
    Public Property Name As String = ""
    Public Property Editable As Boolean

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
