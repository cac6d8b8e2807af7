''' <summary>
''' Members start at 1, so a zero value matches none.
''' </summary>
Public Enum ECondition

    Equal = 1

    NotEqual = 2

    ISLike = 3

    Les = 4

    Greater = 5

    LesEqual = 6

    GreaterEqual = 7


End Enum

Public Enum EConditionAfter


    StopSql = 1
    AndSql = 2
    OrSql = 3
End Enum

Public Enum ETypeField


    TextField = 1

    NummericField = 2

    BooleanField = 3

    ComboBoxField = 4

    DateField = 5

End Enum
