''' <summary>
''' Timeframe choices 0 to 2; a default 0 is daily.
''' </summary>
Public Enum enuTimeframesToVote
    enuTFDaily = 0
    enuTFHourly = 1
    enuTFIntraday = 2
End Enum
