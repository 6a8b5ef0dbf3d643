' Gives the allowed strike and expiration distance between two legs, identified by Leg1 and Leg2.
' Instances can be compared and round-tripped through binary streams.
Imports System.Runtime.InteropServices
Imports System.IO

<Guid("A7D38651-3807-43F4-8AD1-3406222EBC80")>
Public Interface IOptionSearchDistance

    ' Method
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    ''' <summary>
    ''' Leg1 and Leg2 are integer leg identifiers, and the Min/Max pairs below bound their
    ''' separation.
    ''' </summary>
    Property Leg1() As Integer
    Property Leg2() As Integer
    Property MinStrikeDistance() As Integer
    Property MinExpirationDistance() As Integer
    Property MaxStrikeDistance() As Integer
    Property MaxExpirationDistance() As Integer

End Interface
