' Relates two pairs of legs through a comparison operator, with binary persistence and ordering.
Imports System.Runtime.InteropServices

Imports System.IO
<Guid("9DB51513-05CC-4DCC-BF78-868A67D1C893")>
Public Interface IOptionSearchEquivalency

	<Guid("36313082-393A-4284-AE5C-04EB3431D95A")>
	Enum enuLegOperator
		enuLess
		enuLessOrEqual
		enuEqual
		enuGreaterOrEqual
		enuGreater
	End Enum

	Sub ToBinary(oWriter As BinaryWriter)
	Sub FromBinary(oReader As BinaryReader)
	Function CompareTo(oEquivalency As IOptionSearchEquivalency) As Integer

	Property LegA1() As Integer
	Property LegA2() As Integer
	Property LegB1() As Integer
	Property LegB2() As Integer
	Property LegOperator() As enuLegOperator

End Interface
