''' <summary>
''' Item of a search value list: the combo shows text (DisplayMemberPath "text") and the query
''' uses ID.
''' </summary>
Public Class ClsTextID
    Public Property text() As String
    Public Property ID() As String
End Class
