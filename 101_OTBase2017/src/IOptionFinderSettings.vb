' Declares the settings behind an option finder. A target type with point, range, double-range and
' expiration members sits alongside Point, Range and DoubleRange groups of price, time and loss
' strings. Then come Min/Max filter bounds, loss amounts, curve-label flags, direction and label
' justification. Settings round-trip through BinaryWriter and BinaryReader, or through Load and
' Save given a path and table name. They can be cloned and compared and report a read-only Dirty
' flag.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("51182177-BDB3-401C-BC3C-71D5FA5C34F5")> _
Public Interface IOptionFinderSettings

    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    ''' <summary>
    ''' Must read fields in the same order ToBinary writes them.
    ''' </summary>
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    Function Clone() As IOptionFinderSettings
    ''' <summary>
    ''' Compares against another IOptionFinderSettings directly; the interface does not inherit
    ''' IComparable.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer
    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    <GuidAttribute("9FBBF7C5-92BF-4C87-A33B-3ABD5D76F24B")> _
    Enum enuOptionTargetType
        enuPoint
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum

    <GuidAttribute("28B32A1D-7A41-4905-A8D5-0B7DF90D2F31")> _
    Enum enuOptionFinderDirection
        enuBullish
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum

    <GuidAttribute("0C4BB0E0-659D-4C88-BDCE-0D007A254812")> _
    Enum enuOptionLabelJustify
        enuLeft
        enuCenter
        enuRight
    End Enum

    Property TargetType() As enuOptionTargetType
    ''' <summary>
    ''' The price, time and loss inputs are Strings, not numbers, so whoever reads them has to parse
    ''' and validate them.
    ''' </summary>
    Property PointPrice() As String
    Property PointTime() As String
    Property PointLoss() As String
    Property RangePrice1() As String
    Property RangeTime1() As String
    Property RangePrice2() As String
    Property RangeTime2() As String
    Property RangeLoss1() As String
    Property RangeLoss2() As String
    Property DoubleRangePrice1() As String
    Property DoubleRangeTime1() As String
    Property DoubleRangePrice2() As String
    Property DoubleRangeTime2() As String
    Property DoubleRangePrice3() As String
    Property DoubleRangePrice4() As String
    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean
    Property RiskFixedLoss() As Boolean
    Property CurveLabelsPercent() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean
    ''' <summary>
    ''' Each filter is a Min/Max pair. Margin and loss amounts are Double, while price, volume,
    ''' spread, IV and gain bounds are Single.
    ''' </summary>
    Property MarginMin() As Double
    Property MarginMax() As Double
    Property PriceMin() As Single
    Property PriceMax() As Single
    Property VolumeMin() As Single
    Property VolumeMax() As Single
    Property BidAskSpreadMin() As Single
    Property BidAskSpreadMax() As Single
    Property BidAskSpreadPercentMin() As Single
    Property BidAskSpreadPercentMax() As Single
    Property IVMin() As Single
    Property IVMax() As Single
    Property GainUnitMin() As Single
    Property GainUnitMax() As Single
    Property GainTotalValueMin() As Single
    Property GainTotalValueMax() As Single
    Property LossAmount() As Double
    Property AdjustedLossAmount1() As Double
    Property AdjustedLossAmount2() As Double
    Property IVMultiplier() As Single
    Property CalcMarginMax() As Double
    Property CalcRiskMax() As Double


    Property MaxPriceAtExpiration() As Single
    Property OptionFinderDirection() As enuOptionFinderDirection
    Property OptionLabelJustify() As enuOptionLabelJustify


    ''' <summary>
    ''' Read-only, and the interface offers no way to clear it, so resetting it is left to the
    ''' implementation.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean
End Interface
