' Holds slippage and entry and exit commissions, with nCalculationMethod choosing net or percent.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("80CD8A9C-7B6C-4822-883C-4AF51A2D9912")> _
Public Structure TypeTradeCommissions
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure
