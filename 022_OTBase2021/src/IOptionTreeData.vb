' Declares COM-visible enums for operation result codes, historical fundamental data fields and
' option expiry types. A result code is 0 on success and negative on failure. Every code has an
' explicit value, so a number keeps its meaning wherever it is passed. The fundamental field enum
' carries first and last aliases that bound its range for iteration.
Imports System.Runtime.InteropServices

<GuidAttribute("3DD3739F-CEE1-4F01-AF97-770D84A5C52D")>
Public Enum enuErrorCode As Integer
    ' ::LookAt -- This Enum should not be extended or modified. New Eums must be added to dfnerrdef.h
    enuSuccess = 0

    ''' <summary>
    ''' Every failure code is below zero, so a result less than 0 is an error and a result equal to
    ''' enuSuccess is not.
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

    ''' <summary>
    ''' These values continue the same descending count, each one lower than the last.
    ''' </summary>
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

    ' ;new error messages sub version 1.3
    enuErrorPasswordLockedTooManyLoginFailures = -33
    enuErrorPasswordExpired = -34
    ' sub version 1.5
    enuErrorAccessDenied = -35
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    ' sub version 2.1 OEM variation
    enuErrorAPIIncorrectVersion = -38
    'sub version 2.1 concurrecy enhancement
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40
    enuErrorProgramaticDisconnect = -41
    enuErrorBadProductId = -42
    'sub version 2.2 streaming-volume playback
    enuErrorSlaveRetryingConnection = -43

    ''' <summary>
    ''' Streaming and history server errors come in pairs of adjacent values with the streaming one
    ''' first, e.g. -44 and -45, then -46 and -47.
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
    ''' The sequence jumps from -60 to -70, so -61 to -69 belong to no member; counting then
    ''' continues down to -75.
    ''' </summary>
    enuErrorStreamingServerServerFull = -60
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum

<GuidAttribute("D00DCDE1-DC3F-4D6B-AB77-B26708FBCD10")>
Public Enum enuFundamentalHistoricalField
    ''' <summary>
    ''' Zero lies outside the enuFirst to enuLast range and so is never one of the iterated fields.
    ''' </summary>
    enuNotSet = 0
    ''' <summary>
    ''' enuFirst shares 1 with enuBasicEPS and enuLast shares 16 with enuZacksIndustryRank, so a
    ''' loop from enuFirst to enuLast visits all 16 fields; a field added after 16 stays outside
    ''' that loop unless enuLast is raised to it.
    ''' </summary>
    enuFirst = 1
    enuBasicEPS = 1
    enuNetIncome = 2
    enuOperatingIncome = 3
    enuCashAndEquivalents = 4
    enuFreeCashFlow = 5
    enuNetCashFromOperatingActivities = 6
    enuTotalDebtEquityRatio = 7
    enuOperatingProfit = 8
    enuOperatingIncomeBeforeDepreciation = 9
    enuGrossMargin = 10
    enuLTMProfitMarginFromTotalOperations = 11
    enuEarningsDate = 12
    enuEarningsEstimate = 13
    enuDaysToEarnings = 14
    enuZacksRank = 15
    enuZacksIndustryRank = 16
    enuLast = 16

End Enum

<GuidAttribute("60D044BC-D75E-4148-8310-766BAD1C2951")>
Public Enum enuOptionType
    ''' <summary>
    ''' Zero is enuUnknown, which is also the value of an unassigned variable of this type.
    ''' </summary>
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
    enuIntraWeek = 4
End Enum
