' Declares the settings for an option search. It holds an objective, a Highest flag, and flags
' allowing crossing ATM, expiration and weekly options. It also holds Min/Max strike and
' expiration offsets and lists of equivalency and distance rules. The settings serialize to
' binary, clone, compare and report Dirty.
Option Strict On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<GuidAttribute("5B1F5FF8-5804-4125-9158-9BD8832AFFE8")> _
Public Interface IOptionSearchSettings


    <GuidAttribute("5C3ECAD5-E2F3-4458-9C28-4ED29C5105D7")> _
    Enum enuOptionSearchObjective
        enuMargin
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

    ''' <summary>
    ''' Serializes in binary to the given writer.
    ''' </summary>
    ''' <param name="oWriter"></param>
    ''' <remarks></remarks>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)

    ''' <summary>
    ''' Deserializes in binary from the given reader.
    ''' </summary>
    ''' <param name="oReader"></param>
    ''' <remarks></remarks>
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    ''' <summary>
    ''' Creates a copy of the settings.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Clone() As IOptionSearchSettings


    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <summary>
    ''' Equivalencies and Distances are read-only properties, so swapping in a whole new list goes
    ''' through these two methods. The List objects those properties return can still be edited in
    ''' place by callers.
    ''' </summary>
    Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))

    Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))


    ReadOnly Property Dirty() As Boolean
    Property SearchOptionSpace As Boolean
    Property SearchObjective As enuOptionSearchObjective
    Property Highest As Boolean
    Property AllowCrossATM As Boolean
    Property AllowExpiration As Boolean
    ''' <summary>
    ''' Strike and expiration offsets come as Min/Max Integer pairs.
    ''' </summary>
    Property StrikeMinOffset As Integer
    Property StrikeMaxOffset As Integer
    Property ExpMinOffset As Integer
    Property ExpMaxOffset As Integer
    Property AllowWeeklyOptions As Boolean
    ReadOnly Property Equivalencies As List(Of IOptionSearchEquivalency)

    ReadOnly Property Distances As List(Of IOptionSearchDistance)

End Interface
