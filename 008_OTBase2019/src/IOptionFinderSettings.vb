' Holds option-finder criteria. These are a target given as a point, range, double range or
' expiration, min/max filter bounds, curve-label choices, label justification and a directional
' outlook. Settings persist either to a binary stream through ToBinary/FromBinary or to a path and
' table through Load/Save, and they can be cloned and compared. Dirty is read-only, so change
' state can only be observed, never reset, through this interface.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("909BB5A0-7EA9-4516-B171-CDB0A04C2E07")> _
Public Interface IOptionFinderSettings

  <Guid("FE115151-AE77-40A9-9AD0-3518EC57AFFB")> _
  Enum enuOptionTargetType
    ''' <summary>
    ''' Explicit values pin each member's integer, so reordering these members leaves stored or
    ''' compared numbers unchanged; the same holds for the other two enums here.
    ''' </summary>
    enuPoint = 0
    enuRange = 1
    enuDoubleRange = 2
    enuExpiration = 3
  End Enum

  <Guid("DA0AFCE3-5BED-4E8D-A012-3B7D968EAC8D")> _
  Enum enuOptionFinderDirection
    enuBullish = 0
    enuBearish = 1
    enuNeutral = 2
    enuNeutralBullish = 3
    enuNeutralBearish = 4
  End Enum

  <Guid("C3BD601D-3C2A-4C4B-8222-8C4B8EA2BDFA")> _
  Enum enuOptionLabelJustify
    enuLeft = 0
    enuCenter = 1
    enuRight = 2
  End Enum

  ''' <summary>
  ''' FromBinary has to read values in exactly the order and types ToBinary writes them, because a
  ''' binary stream carries no field names. Adding a property means changing both.
  ''' </summary>
  Sub ToBinary(oWriter As BinaryWriter)
  Sub FromBinary(oReader As BinaryReader)
  Function Clone() As IOptionFinderSettings
  Function CompareTo(oSettings As IOptionFinderSettings) As Integer

  Sub Load(sPath As String, sTableName As String)
  Sub Save(sPath As String, sTableName As String)

  Property TargetType() As enuOptionTargetType
  ''' <summary>
  ''' Target inputs are strings, not numbers, so any parsing into prices or times falls to the code
  ''' that reads them. They are grouped to match the Point, Range and DoubleRange members of
  ''' enuOptionTargetType.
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
  ''' Filters are min/max pairs. Margin, loss amounts and the calculated maxima are Double, while
  ''' price, volume, spread, IV and gain bounds are Single, so the two groups differ in precision.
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

  ReadOnly Property Dirty() As Boolean
End Interface
