Imports System.Runtime.InteropServices

''' <member name="enuOrderModificationUnknownError">An unknown error occured while modifying the order.  See event log for details.</member>
''' <member name="enuOrderModificationAlreadyExecuted">The order has already been executed.  It can no longer be cancelled or changed.</member>
''' <member name="enuOrderModificationUnknownOrder">Couldn't lock the order object.</member>
<Guid("51D88C67-B0C6-4FD7-AED9-A96E531BD8B9")> Public Enum enuOrderModification
''' <member name="enuOrderModificationSuccess">The order was submitted successfully to IB.  When it gets a reply back from IB, the order plan will be updated and an event will be fired.</member>
  enuOrderModificationSuccess
''' <member name="enuOrderModificationUnknownError">An unknown error occured while modifying the order.  See event log for details.</member>
  enuOrderModificationUnknownError
''' <member name="enuOrderModificationAlreadyExecuted">The order has already been executed.  It can no longer be cancelled or changed.</member>
  enuOrderModificationAlreadyExecuted
''' <member name="enuOrderModificationUnknownOrder">Couldn't lock the order object.</member>
  enuOrderModificationUnknownOrder
End Enum
