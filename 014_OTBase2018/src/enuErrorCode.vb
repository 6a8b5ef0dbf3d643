''' <summary>
''' Result codes where enuSuccess is zero and every failure is a negative Integer, so success and
''' failure can be told apart by comparing with zero or by the sign. The failures cover login and
''' account problems, connection and network errors, API installation problems, and separate
''' streaming-server and history-server transport faults. Members are grouped by cause rather than
''' by severity, and their numbers run downward from -1.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("36876A0A-F0BB-4ACA-A78D-ED830FD53C5D")> _
 Public Enum enuErrorCode As Integer
    enuSuccess = 0
    ''' <summary>
    ''' In Visual Basic, a hex literal with no type suffix that fits in 32 bits is an Integer, so
    ''' &amp;HFFFFFFFF is -1 and &amp;HFFFFFFFE is -2. Each following member is one lower, so the
    ''' low byte is 256 minus the magnitude of the code; for example, &amp;HFFFFFFE5 below is -27.
    ''' </summary>
    enuErrorServerBusy = &HFFFFFFFF
    enuErrorTooManyConnections = &HFFFFFFFE
    enuErrorAlreadyConnected = &HFFFFFFFD
    enuErrorWrongUserName = &HFFFFFFFC
    enuErrorWrongPassword = &HFFFFFFFB
    enuErrorWrongUserNamePassword = &HFFFFFFFA
    enuErrorClosedByAdmin = &HFFFFFFF9
    enuErrorServerNotAvailable = &HFFFFFFF8
    enuErrorNotEntitled = &HFFFFFFF7
    enuErrorAddressChange = &HFFFFFFF6
    enuErrorNotEndOfDay = &HFFFFFFF5
    enuErrorNotConnected = &HFFFFFFF4
    enuErrorMemoryAlloc = &HFFFFFFF3
    enuErrorNotSupported = &HFFFFFFF2
    enuErrorNotInitialized = &HFFFFFFF1
    enuErrorInvalidParam = &HFFFFFFF0
    enuErrorInvalidHostAddress = &HFFFFFFEF
    enuErrorConnRefused = &HFFFFFFEE
    enuErrorWinsock = &HFFFFFFED
    enuErrorProxy = &HFFFFFFEC
    enuErrorServerClosed = &HFFFFFFEB
    enuErrorTooManySymbols = &HFFFFFFEA
    enuErrorInvalidSymbol = &HFFFFFFE9
    enuErrorConnectTimeout = &HFFFFFFE8
    enuErrorLoginCancelledByUser = &HFFFFFFE7
    enuErrorInvalidProgID = &HFFFFFFE6
    enuErrorUnknown = &HFFFFFFE5
    enuErrorAccountViolation = &HFFFFFFE4
    enuErrorBadResponse = &HFFFFFFE3
    enuErrorBadData = &HFFFFFFE2
    enuErrorFatal = &HFFFFFFE1
    enuErrorComponentNotRegistered = &HFFFFFFE0
    enuErrorPasswordLockedTooManyLoginFailures = &HFFFFFFDF
    enuErrorPasswordExpired = &HFFFFFFDE
    enuErrorAccessDenied = &HFFFFFFDD
    enuErrorAPINotInstalled = &HFFFFFFDC
    enuErrorAPIInstallationCorrupted = &HFFFFFFDB
    enuErrorAPIIncorrectVersion = &HFFFFFFDA
    enuErrorUserWorkOffline = &HFFFFFFD9
    enuErrorAPIInstallationEnforced = &HFFFFFFD8
    enuErrorProgramaticDisconnect = &HFFFFFFD7
    enuErrorBadProductId = &HFFFFFFD6
    enuErrorSlaveRetryingConnection = &HFFFFFFD5
    enuErrorDisconnectedFromStreamingServer = &HFFFFFFD4
    enuErrorDisconnectedFromHistoryServer = &HFFFFFFD3
    enuErrorStreamingServerConnection = &HFFFFFFD2
    enuErrorHistoryServerConnection = &HFFFFFFD1
    enuErrorStreamingServerCRC = &HFFFFFFD0
    enuErrorHistoryServerCRC = &HFFFFFFCF
    enuErrorStreamingServerDropPacket = &HFFFFFFCE
    enuErrorHistoryServerDropPacket = &HFFFFFFCD
    enuErrorStreamingServerDataLen = &HFFFFFFCC
    enuErrorHistoryServerDataLen = &HFFFFFFCB
    enuErrorStreamingServerDropRequestOut = &HFFFFFFCA
    enuErrorHistoryServerDropRequestOut = &HFFFFFFC9
    enuErrorStreamingServerDropRequestIn = &HFFFFFFC8
    enuErrorHistoryServerDropRequestIn = &HFFFFFFC7
    enuErrorStreamingServerSlaveRetryConnection = &HFFFFFFC6
    enuErrorHistoryServerSlaveRetryConnection = &HFFFFFFC5
    enuErrorStreamingServerServerFull = &HFFFFFFC4
    ''' <summary>
    ''' The sequence jumps here. &amp;HFFFFFFC4 above is -60 and &amp;HFFFFFFBA is -70, so no member
    ''' uses -61 through -69. The remaining codes run from -70 down to -75 at &amp;HFFFFFFB5, so
    ''' code must not treat the values as contiguous.
    ''' </summary>
    enuErrorHistoryServerServerFull = &HFFFFFFBA
    enuErrorStreamingServerStackFull = &HFFFFFFB9
    enuErrorHistoryServerStackFull = &HFFFFFFB8
    enuErrorStreamingServerUnknown = &HFFFFFFB7
    enuErrorHistoryServerUnknown = &HFFFFFFB6
    enuErrorSetServerInsterestTimeout = &HFFFFFFB5

End Enum
