' Declares option search settings: an objective with a Highest flag, strike and expiration offset
' limits, weekly and cross-ATM permissions, and lists of leg equivalency and distance rules. The
' settings can be written and read in binary form, cloned and compared, and they expose a
' read-only Dirty flag.
Imports System.Runtime.InteropServices
<Guid("71C98BD9-1EE2-4ce8-A476-DB39BDB4BF3B")> _
Public Interface IOptionSearchSettings
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IOptionSearchSettings
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ReadOnly Property Dirty() As Boolean

#Region "Objective"
    <Guid("5A0E6E51-E88E-4992-BDAA-516D45BBBA76")> Enum enuOptionSearchObjective
        ''' <summary>
        ''' enuMargin is 0 and enuTotalValue is 6, in declaration order.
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
#End Region

#Region "Constraints"
    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean
    Property StrikeMinOffset() As Integer
    Property StrikeMaxOffset() As Integer
    Property ExpMinOffset() As Integer
    Property ExpMaxOffset() As Integer
    Property AllowWeeklyOptions() As Boolean
#End Region

#Region "Equivalencies/Distances"
    ''' <summary>
    ''' Both lists are read-only properties, and the two Update methods are the declared way to
    ''' replace their contents.
    ''' </summary>
    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As List(Of IOptionSearchDistance)

#End Region

    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))
End Interface
