' Declares COM-identified enums for chart properties, fundamental chart settings, auto-pattern
' list modes, chart formation and financial statement kinds. Most members take implicit values
' counted from 0 in declaration order, so each integer depends on the member's position.
Imports System.Runtime.InteropServices

''' <summary>
''' Only this enum carries ComVisible; the enums below it carry only a Guid attribute.
''' </summary>
<ComVisible(True)>
<Guid("5D778930-32BD-482c-BA7E-462E41DD4DEF")>
Public Enum enuCommonChartProp
    enuChartPropShowTitle = 0
End Enum

<Guid("EE137ACF-FF5F-43D8-9DB7-2AAD5451E138")>
Public Enum enuEquityChartProp
    ''' <summary>
    ''' Blank lines do not affect the implicit numbering, so Dates is 0, Open is 2 and Dividends is
    ''' 10. Inserting a member shifts every member after it.
    ''' </summary>
    enuEquityChartPropDates
    enuEquityChartPropAdjustedPrices

    enuEquityChartPropOpen
    enuEquityChartPropHigh
    enuEquityChartPropLow
    enuEquityChartPropClose

    enuEquityChartPropVolumePrimarySeries
    enuEquityChartPropVolumeSecondarySeries

    enuEquityChartPropPrimaryPalette1

    enuEquityChartPropSplits
    enuEquityChartPropDividends
End Enum

<Guid("8BF6748C-EFBD-47d7-AF50-3A8DC688CDE2")>
Public Enum enuEndOfDayChartProp

    enuEndOfDayChartPropWindowDisplayed
    enuEndOfDayChartPropFirstVisibleBar
    enuEndOfDayChartPropLastVisibleBar
    enuEndOfDayChartPropScaleModeLin
    enuEndOfDayChartPropProjection
    enuEndOfDayChartPropCurrentFrequency
End Enum

<Guid("95AF31F9-8953-42d5-9B52-38903CC510ED")>
Public Enum enuFundamentalChartProp
    enuFundamentalChartPropFundamentals
    enuFundamentalChartPropQuarter
    enuFundamentalChartPropYear
    enuFundamentalChartPropNumOfYear
End Enum

<Guid("e7659d40-25e0-4277-af37-ba246f4e2ac1")>
Public Enum enuAutoPatternMode
    enuAutoPatternBlackList
    enuAutoPatternWhiteList
    enuAutoPatternTopList
End Enum


''' <summary>
''' Sets chart formation in the wallstreetpedia workspace
''' </summary>
''' <remarks></remarks>
<Guid("b25f3dad-fbba-49e5-b2dc-455f590d7799")>
Public Enum enuChartFormation
    enuFullText
    enuLink
End Enum

<Guid("d1589bff-fb8f-4c05-9845-a5fd118c194d")>
Public Enum enuFinancialStatement
    IncomeStatement
    BalanceSheet
    CashFlow
End Enum
