' Declares the COM-visible contract for option finder settings. It covers a target type with
' point, range and double-range price/time/loss inputs held as strings, min/max filter bounds,
' loss amounts, label flags, direction and justification. Members support binary round-tripping,
' load/save by path and table name, cloning, comparison, and a read-only Dirty flag.
Imports System.Runtime.InteropServices
Imports OTSDK

''' <summary>
''' The fixed Guid gives the interface a stable COM identity, so changing it would stop existing COM
''' clients from binding to it.
''' </summary>
<Guid("66B74DD0-BF50-4091-ACA8-F39C9A0C65A6")> _
Public Interface IOptionFinderSettings
  <Guid("D93C64CB-EFE1-43A7-B012-35D4CC6A28D2")> _
  Enum enuOptionTargetType
    enuPoint
    enuRange
    enuDoubleRange
    enuExpiration
  End Enum

  <Guid("76575E19-73F4-49FF-920D-8584E87A5E49")> _
  Enum enuOptionFinderDirection
    enuBullish = 0
    enuBearish = 1
    enuNeutral = 2
    enuNeutralBullish = 3
    enuNeutralBearish = 4
  End Enum

  <Guid("E4CAEB5D-1470-49CA-BC11-28206C7BD467")> _
  Enum enuOptionLabelJustify
    enuLeft = 0
    enuCenter = 1
    enuRight = 2
  End Enum

  ''' <summary>
  ''' FromBinary must read fields in the same order and types that ToBinary writes them, or later
  ''' fields are read from the wrong bytes.
  ''' </summary>
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

  Function Clone() As IOptionFinderSettings
  Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

  Sub Load(ByVal sPath As String, ByVal sTableName As String)
  Sub Save(ByVal sPath As String, ByVal sTableName As String)

  Property TargetType() As enuOptionTargetType
  ''' <summary>
  ''' Point, range and double-range inputs are typed String, unlike the numeric bounds below, so the
  ''' interface itself does no numeric checking of them.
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
  ''' Each Min/Max pair is two independent properties, and nothing in the interface requires Min to
  ''' be at most Max.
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
  ''' Dirty has no setter on this interface, so only the implementation can clear it.
  ''' </summary>
  ReadOnly Property Dirty() As Boolean
End Interface
