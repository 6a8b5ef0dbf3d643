' Declares a COM-visible contract for one option-search equivalency. It holds four Integer values,
' LegA1, LegA2, LegB1 and LegB2, which are related by a LegOperator. A ToBinary/FromBinary pair
' persists it, and CompareTo orders it against another equivalency.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0423000F-241F-4424-9577-674DD9110858")>
Public Interface IOptionSearchEquivalency
    <Guid("042896DD-B531-43D0-BF87-72D031933A9E")>
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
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
