Imports System.Runtime.InteropServices

<Guid("B9530BF8-1278-4DAE-B99F-D02CD63BC85B")> Public Enum enuSignals
  enuSignalsNone = 0
'entry orders
  enuSignalsLong = 1
  enuSignalsShort = 2
'exit orders
  enuSignalsExit = 4
' these are used for local variables to track reinforcing signals, but they
' dont mean anything in the overall model of the enuorderplan
' we could rework it to add these.
  enuSignalsReinforcingLong = 512
  enuSignalsReinforcingShort = 1024
'signal status values -- these values cannot coexist with entry..exit !
  enuSignalsTradingLong = 16384
  enuSignalsTradingShort = 32768
  enuSignalsPendingLong = 4096
  enuSignalsPendingShort = 8192
  enuSignalsPendingExit = 2048
End Enum
