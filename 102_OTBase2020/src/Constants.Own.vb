' Declares five enumerations for profile issue severity, chart date formats, strategy finding
' methods, primary axes and price sizing, each tagged with a fixed Guid for COM.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the enum's identity in the exported type library, so COM clients keep binding to
''' it only while it stays unchanged.
''' </summary>
<Guid("99ACF63A-2F3A-4320-8EC1-A9BC00C74BC8")> _
Public Enum enuProfileIssueSeverity
    ''' <summary>
    ''' Severity rises with the value from None 0 to Fatal 4, so a test such as &gt;=
    ''' enuProfileIssueSeverityHigh selects High and Fatal.
    ''' </summary>
    enuProfileIssueSeverityNone = 0
    enuProfileIssueSeverityLow
    enuProfileIssueSeverityMedium
    enuProfileIssueSeverityHigh
    enuProfileIssueSeverityFatal
End Enum

<Guid("2F81A9C6-F539-46E3-A3D6-978D18732F25")> _
Public Enum enuChartDateFormat
    ''' <summary>
    ''' Invalid is -1 so that YYYYMMDD takes 0.
    ''' </summary>
    enuChartDateFormatInvalid = -1
    enuChartDateFormatYYYYMMDD
    enuChartDateFormatYYYYMM
    enuChartDateFormatYYYY
    enuChartDateFormatMM
    enuChartDateFormatDDMM
    enuChartDateFormatHHMM
    enuChartDateFormatDD
End Enum

<Guid("110AB19E-2BA8-46DD-9D98-8E8478ED2C82")> _
Public Enum enuStrategyFindingMethod
    enuCoarse
    enuFine
    enuGroup
    enuNeuralNetwork
End Enum

<Guid("863FF8CD-425D-4B1B-8D51-EB9D632C5102")> _
Public Enum enuPrimaryAxis
    enuPrimaryAxisNone
    enuPrimaryAxisPrice
    enuPrimaryAxisDeviation
    enuPrimaryAxisOtherUnit
End Enum

<Guid("11DF8A20-54AF-4fc5-A854-8E77A6721497")> _
Public Enum enuPriceSize
    enuPriceSizeAutoFit = -2
    ''' <summary>
    ''' Shrink and Expand take -1 and 0 implicitly. enuPriceSizeEnd jumps to 10, so 1 through 9 are
    ''' unassigned.
    ''' </summary>
    enuPriceSizeShrink
    enuPriceSizeExpand
    enuPriceSizeEnd = 10
End Enum
