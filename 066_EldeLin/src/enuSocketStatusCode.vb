' Socket status codes: a block numbered 0 to 13 by member order, then codes from 100 up.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("998FBF1B-0EAB-4a86-BB17-0F4BCA1E80FE")> Public Enum enuSocketStatusCode
  ''' <summary>
  ''' Values follow member order through enuSocketStatusInvalidVersion at 13; the blank line does
  ''' not restart the numbering.
  ''' </summary>
  enuSocketStatusConnected
  enuSocketStatusDisconnected
  enuSocketStatusLoginSuccess
  enuSocketStatusRetryingConnection
  enuSocketStatusInternalServer
  enuSocketStatusExternalServer

  enuSocketStatusSuccess
  enuSocketStatusFailure
  enuSocketStatusInvalidRequest
  enuSocketStatusUnauthorized
  enuSocketStatusNotFound
  enuSocketStatusServerBusy
  enuSocketStatusInvalidUserNamePassword
  enuSocketStatusInvalidVersion

  ''' <summary>
  ''' The explicit 100 restarts the count here; members without a value take the previous value plus
  ''' one.
  ''' </summary>
  enuSocketStatus100_NotFound = 100
  enuSocketStatus101_InvalidSymbol
  enuSocketStatus111_ExchangeMessage = 111
  enuSocketStatus113_SymbolMessage
  enuSocketStatus115_SymbolNotFound
  enuSocketStatus150_SymbolProperty = 150
  enuSocketStatus151_SymbolPropertyNotFound = 151
  enuSocketStatus500_GenericError = 500
End Enum
