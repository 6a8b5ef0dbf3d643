' Real-time feed states: -1 failure, 1 success, 2 to 14 logon, lookup and connection outcomes.
Imports System.Runtime.InteropServices

<Guid("D5AFB3B3-E2DA-4D44-AC36-240EA2E1BBE9")> Public Enum enuRTStatusCode
  enuRTFailure = -1
  ''' <summary>
  ''' Zero is an unset variable's default, so an untouched status reads as not initialized.
  ''' </summary>
  enuRTNotInitialized = 0
  enuRTSuccess = 1
  enuRTServerClosed = 2
  enuRTLogoff = 3
  enuRTLogonFailed = 4
  enuRTLogonOK = 5
  enuRTMaxConnectionsReached = 6
  enuRTUserNotFound = 7
  enuRTPasswordNotFound = 8
  enuRTSymbolNotFound = 9
  enuRTTimeout = 10
  enuRTConnectFailed = 11
  enuRTInitializePending = 12
  enuRTDisconnected = 13
  enuRTReconnecting = 14
End Enum
