''' <summary>
''' Three flag values, numbered 0, 1 and 2 in declared order.
''' </summary>
Public Enum enumErrorFlag

    DuplicatdLineName
    MissingLineName
    InvalidInStop

End Enum
