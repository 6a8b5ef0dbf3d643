' Bar periodicities. Derived chart types run from -7 (Heikin-Ashi) to -1 (volume), time-based bars
' run from 0 (ticks) to 6 (yearly), -100 is invalid and 255 means all.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("9FDD4052-9FA2-4615-AC86-02D8D0B1FA99")>
Public Enum enuPeriodicity
	enuPeriodInvalid = -100
	enuPeriodHeikinAshi = -7
	enuPeriodPointAndFigure
	enuPeriodRenko
	enuPeriodKagi
	enuPeriodThreeLineBreak
	enuPeriodRange
	enuPeriodVolume

	enuPeriodTicks
	enuPeriodMinutes
	enuPeriodDaily
	enuPeriodWeekly
	enuPeriodMonthly
	enuPeriodQuarterly
	enuPeriodYearly

	enuPeriodAll = 255
End Enum
