Option Strict On
Option Explicit On

''' <summary>
''' Shared P&amp;L and investment helpers for positions.
''' </summary>
Public Class CPositionUtils
    '******************************************************************************
    'Description:  Updates the P&L for a specified Position
    '
    'Modification history:
    '
    ' Date      Reason
    ' 07/06/08  Change ref to Position to ByVal, updating P&L
    '           has no knowledge of broker positions
    '******************************************************************************
    Public Shared Sub UpdatePositionPL(ByVal oPosition As IPosition, _
                                       ByVal dLastPrice As Double)
        Dim sNativeStack As String = ""
        Dim lPosition As Integer
        Dim oBuy As IPosition.TypePositionTransaction
        Dim oSell As IPosition.TypePositionTransaction
        
        Try
            
            ' With no transactions nothing is updated, not even LastPrice.
            If oPosition.NumTransactions <= 0 Then Exit Sub
            
            oPosition.RealizedPL = 0
            For lPosition = 0 To oPosition.NumTransactions - 1
                ' Each transaction is treated as the entry for the next one. Its own quantity and
                ' price are priced against the next transaction's price.
                oSell = oPosition.Transactions(lPosition)
                
                'Calculate the P&L from each transaction and add it
                'to our realized P&L. The last transaction is handled
                'at the end.
                If lPosition + 1 <= oPosition.NumTransactions - 1 Then
                    oBuy = oPosition.Transactions(lPosition + 1)
                    
                    ' Only futures apply PriceFactor, and forex, options and every other type use
                    ' the stock formula here.
                    If (oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
                        oPosition.RealizedPL = oPosition.RealizedPL + CalcFuturesReturn(oSell.fQuantity, oBuy.dPrice, oSell.dPrice, oPosition.PriceFactor)
                    Else
                        oPosition.RealizedPL = oPosition.RealizedPL + CalcStocksReturn(oSell.fQuantity, oBuy.dPrice, oSell.dPrice)
                    End If
                End If
            Next lPosition
            
            'The last transaction is calculated against the
            'last price to provide current P&L
            oPosition.LastPrice = dLastPrice
            If (oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
                ' After the loop, oSell holds the last transaction. Its quantity and price are
                ' valued at dLastPrice to give CurrentPL, which is replaced rather than added to.
                oPosition.CurrentPL = CalcFuturesReturn(oSell.fQuantity, dLastPrice, oSell.dPrice, oPosition.PriceFactor)
            Else
                oPosition.CurrentPL = CalcStocksReturn(oSell.fQuantity, dLastPrice, oSell.dPrice)
            End If
            
        Catch oExcept As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(oExcept, [Err].Number, [Err].Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub
    
    '******************************************************************************
    'Description:  Calculate the investment for a futures position
    'Parameters:   fQuantity    - quantity of shares
    '              dClose       - closing price
    '              dEntryPrice  - price of security at entry
    '              dMargin      - single-share futures margin value
    '              dPriceFactor - price factor
    'Returns:      Investment value
    '
    'Modification history:
    '
    ' Date      Reason
    ' 05/26/08  Created
    '******************************************************************************
    Public Shared Function CalcFuturesInvestment(ByVal fQuantity As Single, _
                                                  ByVal dClose As Double, _
                                                  ByVal dEntryPrice As Double, _
                                                  ByVal dMargin As Double, _
                                                  ByVal dPriceFactor As Double) As Double
        Dim sNativeStack As String = ""
        Dim dReturn As Double
        Dim dPL As Double
        Dim dInvestment As Double
        
        Try
            dPL = CalcFuturesReturn(fQuantity, dClose, dEntryPrice, dPriceFactor)
            ' The margin is added for longs and subtracted for shorts. For example, 2 contracts
            ' with a P&L of 500 and a margin of 1000 give 2500 when long and -1500 when short (500
            ' - 2000).
            If (fQuantity > 0) Then
                dInvestment = dPL + dMargin * Math.Abs(fQuantity)
            Else
                dInvestment = dPL - dMargin * Math.Abs(fQuantity)
            End If
            dReturn = dInvestment
            
        Catch oExcept As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(oExcept, [Err].Number, [Err].Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
        
        ' Returns 0 if an exception was caught and logged.
        CalcFuturesInvestment = dReturn
    End Function
    
    '******************************************************************************
    'Description:  Calculate the return from a stock position transaction
    'Parameters:   fQuantity    - quantity of shares
    '              dClose       - closing price
    '              dEntryPrice  - price of security at entry
    'Returns:      The return
    '
    'Modification history:
    '
    ' Date      Reason
    ' 05/26/08  Created
    '******************************************************************************
    Public Shared Function CalcStocksReturn(ByVal fQuantity As Single, _
                                             ByVal dClose As Double, _
                                             ByVal dEntryPrice As Double) As Double
        Dim sNativeStack As String = ""
        Dim dReturn As Double
        
        Try
            'If we bought shares subtract entry cost from
            'the close value
            If (fQuantity > 0) Then
                ' For example, 100 shares entered at 10 and closed at 12 give 1200 - 1000 = 200.
                dReturn = (fQuantity * dClose) - (fQuantity * dEntryPrice)
                
                'If we shorted shares subtract the close value
                'from the sale price value
            Else
                ' For example, -100 shares entered at 10 and closed at 12 give 1000 - 1200 = -200.
                dReturn = (Math.Abs(fQuantity) * dEntryPrice) - (Math.Abs(fQuantity) * dClose)
            End If
            
        Catch oExcept As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(oExcept, [Err].Number, [Err].Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
        
        CalcStocksReturn = dReturn
    End Function
    
    '******************************************************************************
    'Description:  Calculate the return from a futures position
    'Parameters:   fQuantity    - quantity of shares
    '              dClose       - closing price
    '              dEntryPrice  - price of security at entry
    '              dPriceFactor - price factor
    'Returns:      The return
    '
    'Modification history:
    '
    ' Date      Reason
    ' 01/15/08  Created
    '******************************************************************************
    Public Shared Function CalcFuturesReturn(ByVal fQuantity As Single, _
                                              ByVal dClose As Double, _
                                              ByVal dEntryPrice As Double, _
                                              ByVal dPriceFactor As Double) As Double
        Dim sNativeStack As String = ""
        Dim dReturn As Double
        
        Try
            If (fQuantity > 0) Then
                ' For example, 2 contracts from 100 to 105 with a price factor of 50 give 5 * 50 *
                ' 2 = 500.
                dReturn = ((dClose - dEntryPrice) * dPriceFactor) * fQuantity
            Else
                ' Shorts gain when the close is below the entry. For example, -2 contracts from
                ' 100 to 95 with a factor of 50 give 5 * 50 * 2 = 500.
                dReturn = ((dEntryPrice - dClose) * dPriceFactor) * Math.Abs(fQuantity)
            End If
            
        Catch oExcept As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(oExcept, [Err].Number, [Err].Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
        
        CalcFuturesReturn = dReturn
    End Function
End Class
