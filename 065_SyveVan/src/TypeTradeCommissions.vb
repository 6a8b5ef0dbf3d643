' Groups one trade's cost settings: the calculation method, slippage, and entry and exit
' commissions.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("A30712BD-0B58-4682-B7B9-2CD247C11015")>
Public Structure TypeTradeCommissions
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure
