Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
'Trading commissions type variable.
''' <summary>
''' A default value has nCalculationMethod 0, which is enuCalculationMethodNet.
''' </summary>
<Guid("4B432989-9327-4646-BCFC-4950A984B1F0")> Public Structure TypeTradeCommissions
    'calculation method: 0 net, 1 percent
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure
