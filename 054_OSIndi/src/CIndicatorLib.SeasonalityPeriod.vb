' Translates a seasonality floating period into the matching EldeLin periodicity and throws for
' any value outside the four handled cases.
Option Strict Off
Option Explicit On

Imports EldeLin.CGlobals
Imports EldeLin
Imports OSUtility.CGlobals

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Seasonality"

	''' <summary>
	''' Monthly, yearly, weekly and daily each map one-to-one onto the same-named periodicity.
	''' </summary>
	Private Shared Function GetSeasonalityFloatingPeriod(ByVal nPeriod As enuSeasonalityFloatingPeriod) As EldeLin.enuPeriodicity
		Select Case nPeriod
			Case enuSeasonalityFloatingPeriod.enuMonthly
				Return EldeLin.enuPeriodicity.enuPeriodMonthly
			Case enuSeasonalityFloatingPeriod.enuYearly
				Return EldeLin.enuPeriodicity.enuPeriodYearly
			Case enuSeasonalityFloatingPeriod.enuWeekly
				Return EldeLin.enuPeriodicity.enuPeriodWeekly
			Case enuSeasonalityFloatingPeriod.enuDaily
				Return EldeLin.enuPeriodicity.enuPeriodDaily
			Case Else
				' CStr on an enum yields its underlying number, so the message shows the raw
				' value.
				Throw New System.ApplicationException("Invalid seasonality period: " & CStr(nPeriod))
		End Select
	End Function


#End Region

End Class
