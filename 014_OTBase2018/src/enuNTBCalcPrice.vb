''' <summary>
''' Price inputs for a calculation; zero is invalid and the rest run 1 to 3.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("BF23ECA2-DEC0-4841-BF64-3DA0A3E5B698")> _
Public Enum enuNTBCalcPrice
    enuInvalid = 0
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum
