<System.Runtime.InteropServices.Guid("8A968417-BD27-45AD-A810-0293573D1630")> _
Public Interface IOptionSearchDistance

#Region "Serialization"

    ''' <summary>
    ''' FromBinary must mirror ToBinary's field order and types exactly.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#End Region

    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    ' NOTE: Values are maintained as percent!

    ' Legs
    Property Leg1() As Integer                 ' 0 = Index of Leg 1
    Property Leg2() As Integer                 ' 0 = Index of Leg 2

    ' Strike difference
    Property MinStrikeDistance() As Integer    '% difference relative to A
    Property MinExpirationDistance() As Integer     '% difference relative to A
    ''' <summary>
    ''' Whole-number percentages: 10 means 10% relative to A, and fractions of a percent cannot be
    ''' expressed.
    ''' </summary>
    Property MaxStrikeDistance() As Integer ' % difference relative to A
    Property MaxExpirationDistance() As Integer     '% difference relative to A
End Interface
