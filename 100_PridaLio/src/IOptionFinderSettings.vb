''' <summary>
''' Declares, under a fixed COM Guid, option finder settings that can be cloned, compared, written
''' to a BinaryWriter and read from a BinaryReader, and loaded or saved by path and table name.
''' TargetType chooses among point, range, double range and expiration targets, and each target's
''' price, time and loss entries are held as strings, not numbers. Filters are min/max pairs for
''' margin, price, volume, bid-ask spread, IV and gain, and the risk settings hold loss amounts, an
''' IV multiplier and calculated maximums. Both nested enums start at zero, so their values run 0 to
''' 4 and 0 to 3 in declaration order.
''' </summary>
<System.Runtime.InteropServices.Guid("B8E5F4A0-FF6C-4348-9679-6C37D99A63C5")> _
Public Interface IOptionFinderSettings

#Region "Nested Types"

    <System.Runtime.InteropServices.Guid("D4515B42-BC05-47A5-9FAF-554F84372B2C")> _
    Enum enuOptionFinderDirection As Integer
        enuBullish = 0
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum

    <System.Runtime.InteropServices.Guid("1E1F2B29-93FB-4747-A0E9-F5196CEC76A5")> _
    Enum enuOptionTargetType As Integer
        enuPoint = 0
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum

#End Region

#Region "Serialization"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#End Region

    Function Clone() As IOptionFinderSettings

    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

    ' For loading and saving.
    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    ' Target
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

    ' General
    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean
    Property RiskFixedLoss() As Boolean

    ' Curve labels
    Property CurveLabelsPercent() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean

    ' Filters
    Property MarginMin() As Double
    Property MarginMax() As Double
    Property PriceMin() As Single
    Property PriceMax() As Single
    Property VolumeMin() As Single
    Property VolumeMax() As Single
    Property BidAskSpreadMin() As Single
    Property BidAskSpreadMax() As Single
    Property IVMin() As Single
    Property IVMax() As Single
    Property GainUnitMin() As Single
    Property GainUnitMax() As Single
    Property GainTotalValueMin() As Single
    Property GainTotalValueMax() As Single

    ' Risk
    Property LossAmount() As Double
    Property AdjustedLossAmount1() As Double
    Property AdjustedLossAmount2() As Double
    Property IVMultiplier() As Single
    Property CalcMarginMax() As Double
    Property CalcRiskMax() As Double
    Property MaxPriceAtExpiration() As Single

    ' Direction
    Property OptionFinderDirection() As enuOptionFinderDirection

    ReadOnly Property Dirty() As Boolean
End Interface
