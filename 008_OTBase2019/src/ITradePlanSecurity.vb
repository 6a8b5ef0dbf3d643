' Declares the COM contract for one security in a trade plan. It covers symbol and country, open
' and close dates, prices and quantities, a read-only average cost, and margin with its margin
' type and an intraday or overday trade type.
Imports System.Runtime.InteropServices

<Guid("E1AEEA00-8F45-4ECD-B3BD-071D77CC134C")>
Public Interface ITradePlanSecurity
    ''' <summary>
    ''' These members have no explicit values, so standard margin is 0 and RegT margin is 1.
    ''' </summary>
    Enum enuMarginType
        enuUseStandardMargin
        enuUseRegTMargin
    End Enum

    Enum enuTradeType
        enuIntraday
        enuOverday
    End Enum

    Property Symbol() As String
    Property Country() As String

    Property OpenDate() As Date
    Property OpenPrice() As Double
    Property OpenQuantity() As Integer

    ReadOnly Property AverageCost() As Double
        Property CloseDate() As Date
        Property ClosePrice() As Double
        Property CloseQuantity() As Integer

        Property Margin() As Double

        Property TimeInTrade() As Single
        Property DeclaredOBPE() As Single
        Property DeclaredOBPN() As Single

        Property MarginType() As enuMarginType
        Property TradeType() As enuTradeType

    Property Summary() As Boolean
    Property SharesOptimized() As Boolean
End Interface
