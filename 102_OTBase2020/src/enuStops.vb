' Stop kinds, each a multiple of 16 from 16 to 496, so the low four bits of every value are clear.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("81BA9504-E177-44AD-B2BD-23510252E612")>
Public Enum enuStops
	enuStopReversing = 16
	enuStopSystemDefined = 32
	enuStopFixedLoss = 48
	enuStopLossPivot = 64
	enuStopInactivity = 80
	enuStopFixedProfit = 96
	enuStopProfitPivot = 112
	enuStopProfitTrail = 128
	enuStopBreakEven = 144
	''' <summary>
	''' Values jump from 144 to 224 here and from 448 to 496 at the end. A new stop kind keeps the
	''' pattern only if it takes an unused multiple of 16.
	''' </summary>
	enuStopTrailPivot = 224
	enuStopNextPivot = 240
	enuStopMovAvgXOver = 256
	enuStop2MovAvgXOver = 272
	enuStopOptionStrike = 288
	enuStopEights = 304
	enuStopUserDefined = 320
	enuStopNBar = 336
	enuStopTimeBoundary = 352
	enuStopOptionExpiration = 368
	enuStopPositionFixedLoss = 384
	enuStopPositionFixedProfit = 400
    enuStopPositionTrailing = 416
    enuStopTRADEPLAN = 432
    enuStopGENERATED = 448
    enuStopEndOfData = 496
End Enum
