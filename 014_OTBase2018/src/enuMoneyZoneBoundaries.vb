''' <summary>
''' Determine whether to break aggregation total by Weekly, Monthly or Quarterly
''' </summary>
Public Enum enuMoneyZoneBoundaries
    ''' <summary>
    ''' Implicit values run from 0 to 3, and enuDefault is also the zero default.
    ''' </summary>
    enuDefault
    enuWeekly
    enuMonthly
    enuQuartly
End Enum
