' Seasonality periodicities from quarterly 0, through week, day and hour positions within a larger
' span, to hour of day 7.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("1921562B-17F6-484F-B1A1-2C7FFE3BA034")>
Public Enum enuSeasonalityPeriodicity
	enuSeasonalityQuarterly = 0
	enuSeasonalityMonthly = 1
	enuSeasonalityWeekOfYear = 2
	enuSeasonalityWeekOfQuarter = 3
	enuSeasonalityDayOfMonth = 4
	enuSeasonalityDayOfWeek = 5
	enuSeasonalityHourOfWeek = 6
    enuSeasonalityHourOfDay = 7
End Enum
