''' <summary>
''' Selects which shape of fragment CriteriaWhere.Sql builds for a criterion.
''' </summary>
Public Enum EWhereType
    Simple = 1
    InWhere = 2
    InWhere2 = 3
End Enum
