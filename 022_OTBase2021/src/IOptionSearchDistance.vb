''' <summary>
''' Holds Integer strike and expiration distance limits plus two legs for an option search, with
''' binary write and read and a typed CompareTo against another IOptionSearchDistance.
''' </summary>
<System.Runtime.InteropServices.Guid("09546192-0CB4-4ABA-B1CB-7468D1F97950")> _
Public Interface IOptionSearchDistance

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    ' Properties:-

    '       The old legacy of "leg as month".
    Property Leg1() As Integer
    Property Leg2() As Integer

    Property MinStrikeDistance() As Integer
    Property MinExpirationDistance() As Integer
    Property MaxStrikeDistance() As Integer
    Property MaxExpirationDistance() As Integer

End Interface
