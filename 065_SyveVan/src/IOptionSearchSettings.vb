Imports System.Runtime.InteropServices
Imports System.IO

<Guid("0B37449D-C72C-4A50-ACFA-765F048B05B4")>
Public Interface IOptionSearchSettings

    ''' <summary>
    ''' Explicit values 0 to 6 are the numbers callers pass. New objectives take 7 onward.
    ''' </summary>
    <Guid("4197D92E-033C-4C3F-8C6A-6B80CCA2BD18")>
    Enum enuOptionSearchObjective
        enuMargin = 0
        enuGainPercent = 1
        enuGainDollar = 2
        enuRiskDollar = 3
        enuRiskPercent = 4
        enuRewardRisk = 5
        enuTotalValue = 6
    End Enum

    ' Method
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary must mirror ToBinary's field order and types exactly.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IOptionSearchSettings
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <summary>
    ''' Takes a List(Of IOptionSearchEquivalency). Whether the implementation keeps the caller's
    ''' list or copies it is not fixed by this contract.
    ''' </summary>
    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))

    ' Properties
    ReadOnly Property Dirty() As Boolean
    Property SearchOptionSpace() As Boolean
    Property SearchObjective() As enuOptionSearchObjective
    Property Highest() As Boolean
    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean
    ' These give an offset to the strike (out of the money) starting from 1
    Property StrikeMinOffset() As Integer
    Property StrikeMaxOffset() As Integer
    ' These give the month/expiration difference to the expiration (how far in time) starting from 1
    Property ExpMinOffset() As Integer
    Property ExpMaxOffset() As Integer

    ' Collections
    ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
    ''' <summary>
    ''' ReadOnly fixes only the reference. Callers can still Add to or Remove from the returned
    ''' List.
    ''' </summary>
    ReadOnly Property Distances() As List(Of IOptionSearchDistance)


End Interface
