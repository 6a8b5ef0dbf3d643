' Holds a pair of leg numbers with minimum and maximum strike and expiration distances. It
' serializes to binary and compares through its own typed CompareTo rather than IComparable.
Imports System.Runtime.InteropServices

<Guid("7789998B-E417-4116-8C22-CC27EE5CFA66")> _
Public Interface IOptionSearchDistance
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

  Property Leg1() As Integer
  Property Leg2() As Integer
  Property MinStrikeDistance() As Integer
  Property MinExpirationDistance() As Integer
  Property MaxStrikeDistance() As Integer
  Property MaxExpirationDistance() As Integer
End Interface
