Imports System.Runtime.InteropServices

<Guid("B418FF87-16F1-4CF0-83A3-43C869001372")> Public Enum enuSymbolClass
  ''' <summary>
  ''' Values from 1 up are single bits, so classes can combine, e.g. ETF Or Optionable = 12.
  ''' </summary>
  enuInvalid = 0
  enuDefault = 1    ' ie, not a composite, not an etf
  enuGroup = 2
  enuETF = 4
  enuOptionable = 8
End Enum
