''' <summary>
''' Widths of the search rows: one column each for field, condition, value, AND/OR and delete.
''' </summary>
Public Class ClsLayout
    Public Shared width_Fields As Integer = 150
    Public Shared width_Condition As Integer = 60
    Public Shared width_Value As Integer = 150
    Public Shared width_Condition_after As Integer = 60
    Public Shared width_Delete As Integer = 70
    Public Shared width_Add As Integer = 50
    Public Shared Width_ColumnDefinition As New ArrayList From {width_Fields, width_Condition, width_Value, width_Condition_after, width_Delete}
End Class
