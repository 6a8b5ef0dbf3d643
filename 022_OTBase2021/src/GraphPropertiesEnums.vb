Imports System.Runtime.InteropServices

''' <summary>
''' Used to categorize the PropertyGrid content.
''' </summary>
''' <remarks>
''' </remarks>
<GuidAttribute("A6D1F637-BB1D-4832-9148-B07C8EEF6CFB")>
Public Enum enuGraphProp
    enuGraphPropChartZone = -9999 'Ensures the GraphProp values do not overlap with the linemode values to support enuLineProp)
    ''' <summary>
    ''' Values count up from -9999, so enuGraphPropShowAcrossAllTimeframes is -9992.
    ''' </summary>
    enuGraphPropDataPeriod
    enuGraphPropDataCompression
    enuGraphType
    enuGraphActive
    enuGraphPoints
    enuGraphTPExchange
    'sub version 3.8 Add ability to display graph object on all time frames
    enuGraphPropShowAcrossAllTimeframes
End Enum

'Values here may be added to the existing ones but may not be deleted neither modified
<GuidAttribute("899A2BBB-5124-4AD3-84A6-FC31CA209420")>
Public Enum enuFulcrumProp
    ''' <summary>
    ''' &amp;HC8 is 200; the members after it count on to enuLinePropEndTBO at 228. Any
    ''' insertion above the last member renumbers the rest.
    ''' </summary>
    enuLinePropTradingCushionWidth = &HC8
    enuLinePropTradingCushionColor
    enuLinePropTradingCushionStyle
    enuLinePropFulcrumCushionWidth
    enuLinePropFulcrumCushionColor
    enuLinePropFulcrumCushionStyle
    enuLinePropFulcrumWidth
    enuLinePropFulcrumColor
    enuLinePropFulcrumStyle
    ''' <summary>
    ''' enuLinePropDate1 is 209 here but 3 in enuOutRangeProp; the same name does not mean the
    ''' same value.
    ''' </summary>
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropDateMid
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceMid
    enuLinePropTag
    enuLinePropTradingCushion
    enuLinePropFulcrumCushion
    enuLinePropTradingCushionUnit
    enuLinePropFulcrumCushionUnit
    enuLinePropTradingCushionActive
    enuLinePropFulcrumCushionActive
    enuLinePropATRPeriods
    enuLinePropTradeCondition
    enuLinePropDateActivated
    enuLinePropDateExpired
    enuLinePropExpired
    'sub version 3.8  Ability to edit the fulcrum properties in the Property Grid    
    enuLinePropEditingTradingParams
    enuLinePropEndTBO
End Enum
