Imports System.Runtime.InteropServices

''' <summary>
''' Trading session kinds. Invalid is 0, the default of an unset field.
''' </summary>
<Guid("1C776385-A885-429D-802E-18136F960EFF")> Public Enum enuTradingSession
    enuInvalid = 0
    enuRTH = 1
    enuPreMarket = 2
    enuPostMarket = 3
End Enum
