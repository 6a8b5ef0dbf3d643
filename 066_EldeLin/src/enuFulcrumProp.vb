' Property identifiers for a fulcrum line, numbered from 200 upward.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("053BE80E-78C0-42C8-B62F-40A6E7B30D08")> Public Enum enuFulcrumProp

  ''' <summary>
  ''' Only the first value is explicit; the rest count up by one, so enuLinePropFulcrumWidth is 206
  ''' and enuLinePropEndTBO is 228.
  ''' </summary>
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
  ''' <summary>
  ''' A new property added after this line would take 229.
  ''' </summary>
  enuLinePropEndTBO


End Enum
