' Gathers the settings of an option search: the objective, whether the highest value wins, strike
' and expiration offset windows, and flags for crossing at-the-money, expiration and weekly
' options. It also holds lists of equivalency and distance rules. The settings can clone
' themselves, serialize to binary and compare, and they expose a read-only Dirty flag.
Imports System.Runtime.InteropServices
Imports OTSDK

<Guid("6D761A56-D11D-4FEA-9E06-CFCDD52BF078")> _
Public Interface IOptionSearchSettings
  <Guid("C1087666-6534-446B-86E5-55D24471F19B")> _
  Enum enuOptionSearchObjective
    enuMargin = 0
    enuGainPercent = 1
    enuGainDollar = 2
    enuRiskDollar = 3
    enuRiskPercent = 4
    enuRewardRisk = 5
    enuTotalValue = 6
  End Enum

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function Clone() As IOptionSearchSettings
  Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

  ''' <summary>
  ''' Equivalencies and Distances are read-only properties, so their lists are replaced only through
  ''' these Update methods.
  ''' </summary>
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
  ReadOnly Property Equivalencies() As List(Of IOptionSearchEquivalency)
  ReadOnly Property Distances() As List(Of IOptionSearchDistance)
End Interface
