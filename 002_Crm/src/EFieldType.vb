''' <summary>
''' Picks how CriteriaWhere.Sql wraps a value: quoted, bare, or as a guid literal.
''' </summary>
Public Enum EFieldType
    [String] = 1
    Nummeric = 2
    Guid = 3
End Enum
