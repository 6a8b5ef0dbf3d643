' Declares a COM-visible rule linking two legs by number to minimum and maximum strike and
' expiration distances, with binary persistence and comparison.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("7F61F105-3FDC-422F-A975-A9C8BAC48A9C")> _
Public Interface IOptionSearchDistance

    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    ''' <summary>
    ''' Must read in the order ToBinary writes.
    ''' </summary>
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    Property Leg1() As Integer
    Property Leg2() As Integer
    Property MinStrikeDistance() As Integer
    Property MinExpirationDistance() As Integer
    Property MaxStrikeDistance() As Integer
    Property MaxExpirationDistance() As Integer


End Interface
