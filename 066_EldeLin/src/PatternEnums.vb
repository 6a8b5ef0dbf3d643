' Declares bar periodicities, plot types, price fields, text format and alignment bits, and
' consensus column flags. The text and consensus members combine with Or.
Imports System.Runtime.InteropServices

<Guid("481531D2-2659-4529-8FAE-87ECDFE4E55F")>
Public Enum enuPeriodicity
    ''' <summary>
    ''' Ticks follows -1 and so is 0, which makes Minutes 1 and Yearly 6. Invalid (-100) and All
    ''' (255) sit outside that run.
    ''' </summary>
    enuPeriodInvalid = -100
    enuPeriodRenkoV2 = -8
    enuPeriodHeikinAshi = -7
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5
    enuPeriodKagi = -4
    enuPeriodThreeLineBreak = -3
    enuPeriodRange = -2
    enuPeriodVolume = -1
    enuPeriodTicks
    enuPeriodMinutes
    enuPeriodDaily
    enuPeriodWeekly
    enuPeriodMonthly
    enuPeriodQuarterly
    enuPeriodYearly
    enuPeriodAll = 255
End Enum

<Guid("86FDC278-1C02-4A40-9528-9A1E2D9397B4")>
Public Enum enuPlotType
    enuPlotTypeNone
    enuPlotTypeSystem
    enuPlotTypeIndicator
    enuPlotTypeFilter
    enuPlotTypeStops
    enuPlotTypePatterns
    enuPlotTypeTradePlans
    enuPlotTypeMeasurement

    ''' <summary>
    ''' This member equals 8, the count of members above it, and stays a count only if new plot
    ''' types are inserted before it.
    ''' </summary>
    enuNumPlotTypes
End Enum

<Guid("8A0C2A44-AC16-48E3-9D9E-A859E884FCA8")>
Public Enum enuPrice
    ''' <summary>
    ''' Open starts at 1, so 0 is unused and a default value matches no member.
    ''' </summary>
    enuInvalid = -1
    enuOpen = 1
    enuHigh
    enuLow
    enuClose
    enuVolume
    enuOpenInterest
    enuAdjustedClose
End Enum

<Guid("245888A6-DDAB-43F2-B481-BD855EAB9CFC")>
Public Enum enuTextFormat
    'Horizontal
    enuTextFormatLeftTop = &H0
    ''' <summary>
    ''' Left, Top and LeftTop all equal 0, and the compound members are Or of single bits. For
    ''' example, RightBottom &amp;HA is Right &amp;H2 Or Bottom &amp;H8, and Center &amp;H5 is
    ''' HCenter &amp;H1 Or VCenter &amp;H4.
    ''' </summary>
    enuTextFormatLeftBottom = &H8
    enuTextFormatLeft = &H0
    enuTextFormatTop = &H0
    enuTextFormatRightTop = &H2
    enuTextFormatRightBottom = &HA
    enuTextFormatRight = &H2
    enuTextFormatBottom = &H8
    'Vertical
    enuTextFormatHCenter = &H1
    enuTextFormatVCenter = &H4
    enuTextFormatCenter = &H5
    enuTextFormatWordBreak = &H10
    enuTextFormatSingleLine = &H20
    enuTextFormatExpandTabs = &H40
    enuTextFormatTabStop = &H80

    enuTextFormatNoClip = &H100
    enuTextFormatExternalLeading = &H200
    enuTextFormatCalcRect = &H400
    enuTextFormatNoPrefix = &H800

    enuTextFormatPathEllipsis = &H4000
    enuTextFormatEndEllipsis = &H8000
    enuTextFormatWordEllipsis = &H40000
End Enum

<Guid("E3578E6E-D497-4CD6-AA64-7109F34FCD10")>
Public Enum enuTextAlign
    ''' <summary>
    ''' Center &amp;H6 contains the Right bit &amp;H2, and BaseLine &amp;H18 contains the Bottom bit
    ''' &amp;H8, so a bit test for Right or Bottom also matches them.
    ''' </summary>
    enuTextAlignLeft = &H0
    enuTextAlignRight = &H2
    enuTextAlignCenter = &H6

    enuTextAlignTop = &H0
    enuTextAlignBottom = &H8
    enuTextAlignBaseLine = &H18

    enuTextAlignNoUpdateCP = &H0
    enuTextAlignUpdateCP = &H1   ' update the current point after every operation
End Enum

''' <summary>
''' Defines various columns availble in consenus table
''' </summary>
''' <remarks></remarks>
<Flags()>
<Guid("2A93BCF1-D061-43fe-8519-0CF32A950A43")>
Public Enum enuConsensusModes
    ''' <summary>
    ''' None is implicitly 0 and each column has its own bit. For example, FwBtHr Or BtHr gives
    ''' &amp;H9, and a column is set when the value And its bit is nonzero.
    ''' </summary>
    None
    FwBtHr = &H1
    FwNetProfit = &H2
    FwAvgProfitPerTrade = &H4
    BtHr = &H8
    BtNetProfit = &H10
    BtAvgProfitPerTrade = &H20
    BtNumOfTrades = &H40
    Filter = &H80
    BtBar = &H100

End Enum
