' Relates two leg pairs, A and B, through a comparison operator, with binary serialization and a
' typed CompareTo.
Imports System.Runtime.InteropServices

<Guid("98D65775-F3B8-4CCA-8A98-77671F16DCB7")> _
Public Interface IOptionSearchEquivalency
  <Guid("4CD5A99B-2A46-4615-B338-EF199CAE3A4A")> _
  Enum enuLegOperator
    ''' <summary>
    ''' The explicit numbers order the operators from less, through equal, to greater.
    ''' </summary>
    enuLess = 0
    enuLessOrEqual = 1
    enuEqual = 2
    enuGreaterOrEqual = 3
    enuGreater = 4
  End Enum

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

  Property LegA1() As Integer
  Property LegA2() As Integer
  Property LegB1() As Integer
  Property LegB2() As Integer
  Property LegOperator() As enuLegOperator
End Interface
