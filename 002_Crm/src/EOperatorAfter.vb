''' <summary>
''' The connector CriteriaWhere.Sql appends after its fragment; Nothing appends none.
''' </summary>
Public Enum EOperatorAfter
    [And] = 1
    [Or] = 2
    [Nothing] = 3
End Enum
