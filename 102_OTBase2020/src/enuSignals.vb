Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' Each member is a single bit, so several can be set at once, e.g. Long Or PendingLong = 4097.
''' </summary>
<Guid("63B4ED61-E616-423B-AFDD-720B3FF81917")>
Public Enum enuSignals
	enuSignalsNone = 0
	enuSignalsLong = 1
	enuSignalsShort = 2
	enuSignalsExit = 4

	''' <summary>
	''' Bits 9 and 10.
	''' </summary>
	enuSignalsReinforcingLong = 512
	enuSignalsReinforcingShort = 1024

	'The values in these items are number 4 bits to the left of short end of scale
	'signals, so ensure none of the short signals are =<65535 (except exit = 2048)
	enuSignalsTradingLong = 16384
	''' <summary>
	''' TradingLong is bit 14 and TradingShort bit 15.
	''' </summary>
	enuSignalsTradingShort = 32768

	'Pending signals are defined at the beginning of scale, to avoid conflict with
	' short signals. ANDing with long or short indicates.
	enuSignalsPendingLong = 4096
	enuSignalsPendingShort = 8192
	''' <summary>
	''' PendingExit is bit 11, below PendingLong (bit 12) and PendingShort (bit 13); 4096 And 1 = 0,
	''' so a pending long is tested against PendingLong itself.
	''' </summary>
	enuSignalsPendingExit = 2048

	''' <summary>
	''' Bits 28 and 29; bits 16 to 27 carry no member here.
	''' </summary>
	enuSignalsPartialBuy = 268435456
	enuSignalsPartialSell = 536870912
End Enum
