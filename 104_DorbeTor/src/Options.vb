' Declares settings contracts for the option finder and option search. IOptionFinderSettings holds
' targets, filters and label choices, and IOptionSearchDistance and IOptionSearchEquivalency
' express leg rules. IOptionSearchSettings owns lists of those rules. All four persist through
' ToBinary and FromBinary and compare through a typed CompareTo, and the two settings types also
' offer Clone and a read-only Dirty flag.
Option Explicit On

Imports System.Collections.Generic
Imports System.IO


<Runtime.InteropServices.Guid("2498684D-47DA-4F6E-94BE-1BD5D005B939")> _
Public Interface IOptionFinderSettings
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IOptionFinderSettings
    ''' <summary>
    ''' Overloads marks this typed CompareTo as an overload taking the settings interface. Each
    ''' interface in this file declares its own version.
    ''' </summary>
    Overloads Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer
    ''' <summary>
    ''' Load and Save take the same path, table name and advanced flag, so settings saved with one
    ''' flag value should be loaded with the same one.
    ''' </summary>
    Sub Load(ByVal sPath As String, _
             ByVal sTableName As String, _
             ByVal bAdvanced As Boolean)
    Sub Save(ByVal sPath As String, _
             ByVal sTableName As String, _
             ByVal bAdvanced As Boolean)

    ''' <summary>
    ''' Values run 0 to 3. The Point, Range and DoubleRange property groups below match the first
    ''' three members by name, and enuExpiration has no group of its own.
    ''' </summary>
    <Runtime.InteropServices.Guid("0B29E7EE-0CA0-42B5-A640-88F38B7A69F0")> _
    Enum enuOptionTargetType
        enuPoint
        enuRange
        enuDoubleRange
        enuExpiration
    End Enum

    <Runtime.InteropServices.Guid("8C3680A0-AE08-4ED8-91F0-B69C7DED52EB")> _
    Enum enuOptionFinderDirection
        enuBullish
        enuBearish
        enuNeutral
        enuNeutralBullish
        enuNeutralBearish
    End Enum

    <Runtime.InteropServices.Guid("94E6468F-07E7-4F37-9E53-1000835EBFE4")> _
    Enum enuOptionLabelJustify
        enuLeft
        enuCenter
        enuRight
    End Enum

    'DA Targets
    Property TargetType() As enuOptionTargetType
    ''' <summary>
    ''' Target prices, times and losses are held as String, so callers must convert them to numbers
    ''' before doing arithmetic.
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
    ''' Each filter is a Min and Max pair. The interface itself does not require Min to be no
    ''' greater than Max.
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
    ''' Read-only, so only the implementation sets or clears Dirty.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean
End Interface

<Runtime.InteropServices.Guid("38F5D07B-330D-446B-9815-50741A8EBF0C")> _
Public Interface IOptionSearchDistance
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Overloads Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer
    ''' <summary>
    ''' Leg1 and Leg2 are Integers that pick legs. The Min and Max pairs bound strike and expiration
    ''' distance between them.
    ''' </summary>
    Property Leg1() As Integer
    Property Leg2() As Integer
    Property MinStrikeDistance() As Integer
    Property MinExpirationDistance() As Integer
    Property MaxStrikeDistance() As Integer
    Property MaxExpirationDistance() As Integer
End Interface

<Runtime.InteropServices.Guid("F91B453B-0516-4064-8F85-E171CAC0389F")> _
Public Interface IOptionSearchEquivalency
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Overloads Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer
    ''' <summary>
    ''' Four leg selectors are compared through LegOperator.
    ''' </summary>
    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer

    <Runtime.InteropServices.Guid("5E69C99B-48A8-4504-9003-633A4CFB3BD4")> _
    Enum enuLegOperator
        ''' <summary>
        ''' Values run 0 to 4 from enuLess to enuGreater. Reordering them changes any stored
        ''' operator.
        ''' </summary>
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    Property LegOperator() As enuLegOperator
End Interface

<Runtime.InteropServices.Guid("8D161DB6-9339-47F3-9A9B-4519906CDE8C")> _
Public Interface IOptionSearchSettings
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IOptionSearchSettings
    Overloads Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <summary>
    ''' The list properties below are ReadOnly, but a List still accepts Add and Remove. These
    ''' update methods are the declared way to replace the rules.
    ''' </summary>
    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))
    ReadOnly Property Dirty() As Boolean

    <Runtime.InteropServices.Guid("54C4D1CA-1E12-4BF6-8F4E-7FB6DC5D2199")> _
    Enum enuOptionSearchObjective
        ''' <summary>
        ''' Values run 0 to 6 in declared order. Highest chooses which end of the objective the
        ''' search prefers.
        ''' </summary>
        enuMargin
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum
    Property SearchOptionSpace() As Boolean
    Property SearchObjective() As enuOptionSearchObjective
    Property Highest() As Boolean
    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean
    ''' <summary>
    ''' Strike and expiration offsets are Integer Min and Max pairs, with no ordering enforced by
    ''' the interface.
    ''' </summary>
    Property StrikeMinOffset() As Integer
    Property StrikeMaxOffset() As Integer
    Property ExpMinOffset() As Integer
    Property ExpMaxOffset() As Integer
    Property AllowWeeklyOptions() As Boolean

    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As List(Of IOptionSearchDistance)

End Interface
