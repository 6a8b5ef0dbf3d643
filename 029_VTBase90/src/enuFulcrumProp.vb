''' <summary>
''' Property ids for a fulcrum drawing. They start at 200 and count up by one to 228, so they do not
''' overlap the 0 to 12 of enuOutRangeProp or the 0 to 19 of enuTargetProp. The blank lines only
''' group members and skip no values, so inserting a member shifts every later number.
''' </summary>
<System.Runtime.InteropServices.Guid("80B49D5B-9730-4DD8-BC34-63ADDD18EDBF")> _
Public Enum enuFulcrumProp
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor
    enuLinePropTradingCushionStyle
    enuLinePropFulcrumCushionWidth
    enuLinePropFulcrumCushionColor
    enuLinePropFulcrumCushionStyle
    enuLinePropFulcrumWidth
    enuLinePropFulcrumColor
    enuLinePropFulcrumStyle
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
    enuLinePropEditingTradingParams
    enuLinePropEndTBO
End Enum
