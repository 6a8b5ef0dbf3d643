' Gathers option-search settings: the objective, the highest flag, strike and expiration offset
' bounds, permission flags, and lists of leg equivalencies and distances. The two lists are
' read-only properties, so callers pass new contents through UpdateEquivalencies and
' UpdateDistances rather than assigning them. Clone, CompareTo, the read-only Dirty flag and
' binary persistence complete the contract.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports System.IO
<Guid("4E2FDD14-4399-41CA-B5AF-880832DECFC0")>
Public Interface IOptionSearchSettings

	<Guid("E60DD42C-ACE7-4336-9ED8-8CCC94E45FC5")>
	Enum enuOptionSearchObjective
		''' <summary>
		''' Values are implicit, starting at 0 with enuMargin, so the declaration order fixes each
		''' objective's number.
		''' </summary>
		enuMargin
		enuGainPercent
		enuGainDollar
		enuRiskDollar
		enuRiskPercent
		enuRewardRisk
		enuTotalValue
	End Enum

	Sub ToBinary(oWriter As BinaryWriter)
	Sub FromBinary(oReader As BinaryReader)
	Function Clone() As IOptionSearchSettings
	Function CompareTo(oSettings As IOptionSearchSettings) As Integer
	Sub UpdateEquivalencies(listEquivalencies As List(Of IOptionSearchEquivalency))
	Sub UpdateDistances(listDistances As List(Of IOptionSearchDistance))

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
