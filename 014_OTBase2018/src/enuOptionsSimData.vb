''' <summary>
''' how to interpret inputs used to simulations
''' in general for the case of options data
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("E26FBF7D-BEDC-4F58-81DA-F4CB7DE96509")> _
Public Enum enuOptionsSimData

    ''' <summary>
    ''' enuModeling - data is taken from MISYMBOLHIST with opening stock price
    '''               enuPSDTCOpen as the opening premium
    '''               OHLC info in the option data points is artificially modeled
    '''               as a baseline algorithm
    ''' </summary>
    enuModeling = 1
    ''' <summary>
    ''' Values start at 1, so zero is not a valid mode; reject it before reading option data.
    ''' </summary>
    enuActualLast = 2
    enuActualBidAsk = 3
    enuMeanBidAsk = 4
End Enum
' Enum enuOptionsSimData
