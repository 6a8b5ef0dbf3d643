Imports System.Runtime.InteropServices

''' <member name="enuPlaceOrderResultSuccess">The order was submitted successfully to IB.  When it gets a reply back from IB, the order plan will be updated and an event will be fired.</member>
''' <member name="enuPlaceOrderResultUnknownError">An unknown error occured while submitting the order.  See event log for details.</member>
''' <member name="enuPlaceOrderResultUnknownSymbol">The symbol wasn't recognized as a valid symbol to trade.  Check symbol and make sure it is a valid IB symbol.</member>
''' <member name="enuPlaceOrderResultNotEnoughMoney">There was not enough money to make the trade.  Use enuOrderTransactionsBuy, enuOrderTransactionsSell, enuOrderTransactionsSellShort, enuOrderTransactionsCover.</member>
''' <member name="enuPlaceOrderResultInvalidOrder">An invalid order was entered.</member>
''' <member name="enuPlaceOrderResultCantShort">Cant short this symbol.</member>
''' <member name="enuPlaceOrderResultNotUpTick">Can only short on as uptick.</member>
''' <member name="enuPlaceOrderResultRejected">The broker rejected the order.</member>
''' <member name="enuPlaceOrderResultPendingSubmit">The order is in a state of PendingSubmit as reported by IB.</member>
''' <member name="enuPlaceOrderResultPendingCancel">The order is in a state of PendingCancel as reported by IB.</member>
''' <member name="enuPlaceOrderResultPreSubmitted">The order is in a state of PreSubmitted as reported by IB.</member>
<Guid("92C3D483-A57A-4CB7-BBD9-B03348A2FBCB")> Public Enum enuPlaceOrderResult
''' <member name="enuPlaceOrderResultSuccess">The order was submitted successfully to IB.  When it gets a reply back from IB, the order plan will be updated and an event will be fired.</member>
  enuPlaceOrderResultSuccess
''' <member name="enuPlaceOrderResultUnknownError">An unknown error occured while submitting the order.  See event log for details.</member>
  enuPlaceOrderResultUnknownError
''' <member name="enuPlaceOrderResultUnknownSymbol">The symbol wasn't recognized as a valid symbol to trade.  Check symbol and make sure it is a valid IB symbol.</member>
  enuPlaceOrderResultUnknownSymbol
''' <member name="enuPlaceOrderResultNotEnoughMoney">There was not enough money to make the trade.  Use enuOrderTransactionsBuy, enuOrderTransactionsSell, enuOrderTransactionsSellShort, enuOrderTransactionsCover.</member>
  enuPlaceOrderResultNotEnoughMoney
''' <member name="enuPlaceOrderResultInvalidOrder">An invalid order was entered.</member>
  enuPlaceOrderResultInvalidOrder
''' <member name="enuPlaceOrderResultCantShort">Cant short this symbol.</member>
  enuPlaceOrderResultCantShort
''' <member name="enuPlaceOrderResultNotUpTick">Can only short on as uptick.</member>
  enuPlaceOrderResultNotUpTick
''' <member name="enuPlaceOrderResultRejected">The broker rejected the order.</member>
  enuPlaceOrderResultRejected
''' <member name="enuPlaceOrderResultPendingSubmit">The order is in a state of PendingSubmit as reported by IB.</member>
  enuPlaceOrderResultPendingSubmit
''' <member name="enuPlaceOrderResultPendingCancel">The order is in a state of PendingCancel as reported by IB.</member>
  enuPlaceOrderResultPendingCancel
''' <member name="enuPlaceOrderResultPreSubmitted">The order is in a state of PreSubmitted as reported by IB.</member>
  enuPlaceOrderResultPreSubmitted

End Enum
