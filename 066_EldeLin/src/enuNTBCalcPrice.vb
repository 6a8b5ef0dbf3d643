' Price basis, 1 to 3; 0 is enuInvalid.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("6C16BC38-0924-4ed8-BC75-4B69F011736D")> Public Enum enuNTBCalcPrice
    enuInvalid = 0
    enuClose
    enuHighLow
    enuOpenHighLowClose
End Enum
