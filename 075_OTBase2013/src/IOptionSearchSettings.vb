' Declares a COM-registered settings object for option searching. It serializes through a
' caller-supplied binary writer and reader, clones itself and compares with another instance. It
' holds general choices (whether to search option space, an objective and a Highest flag),
' Booleans for crossing at-the-money and for expiration, and Integer minimum and maximum offsets
' for strike and expiration. It also exposes lists of equivalency and distance rules. Those list
' properties have no setter, while UpdateEquivalencies and UpdateDistances each take a whole List
' of the matching rule type. A read-only Dirty flag is also exposed.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionSearchSettings"]/*' />
<Guid("6BE5CD47-9DC9-41A9-8A58-E0FD1303DF17")> _
Public Interface IOptionSearchSettings

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_ToBinary"]/*' />
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_FromBinary"]/*' />
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_Clone"]/*' />
    Function Clone() As IOptionSearchSettings
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_CompareTo"]/*' />
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_UpdateEquivalencies"]/*' />
    Sub UpdateEquivalencies(ByVal listEquivalencies As System.Collections.Generic.List(Of IOptionSearchEquivalency))
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="M_OTBase_IOptionSearchSettings_UpdateDistances"]/*' />
    Sub UpdateDistances(ByVal listDistances As System.Collections.Generic.List(Of IOptionSearchDistance))
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_Dirty"]/*' />
    ReadOnly Property Dirty() As Boolean

    'General
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_SearchOptionSpace"]/*' />
    Property SearchOptionSpace() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_SearchObjective"]/*' />
    Property SearchObjective() As enuOptionSearchObjective
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_Highest"]/*' />
    Property Highest() As Boolean

    'Options
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_AllowCrossATM"]/*' />
    Property AllowCrossATM() As Boolean
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_AllowExpiration"]/*' />
    Property AllowExpiration() As Boolean

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_StrikeMinOffset"]/*' />
    Property StrikeMinOffset() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_StrikeMaxOffset"]/*' />
    Property StrikeMaxOffset() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_ExpMinOffset"]/*' />
    Property ExpMinOffset() As Integer
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_ExpMaxOffset"]/*' />
    Property ExpMaxOffset() As Integer

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_Equivalencies"]/*' />
    ReadOnly Property Equivalencies() As System.Collections.Generic.List(Of IOptionSearchEquivalency)
    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="P_OTBase_IOptionSearchSettings_Distances"]/*' />
    ReadOnly Property Distances() As System.Collections.Generic.List(Of IOptionSearchDistance)

    ''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOptionSearchSettings_enuOptionSearchObjective"]/*' />
    <Guid("10537F0E-C140-4751-BF41-4323AC00C1F0")> _
    Enum enuOptionSearchObjective
        ''' <summary>
        ''' enuMargin is 0, the value an unassigned variable of this type holds.
        ''' </summary>
        enuMargin
        ''' <summary>
        ''' enuGainPercent is 1 and enuGainDollar is 2, percent before dollar.
        ''' </summary>
        enuGainPercent
        enuGainDollar
        ''' <summary>
        ''' enuRiskDollar is 3 and enuRiskPercent is 4, dollar before percent, the reverse of the
        ''' gain pair. Code that maps these by numeric offset cannot treat the two pairs alike.
        ''' </summary>
        enuRiskDollar
        enuRiskPercent
        ''' <summary>
        ''' enuRewardRisk is 5.
        ''' </summary>
        enuRewardRisk
        ''' <summary>
        ''' enuTotalValue is 6, the last. Members take values 0 to 6 in declaration order, so only
        ''' appending keeps existing numbers.
        ''' </summary>
        enuTotalValue
    End Enum

End Interface
