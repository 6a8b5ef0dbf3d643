''' <summary>
''' Visibility choices 0 to 2; a default 0 shows everything.
''' </summary>
Public Enum enuRangeVisibleType
    enuShowAll
    enuShowRange
    enuShowFormation
End Enum
