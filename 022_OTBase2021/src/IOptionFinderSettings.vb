' Holds option-finder settings that can be written to and read from a binary stream, saved to and
' loaded from a path and table, cloned and compared. A target type chooses among point, range,
' double-range and expiration targets, each with its own group of String price, time and loss
' fields. Numeric Min and Max pairs cover margin, price, volume, spread, IV and gain, alongside
' loss amounts, display flags and a read-only Dirty flag.
Imports System.IO
<System.Runtime.InteropServices.Guid("80BA3951-FF3F-43ED-8FBD-807D64C081BD")> _
Public Interface IOptionFinderSettings
    <System.Runtime.InteropServices.Guid("60B1CB92-3D89-42C9-9932-9A01CA13B8FD")> _
    Enum enuOptionFinderDirection
        enuBullish
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum

    <System.Runtime.InteropServices.Guid("80B74197-394C-4BB4-ACB3-3095209AFBE3")> _
    Enum enuOptionLabelJustify
        enuLeft
        enuCenter
        enuRight
    End Enum

    <System.Runtime.InteropServices.Guid("14ADCF5C-2092-4F15-9EFE-73ECF1C8EE8A")> _
    Enum enuOptionTargetType
        ''' <summary>
        ''' enuPoint is 0, so a default TargetType selects the point target.
        ''' </summary>
        enuPoint
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum


    ' Methods:
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IOptionFinderSettings
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer
    Sub Load(ByVal sPath As String, ByVal sTableName As String, ByVal bAdvanced As Boolean)
    Sub Save(ByVal sPath As String, ByVal sTableName As String, ByVal bAdvanced As Boolean)

    ' Properties:
    Property TargetType() As enuOptionTargetType
    ''' <summary>
    ''' These targets hold text rather than numbers. Any numeric use needs a conversion, which can
    ''' fail on empty or non-numeric text.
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
    Property AddStopToTrade() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean
    ''' <summary>
    ''' Margin, loss and the Calc limits are Double, while the price, volume, spread, IV and gain
    ''' limits are Single.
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
    ''' Dirty has no setter here, so nothing in this interface clears it directly.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean

End Interface
