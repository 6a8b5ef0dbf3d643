' Result codes for connection and data-feed operations: enuSuccess is 0 and every failure is a
' distinct negative number, so a caller can test for failure with a value below zero. The enum
' carries a COM Guid, and Option Strict On requires an explicit cast from an Integer code.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' All values are explicit, so members can be reordered without changing any code's number.
''' </summary>
<Guid("E6F75488-AB52-4C0E-ACCD-0C75D36C1E48")> Public Enum enuErrorCode
    enuSuccess = 0
    ''' <summary>
    ''' Codes from -1 to -60 step down by one with no gaps.
    ''' </summary>
    enuErrorServerBusy = -1
    enuErrorTooManyConnections = -2
    enuErrorAlreadyConnected = -3
    enuErrorWrongUserName = -4
    enuErrorWrongPassword = -5
    enuErrorWrongUserNamePassword = -6
    enuErrorClosedByAdmin = -7
    enuErrorServerNotAvailable = -8
    enuErrorNotEntitled = -9
    enuErrorAddressChange = -10
    enuErrorNotEndOfDay = -11
    enuErrorNotConnected = -12
    enuErrorMemoryAlloc = -13
    enuErrorNotSupported = -14
    enuErrorNotInitialized = -15
    enuErrorInvalidParam = -16
    enuErrorInvalidHostAddress = -17
    enuErrorConnRefused = -18
    enuErrorWinsock = -19
    enuErrorProxy = -20
    enuErrorServerClosed = -21
    enuErrorTooManySymbols = -22
    enuErrorInvalidSymbol = -23
    enuErrorConnectTimeout = -24
    enuErrorLoginCancelledByUser = -25
    enuErrorInvalidProgID = -26
    enuErrorUnknown = -27
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32
    enuErrorPasswordLockedTooManyLoginFailures = -33
    enuErrorPasswordExpired = -34
    enuErrorAccessDenied = -35
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40
    enuErrorProgramaticDisconnect = -41
    enuErrorBadProductId = -42
    enuErrorSlaveRetryingConnection = -43
    ''' <summary>
    ''' From here most codes come in streaming and history-server pairs one value apart, for example
    ''' -48 and -49 for CRC.
    ''' </summary>
    enuErrorDisconnectedFromStreamingServer = -44
    enuErrorDisconnectedFromHistoryServer = -45
    enuErrorStreamingServerConnection = -46
    enuErrorHistoryServerConnection = -47
    enuErrorStreamingServerCRC = -48
    enuErrorHistoryServerCRC = -49
    enuErrorStreamingServerDropPacket = -50
    enuErrorHistoryServerDropPacket = -51
    enuErrorStreamingServerDataLen = -52
    enuErrorHistoryServerDataLen = -53
    enuErrorStreamingServerDropRequestOut = -54
    enuErrorHistoryServerDropRequestOut = -55
    enuErrorStreamingServerDropRequestIn = -56
    enuErrorHistoryServerDropRequestIn = -57
    enuErrorStreamingServerSlaveRetryConnection = -58
    enuErrorHistoryServerSlaveRetryConnection = -59
    ''' <summary>
    ''' Numbering jumps here from -60 to -70, so no member has a value between -61 and -69, and
    ''' casting such an Integer gives an unnamed value whose ToString is just the number.
    ''' </summary>
    enuErrorStreamingServerServerFull = -60
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75

End Enum
