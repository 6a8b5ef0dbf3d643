' Relates leg pair A to leg pair B with a comparison operator. Instances can be compared and
' round-tripped through binary streams.
Imports System.Runtime.InteropServices
Imports System.IO
<Guid("D5917595-716F-4169-9D3B-EB988561785A")>
Public Interface IOptionSearchEquivalency

    ''' <summary>
    ''' The members have no explicit values, so they number from 0: enuLess is 0, enuEqual is 2 and
    ''' enuGreater is 4. Inserting a member renumbers any stored values.
    ''' </summary>
    <Guid("71B6F7AE-BFE1-4248-B3F1-29E68D879C5C")>
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    ' Method
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer
    Property LegOperator() As enuLegOperator
End Interface
