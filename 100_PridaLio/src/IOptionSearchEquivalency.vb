''' <summary>
''' Declares, under a fixed COM Guid, a comparable rule that can be serialized to binary and that
''' links leg A values (LegA1, LegA2) to leg B values through an enuLegOperator comparison. The
''' operator enum has no explicit values, so it runs from 0 for enuLess to 4 for enuGreater.
''' </summary>
<System.Runtime.InteropServices.Guid("A3817D43-3904-4761-A0DA-4E7083D20EC4")> _
Public Interface IOptionSearchEquivalency

#Region "Nested Types"

    <System.Runtime.InteropServices.Guid("B92B80FB-53F4-4B31-8D4F-92211A9CCA89")> _
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

#End Region

#Region "Serialization"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#End Region

    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    ' NOTE: Values are maintained as percent!

    ' EQUIVALENCY: Leg A --> Leg B (must be LEQ)

    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer

    Property LegOperator() As enuLegOperator
End Interface
