<System.Runtime.InteropServices.GuidAttribute("F54E7648-B8D6-4E8F-BF8B-6A6D7F6A0ACA")> _
 Public Enum enuHigherTimeframesMethod

    ''' <summary>
    ''' Zero marks an unset method, and the usable methods are 1 to 3, so reject zero before
    ''' choosing how to fill higher timeframe bars.
    ''' </summary>
    enuInvalid = 0

    enuAlign = 1
    ''' <summary>
    ''' remaining data of the current bar for the higher timeframe data is ignored
    ''' if the user selects to use the previous completed bar for MCST plots
    ''' </summary>
    enuUsePreviousBar = 2
    ''' <summary>
    ''' remaining data of the current bar for the higher timeframe data is used
    ''' as if the bar were completed for all intermediate bars that occur in the
    ''' middle of the higher timeframe bar
    ''' </summary>
    enuUseCurrentBar = 3
End Enum
