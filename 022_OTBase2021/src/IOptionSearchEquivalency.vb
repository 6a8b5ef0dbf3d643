' Relates two legs, each holding two Integers, through a comparison operator, with binary write
' and read and CompareTo. enuLegOperator runs from enuLess at 0 to enuGreater at 4.
Imports System.IO
<System.Runtime.InteropServices.Guid("8968177E-2FF6-4643-9013-5B5E119AD49F")> _
Public Interface IOptionSearchEquivalency
    <System.Runtime.InteropServices.Guid("27417C19-C1FF-4DC3-9FEB-F6FCE2218DA2")> _
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    ' Methods:
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    ' Properties:-
    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer
    Property LegOperator() As enuLegOperator

End Interface
