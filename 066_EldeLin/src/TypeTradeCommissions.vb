' Slippage and entry and exit commissions, tagged by a net or percent calculation method.
Imports System.Runtime.InteropServices

<Guid("CB933676-EFBD-4E78-9628-479431D72573")> _
Public Structure TypeTradeCommissions
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure
