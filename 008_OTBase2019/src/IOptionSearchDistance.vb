' Defines a constraint between two legs, given by integer indices, with minimum and maximum strike
' and expiration distances, plus binary persistence and comparison.
Imports System.Runtime.InteropServices

Imports System.IO
<Guid("7603F445-973D-41E7-82A6-D882C80D5B39")> _
Public Interface IOptionSearchDistance

  Sub ToBinary(oWriter As BinaryWriter)
  Sub FromBinary(oReader As BinaryReader)
  Function CompareTo(oDistance As IOptionSearchDistance) As Integer

  Property Leg1() As Integer
  Property Leg2() As Integer

  Property MinStrikeDistance() As Integer
  Property MinExpirationDistance() As Integer

  Property MaxStrikeDistance() As Integer
  Property MaxExpirationDistance() As Integer

End Interface
