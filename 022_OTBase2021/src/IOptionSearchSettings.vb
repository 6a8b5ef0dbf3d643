' Holds option-search settings: an objective, a Highest flag, strike and expiration offset ranges,
' permission flags, and lists of equivalency and distance rules. It supports binary write and
' read, Clone and CompareTo, and exposes a read-only Dirty flag.
Imports System.IO
<System.Runtime.InteropServices.Guid("05EDAEC8-46F1-4E63-9913-E4B94D25841D")> _
Public Interface IOptionSearchSettings
    <System.Runtime.InteropServices.Guid("E0041F21-50BF-4CA5-A912-DD3A1CFFF735")> _
    Enum enuOptionSearchObjective
        ''' <summary>
        ''' enuMargin is 0, so an unset SearchObjective means the margin objective.
        ''' </summary>
        enuMargin
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

    ' Methods:
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IOptionSearchSettings
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer
    ''' <summary>
    ''' Equivalencies and Distances have no setters. These Update methods are the only members here
    ''' that take whole rule lists in.
    ''' </summary>
    Sub UpdateEquivalencies(ByVal listEquivalencies As Collections.Generic.List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As Collections.Generic.List(Of IOptionSearchDistance))

    ' Properties:-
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
    ReadOnly Property Equivalencies() As Collections.Generic.List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As Collections.Generic.List(Of IOptionSearchDistance)
End Interface
