' Holds option-finder settings for a target price, range or double range. It also holds filter
' bounds, loss figures and a direction. The settings persist in two ways: binary through
' BinaryWriter and BinaryReader, and Load/Save against a path and table name. Clone, CompareTo and
' Dirty let a caller copy settings, compare them and detect changes.
Imports System.Runtime.InteropServices
Imports System.IO
<Guid("4CA33580-0BFD-4170-A80D-79AEA67C7BBB")>
Public Interface IOptionFinderSettings

    ''' <summary>
    ''' TargetType picks which property group applies: Point, Range or DoubleRange.
    ''' </summary>
    <Guid("8F489EFA-CE5A-42E4-88E9-C47804E28DB4")>
    Enum enuOptionTargetType
        enuPoint = 0  'Schema calls for value zero to be at start of list
        enuRange = 1
        enuDoubleRange = 2
        enuExpiration = 3
    End Enum

    ''' <summary>
    ''' Values are explicit from 0 to 4, so stored numbers keep their meaning if members are
    ''' reordered.
    ''' </summary>
    <Guid("4E7D34E2-4E05-4426-87D2-357CCBD1EA93")>
    Enum enuOptionFinderDirection
        enuBullish = 0
        enuBearish = 1
        enuNeutral = 2
        enuNeutralBullish = 3
        enuNeutralBearish = 4
    End Enum

    ' Method
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary must read fields in the same order and types that ToBinary writes, or the values
    ''' shift.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <summary>
    ''' Clone returns the interface type, so a caller can change the copy without affecting the
    ''' original.
    ''' </summary>
    Function Clone() As IOptionFinderSettings
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

    ''' <summary>
    ''' Load and Save name both a file path and a table, so one file can hold several settings
    ''' tables.
    ''' </summary>
    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    '
    ' Targeted Price
    '
    Property TargetType() As enuOptionTargetType
    ''' <summary>
    ''' Point price, time and loss are held as strings, so callers must parse them.
    ''' </summary>
    Property PointPrice() As String
    Property PointTime() As String
    Property PointLoss() As String
    ' Range
    Property RangePrice1() As String
    ''' <summary>
    ''' Range values come in numbered pairs, such as price 1 with time 1 and price 2 with time 2.
    ''' </summary>
    Property RangeTime1() As String
    Property RangePrice2() As String
    Property RangeTime2() As String
    Property RangeLoss1() As String
    Property RangeLoss2() As String
    ' Double Range
    Property DoubleRangePrice1() As String
    ''' <summary>
    ''' The double range adds prices 3 and 4 without matching times.
    ''' </summary>
    Property DoubleRangeTime1() As String
    Property DoubleRangePrice2() As String
    Property DoubleRangeTime2() As String
    Property DoubleRangePrice3() As String
    Property DoubleRangePrice4() As String


    ''' <summary>
    ''' These Boolean options switch filters, plan runs, fixed-loss risk and curve label styles.
    ''' </summary>
    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean
    Property RiskFixedLoss() As Boolean
    Property CurveLabelsPercent() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean


    ''' <summary>
    ''' Each Min/Max pair bounds one filter. Margin bounds are Double, while price and volume bounds
    ''' are Single.
    ''' </summary>
    Property MarginMin() As Double
    Property MarginMax() As Double
    Property PriceMin() As Single
    Property PriceMax() As Single
    Property VolumeMin() As Single
    Property VolumeMax() As Single
    Property BidAskSpreadMin As Single
    Property BidAskSpreadMax As Single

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
    Property MaxPriceAtExpiration As Single
    Property OptionFinderDirection As enuOptionFinderDirection

    ''' <summary>
    ''' Read-only, so only the implementation sets or clears it.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean

End Interface
