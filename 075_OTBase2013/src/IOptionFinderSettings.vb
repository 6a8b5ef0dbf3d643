' Declares a COM-registered settings object for option finding. It can write itself to and read
' itself from a binary stream, clone itself, compare with another instance, and load from or save
' to a path and table name. Its properties hold a target type with string-valued point, range and
' double-range parameters, Boolean switches, numeric minimum and maximum bounds, loss amounts and
' a direction. The caller supplies the BinaryWriter and BinaryReader to ToBinary and FromBinary.
' Dirty has no setter, so only the implementation changes it. The two nested enums are the types
' of TargetType and OptionFinderDirection.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionFinderSettings"]/*' />
<Guid("701CD2AB-1E43-44CC-AE7E-834E994EBC52")> _
Public Interface IOptionFinderSettings

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_Clone"]/*' />
    Function Clone() As IOptionFinderSettings
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_CompareTo"]/*' />
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_Load"]/*' />
    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionFinderSettings_Save"]/*' />
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_TargetType"]/*' />
    Property TargetType() As enuOptionTargetType


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_PointPrice"]/*' />
    Property PointPrice() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_PointTime"]/*' />
    Property PointTime() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_PointLoss"]/*' />
    Property PointLoss() As String


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangePrice1"]/*' />
    Property RangePrice1() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangeTime1"]/*' />
    Property RangeTime1() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangePrice2"]/*' />
    Property RangePrice2() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangeTime2"]/*' />
    Property RangeTime2() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangeLoss1"]/*' />
    Property RangeLoss1() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RangeLoss2"]/*' />
    Property RangeLoss2() As String


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangePrice1"]/*' />
    Property DoubleRangePrice1() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangeTime1"]/*' />
    Property DoubleRangeTime1() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangePrice2"]/*' />
    Property DoubleRangePrice2() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangeTime2"]/*' />
    Property DoubleRangeTime2() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangePrice3"]/*' />
    Property DoubleRangePrice3() As String
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_DoubleRangePrice4"]/*' />
    Property DoubleRangePrice4() As String


    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_ApplyFilters"]/*' />
    Property ApplyFilters() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RunAllPlans"]/*' />
    Property RunAllPlans() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_RiskFixedLoss"]/*' />
    Property RiskFixedLoss() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_CurveLabelsPercent"]/*' />
    Property CurveLabelsPercent() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_CurveLabelsPoints"]/*' />
    Property CurveLabelsPoints() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_CurveLabelsTotalGain"]/*' />
    Property CurveLabelsTotalGain() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_MarginMin"]/*' />
    Property MarginMin() As Double
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_MarginMax"]/*' />
    Property MarginMax() As Double
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_PriceMin"]/*' />
    Property PriceMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_PriceMax"]/*' />
    Property PriceMax() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_VolumeMin"]/*' />
    Property VolumeMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_VolumeMax"]/*' />
    Property VolumeMax() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_BidAskSpreadMin"]/*' />
    Property BidAskSpreadMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_BidAskSpreadMax"]/*' />
    Property BidAskSpreadMax() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_IVMin"]/*' />
    Property IVMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_IVMax"]/*' />
    Property IVMax() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_GainUnitMin"]/*' />
    Property GainUnitMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_GainUnitMax"]/*' />
    Property GainUnitMax() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_GainTotalValueMin"]/*' />
    Property GainTotalValueMin() As Single
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_GainTotalValueMax"]/*' />
    Property GainTotalValueMax() As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_LossAmount"]/*' />
    Property LossAmount() As Double
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_AdjustedLossAmount1"]/*' />
    Property AdjustedLossAmount1() As Double
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_AdjustedLossAmount2"]/*' />
    Property AdjustedLossAmount2() As Double

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_IVMultiplier"]/*' />
    Property IVMultiplier() As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_CalcMarginMax"]/*' />
    Property CalcMarginMax() As Double
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_CalcRiskMax"]/*' />
    Property CalcRiskMax() As Double

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_MaxPriceAtExpiration"]/*' />
    Property MaxPriceAtExpiration() As Single

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_OptionFinderDirection"]/*' />
    Property OptionFinderDirection As enuOptionFinderDirection

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionFinderSettings_Dirty"]/*' />
    ReadOnly Property Dirty() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionFinderSettings_enuOptionTargetType"]/*' />
    <Guid("34552754-EAB4-4CA8-BAEF-1D2C718826C4")> _
     Enum enuOptionTargetType
        ''' <summary>
        ''' enuPoint has the implicit value 0, so a variable of this enum type that is never
        ''' assigned holds enuPoint. The PointPrice, PointTime and PointLoss strings share its name,
        ''' one of each.
        ''' </summary>
        enuPoint
        ''' <summary>
        ''' enuRange is 1. Its name matches the Range string properties, which come in pairs
        ''' (RangePrice1 and 2, RangeTime1 and 2, RangeLoss1 and 2), where the point group has only
        ''' one of each.
        ''' </summary>
        enuRange
        ''' <summary>
        ''' enuDoubleRange is 2. The DoubleRange group has four price strings but only two time
        ''' strings and no loss string, so it is not shaped like the Range group.
        ''' </summary>
        enuDoubleRange
        ''' <summary>
        ''' enuExpiration is 3 and is the last member. No string group carries its name, and
        ''' MaxPriceAtExpiration is the only property that mentions expiration. Appending a member
        ''' after it gives 4 and keeps existing numbers, while inserting one earlier shifts every
        ''' later value.
        ''' </summary>
        enuExpiration
    End Enum

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionFinderSettings_enuOptionFinderDirection"]/*' />
    <Guid("0D0EF67E-6FE5-4EC3-BC7B-F951FD07D7E9")> _
    Enum enuOptionFinderDirection
        ''' <summary>
        ''' enuBullish is 0, the value held by an unassigned variable of this type. Values follow
        ''' declaration order, so inserting a member ahead of others renumbers them.
        ''' </summary>
        enuBullish
        ''' <summary>
        ''' enuBearish is 1.
        ''' </summary>
        enuBearish
        ''' <summary>
        ''' enuNeutral is 2. The two combined neutral members that follow take 3 and 4.
        ''' </summary>
        enuNeutral
        ''' <summary>
        ''' enuNeutralBullish is 3, so ordering by the numeric value does not place it next to
        ''' enuBullish.
        ''' </summary>
        enuNeutralBullish
        ''' <summary>
        ''' enuNeutralBearish is 4, the highest. Named values run 0 to 4, but VB does not reject an
        ''' out-of-range Integer converted to this enum with CType, so a stored number outside that
        ''' range still converts.
        ''' </summary>
        enuNeutralBearish
    End Enum

End Interface
