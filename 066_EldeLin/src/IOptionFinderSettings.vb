' Declares the settings for an option finder dialog: target prices, times and losses, filter
' ranges, risk and label choices, a direction and a label alignment. They can be loaded from and
' saved to a path and table name, written and read through binary streams, cloned and compared.
' Dirty is read-only, so callers cannot reset it through this interface.
Imports System.Runtime.InteropServices
<Guid("C2170612-CCAE-4df9-AA8E-5EC4F53B7D09")> _
Public Interface IOptionFinderSettings
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IOptionFinderSettings
    ''' <summary>
    ''' CompareTo takes IOptionFinderSettings rather than Object, and the interface does not inherit
    ''' IComparable.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

#Region "OptionFinderDialog"
    ''' <summary>
    ''' Load and Save take the same three arguments: path, table name and the advanced flag.
    ''' </summary>
    Sub Load(ByVal sPath As String, ByVal sTableName As String, ByVal bAdvanced As Boolean)
    Sub Save(ByVal sPath As String, ByVal sTableName As String, ByVal bAdvanced As Boolean)

#Region "Targets"
    ''' <summary>
    ''' With no explicit values, enuPoint is 0 and enuExpiration is 3; reordering changes any number
    ''' already stored.
    ''' </summary>
    <Guid("D73464D1-B024-4d44-98F4-02D643871A58")> Enum enuOptionTargetType
        enuPoint
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum
    ''' <summary>
    ''' Target prices, times and losses are Strings, not numbers, so turning them into values
    ''' happens in the implementation or in its callers.
    ''' </summary>
    Property TargetType() As enuOptionTargetType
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

#End Region

#Region "Advanced"
    ''' <summary>
    ''' Values follow declaration order: enuBullish 0, enuNeutral 2, enuNeutralBearish 4.
    ''' </summary>
    <Guid("76741CA9-26A4-4560-93BB-1F0BBE0D8CD2")> Enum enuOptionFinderDirection
        enuBullish
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum
    ''' <summary>
    ''' The filters below come in Min and Max pairs. Margin and loss amounts are Double, while
    ''' price, volume, spread, IV and gain limits are Single.
    ''' </summary>
    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean
    Property RiskFixedLoss() As Boolean
    Property CurveLabelsPercent() As Boolean
    Property AddStopToTrade() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean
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
#End Region

#Region "General"
    ''' <summary>
    ''' enuLeft is 0, enuCenter 1 and enuRight 2.
    ''' </summary>
    <Guid("0E8AAE21-04B2-49C5-A00D-ECAE6E32672E")> Enum enuOptionLabelJustify
        enuLeft
        enuCenter
        enuRight
    End Enum
    Property OptionLabelJustify() As enuOptionLabelJustify
#End Region
#End Region

    ReadOnly Property Dirty() As Boolean
End Interface
