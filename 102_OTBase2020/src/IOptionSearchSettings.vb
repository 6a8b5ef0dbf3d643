' Declares the COM-visible settings contract for an option search. It covers a search objective,
' strike and expiration offset bounds, and flags for crossing ATM, expiration and weekly options.
' It also carries lists of equivalency and distance rules. Implementers serialize through a
' BinaryWriter/BinaryReader pair, clone, compare and expose a read-only Dirty flag.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("690F2919-047E-43C8-928C-9168934DE43B")>
Public Interface IOptionSearchSettings
    <Guid("82BDA787-6A8C-4BE5-885D-50B69BE81C0D")>
    Enum enuOptionSearchObjective
        enuMargin
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IOptionSearchSettings
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer
    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))

    ReadOnly Property Dirty() As Boolean

    Property SearchOptionSpace() As Boolean
    Property SearchObjective() As enuOptionSearchObjective
    Property Highest() As Boolean
    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean
    Property StrikeMinOffset() As Integer
    Property StrikeMaxOffset() As Integer
    Property ExpMinOffset() As Integer
    Property ExpMaxOffset() As Integer
    Property AllowWeeklyOptions() As Boolean
    ''' <summary>
    ''' Equivalencies and Distances have no setter. UpdateEquivalencies and UpdateDistances are the
    ''' members here that take a whole list of each.
    ''' </summary>
    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As List(Of IOptionSearchDistance)

End Interface
