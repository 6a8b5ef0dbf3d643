' Declares one distance rule between two option legs, given by Leg1 and Leg2, with minimum and
' maximum strike and expiration distances. It can be written and read in binary form and compared
' with another rule.
Imports System.Runtime.InteropServices
<Guid("E1D2F94C-7C8C-455f-A6E3-A2786EB345B5")> _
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
