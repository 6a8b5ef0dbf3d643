''' <summary>
''' Declares, under a fixed COM Guid, option search settings that can be cloned, compared and
''' serialized to binary. The settings choose one of seven objectives, from enuMargin at 0 to
''' enuTotalValue at 6, with the Boolean Highest alongside. Strike and expiration offsets are
''' Integers kept as percentages, as the file's note says. Equivalency and distance rules are
''' read-only List properties, and UpdateEquivalencies and UpdateDistances each take a List of the
''' matching rule type.
''' </summary>
<System.Runtime.InteropServices.Guid("E34DA7F7-193D-4014-8BA0-1AFAFC0FA8A8")> _
Public Interface IOptionSearchSettings

#Region "Nested Types"

    <System.Runtime.InteropServices.Guid("44F4B724-EF7B-41A1-B515-F429D9A722EE")> _
    Enum enuOptionSearchObjective As Integer
        enuMargin = 0
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

#End Region

#Region "Serialization"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#End Region

    Function Clone() As IOptionSearchSettings

    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ' For loading and saving.
    Sub UpdateEquivalencies(ByVal listEquivalencies As System.Collections.Generic.List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(ByVal listDistances As System.Collections.Generic.List(Of IOptionSearchDistance))

    ReadOnly Property Dirty() As Boolean

    ' General
    Property SearchOptionSpace() As Boolean

    ' Objective
    Property SearchObjective() As enuOptionSearchObjective

    Property Highest() As Boolean

    ' Misc settings 
    Property AllowCrossATM() As Boolean
    Property AllowExpiration() As Boolean

    ' NOTE: Values are maintained as percent!

    ' Strike/expiration limits
    Property StrikeMinOffset() As Integer      '% relative to A
    Property StrikeMaxOffset() As Integer      ' % relative to A
    Property ExpMinOffset() As Integer         ' % relative to A
    Property ExpMaxOffset() As Integer         ' % relative to A

    ' Entities
    ReadOnly Property Equivalencies() As System.Collections.Generic.List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances() As System.Collections.Generic.List(Of IOptionSearchDistance)
End Interface
