Option Strict Off
Option Explicit On

Imports EldeLin.CGlobals
Imports EldeLin
Imports OSUtility.CGlobals

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Seasonality"

	''' <summary>
	''' Each comparison period maps to the periodicity of one step ahead, e.g. next week to weekly.
	''' </summary>
	Private Shared Function GetSeasonalityFloatingPeriod(ByVal nPeriod As enuSeasonalityFloatingPeriod) As EldeLin.enuPeriodicity
		Select Case nPeriod
			Case enuSeasonalityFloatingPeriod.SAME_DAY_NEXT_MONTH
				Return EldeLin.enuPeriodicity.MONTHLY
			Case enuSeasonalityFloatingPeriod.SAME_DAY_NEXT_YEAR
				Return EldeLin.enuPeriodicity.YEARLY
			Case enuSeasonalityFloatingPeriod.SAME_DAY_NEXT_WEEK
				Return EldeLin.enuPeriodicity.WEEKLY
			Case enuSeasonalityFloatingPeriod.NEXT_DAY
				Return EldeLin.enuPeriodicity.DAILY
			Case enuSeasonalityFloatingPeriod.NEXT_HOUR
				Return EldeLin.enuPeriodicity.HOURLY
			Case Else
				' Any unlisted value throws, including numbers cast into the enum; CStr gives the
				' numeric value, not the member name.
				Throw New System.ApplicationException("Invalid seasonality period: " & CStr(nPeriod))
		End Select
	End Function


#End Region

End Class
