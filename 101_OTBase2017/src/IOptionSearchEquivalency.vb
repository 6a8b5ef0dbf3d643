' Declares a COM-visible rule relating leg pair A to leg pair B through one of five operators,
' with binary persistence and comparison.
Option Strict On

Imports System.Runtime.InteropServices

<GuidAttribute("A93FC3D8-AF44-45B2-BB16-3804B6A70B0F")> _
Public Interface IOptionSearchEquivalency

    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    <GuidAttribute("647B2532-5AC4-4B50-9F43-522A118183C8")> _
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    Property LegA1() As Integer
    Property LegA2() As Integer
    Property LegB1() As Integer
    Property LegB2() As Integer
    Property LegOperator() As enuLegOperator

End Interface
