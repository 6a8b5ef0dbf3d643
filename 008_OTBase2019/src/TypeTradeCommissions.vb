' Commission settings: nCalculationMethod picks net or percent, with slippage and separate entry
' and exit commissions.
Imports System.Runtime.InteropServices

<Guid("9A284F81-C676-458B-88DA-A3F2E88D1833")> _
Public Structure TypeTradeCommissions
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure
