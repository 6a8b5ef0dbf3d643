''' <summary>
''' Boundary period choices 0 to 3, with 0 the default.
''' </summary>
Public Enum enuMoneyZoneBoundaries
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum
