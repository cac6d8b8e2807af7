''' <summary>
''' The comparison a Simple criterion uses: Is gives =, IsNot gives &lt;&gt;.
''' </summary>
Public Enum EOperatorSQL
    [Is] = 1
    [IsNot] = 2
End Enum
