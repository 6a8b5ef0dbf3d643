' Declares one comparison rule between option legs: LegA1, LegA2, LegB1 and LegB2 name the legs,
' and LegOperator picks the relation.
Imports System.Runtime.InteropServices
<Guid("9B5811B7-7FE3-40d4-AF5C-6F44125AF8FE")> _
Public Interface IOptionSearchEquivalency
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer
    <Guid("256B1C36-6FF4-42a8-91CD-233CC9175258")> Enum enuLegOperator
        ''' <summary>
        ''' enuLess is 0 and enuGreater is 4, in declaration order.
        ''' </summary>
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    Property LegOperator() As enuLegOperator
End Interface
