''' <summary>
''' Property identifiers for a fulcrum drawing. They cover the trading and fulcrum cushions, the
''' fulcrum line, anchor dates and prices, activation and expiry, and trading parameters. The codes
''' are consecutive from &amp;HC8 (200) to &amp;HE4 (228).
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("C67C0637-3E16-41B3-A26A-8DD688097D3D")> _
Public Enum enuFulcrumProp

    enuLinePropTradingCushionWidth = &HC8
    enuLinePropTradingCushionColor = &HC9
    enuLinePropTradingCushionStyle = &HCA
    enuLinePropFulcrumCushionWidth = &HCB
    enuLinePropFulcrumCushionColor = &HCC
    enuLinePropFulcrumCushionStyle = &HCD
    enuLinePropFulcrumWidth = &HCE
    enuLinePropFulcrumColor = &HCF
    enuLinePropFulcrumStyle = &HD0
    enuLinePropDate1 = &HD1
    enuLinePropDate2 = &HD2
    enuLinePropDateMid = &HD3
    enuLinePropPrice1 = &HD4
    enuLinePropPrice2 = &HD5
    enuLinePropPriceMid = &HD6
    enuLinePropTag = &HD7
    ''' <summary>
    ''' Cushion values, units and active flags sit at 216 to 221, apart from the cushion widths,
    ''' colors and styles at 200 to 205. Every member has an explicit code, so a new property needs
    ''' an unused code above 228.
    ''' </summary>
    enuLinePropTradingCushion = &HD8
    enuLinePropFulcrumCushion = &HD9
    enuLinePropTradingCushionUnit = &HDA
    enuLinePropFulcrumCushionUnit = &HDB
    enuLinePropTradingCushionActive = &HDC
    enuLinePropFulcrumCushionActive = &HDD
    enuLinePropATRPeriods = &HDE
    enuLinePropTradeCondition = &HDF
    enuLinePropDateActivated = &HE0
    enuLinePropDateExpired = &HE1
    enuLinePropExpired = &HE2
    enuLinePropEditingTradingParams = &HE3
    enuLinePropEndTBO = &HE4

End Enum
