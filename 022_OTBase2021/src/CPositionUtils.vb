''' <summary>
''' Shared profit-and-loss arithmetic for positions. UpdatePositionPL walks a position's
''' transactions pairwise and writes RealizedPL, LastPrice and CurrentPL back onto it. It uses
''' CalcFuturesReturn for futures and CalcStocksReturn for every other symbol type.
''' CalcFuturesInvestment builds on CalcFuturesReturn by adding or subtracting margin. Each method
''' logs the exceptions its filter accepts, after which the functions return 0.
''' </summary>
Public Class CPositionUtils

  ''' <summary>
  ''' Each transaction's quantity is priced against the next transaction's price and summed into
  ''' RealizedPL. The last transaction against dLastPrice gives CurrentPL.
  ''' </summary>
  Public Shared Sub UpdatePositionPL(ByVal oPosition As IPosition, ByVal dLastPrice As Double)

    Const sPROCEDURE_NAME As String = "UpdatePositionPL"
    Dim sERR_MESSAGE As String = String.Empty
    Dim oLastTrans As IPosition.TypePositionTransaction

    Try

      ' With no transactions the position is left untouched, including LastPrice.
      If oPosition.NumTransactions < 1 Then
        Exit Sub

      Else
        ' RealizedPL is rebuilt from zero on each call, so repeated calls give the same total
        ' instead of accumulating.
        oPosition.RealizedPL = 0
        For i = 0 To oPosition.NumTransactions - 1
          oLastTrans = oPosition.Transactions(i)

          ' For a stock, transactions of 100 at 10 and then 50 at 12, with a last price of 11,
          ' give RealizedPL 100 × (12 − 10) = 200 and CurrentPL 50 × (11 − 12) = −50.
          If i + 1 <= oPosition.NumTransactions - 1 Then
            Dim oTrans As IPosition.TypePositionTransaction = oPosition.Transactions(i + 1)

            If oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture Then
              oPosition.RealizedPL += CalcFuturesReturn(oLastTrans.fQuantity, oTrans.dPrice, oLastTrans.dPrice, oPosition.PriceFactor)
            Else
              oPosition.RealizedPL += CalcStocksReturn(oLastTrans.fQuantity, oTrans.dPrice, oLastTrans.dPrice)
            End If

          End If

        Next

      End If

      oPosition.LastPrice = dLastPrice

      If oPosition.SymbolType = enuSymbolType.enuSymbolTypeFuture Then
        ' After the loop, oLastTrans holds the final transaction, so only its quantity and price
        ' are marked against dLastPrice.
        oPosition.CurrentPL = CalcFuturesReturn(oLastTrans.fQuantity, dLastPrice, oLastTrans.dPrice, oPosition.PriceFactor)
      Else
        oPosition.CurrentPL = CalcStocksReturn(oLastTrans.fQuantity, dLastPrice, oLastTrans.dPrice)
      End If

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Sub

  Public Shared Function CalcFuturesInvestment(ByVal fQuantity As Single,
                                        ByVal dClose As Double,
                                        ByVal dEntryPrice As Double,
                                        ByVal dMargin As Double,
                                        ByVal dPriceFactor As Double) As Double

    Const sPROCEDURE_NAME As String = "CalcFuturesInvestment"
    Dim sERR_MESSAGE As String = String.Empty

    Try
      Dim dCost As Double = CalcFuturesReturn(fQuantity, dClose, dEntryPrice, dPriceFactor)

      ' Margin is added for a long quantity and subtracted otherwise. For example, quantity −2,
      ' entry 100, close 105, price factor 50 and margin 1000 give −500 − 2000 = −2500.
      If fQuantity > 0 Then
        Return dCost + (dMargin * Math.Abs(fQuantity))
      Else
        Return dCost - (dMargin * Math.Abs(fQuantity))
      End If

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Function

  Public Shared Function CalcStocksReturn(ByVal fQuantity As Single,
                               ByVal dClose As Double,
                               ByVal dEntryPrice As Double) As Double

    Const sPROCEDURE_NAME As String = "CalcStocksReturn"
    Dim sERR_MESSAGE As String = String.Empty

    Try

      ' Long and short positions are priced from opposite sides. For example, −100 shares entered
      ' at 50 and closed at 45 give 100 × 50 − 100 × 45 = 500. A zero quantity takes the short
      ' branch and returns 0.
      If fQuantity > 0 Then
        Return (fQuantity * dClose) - (fQuantity * dEntryPrice)
      Else
        Return (Math.Abs(fQuantity) * dEntryPrice) - (Math.Abs(fQuantity) * dClose)
      End If

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Function

  Public Shared Function CalcFuturesReturn(ByVal fQuantity As Single,
                                    ByVal dClose As Double,
                                    ByVal dEntryPrice As Double,
                                    ByVal dPriceFactor As Double) As Double

    Const sPROCEDURE_NAME As String = "CalcFuturesReturn"
    Dim sERR_MESSAGE As String = String.Empty

    Try

      ' Quantity 2, entry 100, close 105 and price factor 50 give 5 × 50 × 2 = 500. A short uses
      ' entry minus close, so a falling price yields a gain.
      If fQuantity > 0 Then
        Return (dClose - dEntryPrice) * dPriceFactor * fQuantity
      Else
        Return (dEntryPrice - dClose) * dPriceFactor * Math.Abs(fQuantity)
      End If

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Function

End Class
