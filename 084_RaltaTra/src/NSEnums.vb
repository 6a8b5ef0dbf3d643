' Enumerations of the data engine (error codes, download and update status, data protocol, tree icons, vendors) and the
' delegate that reports a download's status.

''' <summary>Codes of the data servers' error replies and of the engine's own errors (CNSException.ErrorCode).</summary>
Public Enum enuNSError
    enuNoError = 0
    enuNotInitialized
    enuUserAbort
    enuServerNotAvailable
    enuDistrServerNotAvailable
    enuCysaTroServerNotAvailable
    enuOmniVestServerNotAvailable
    enuHistServerNotAvailable
    enuServerBusy
    enuInvalidUserPassword
    enuInvalidCookie
    enuAccountViolation
    enuAccessDenied
    enuNotEntitled
    enuInvalidSymbol
    enuTooManySymbols
    enuTimeout
    enuWinSock
    enuOutOfMemory
    enuSystemException
    enuParsingError
    enuInvalidPC
    enuNoDataAvailable
    enuNotConnected
    enuServerDisconnect
    enuConfigError
    enuBadData
    enuInvalidArgument
    enuInternetError
    enuBinSerialError
    enuXMLSerialError
    enuUnknown
End Enum

Public Enum enuEventClass
    enuNormal = 0
End Enum

Public Enum enuEventCategory
    enuOther = 0
End Enum

''' <summary>Check box state of a list node in the scan-list tree.</summary>
Public Enum enuCheckBoxState
    enuNone = 0
    enuUnchecked
    enuChecked
    enuLocked
End Enum

''' <summary>What a batch download reports to its progress window.</summary>
Public Enum enuDownloadStatus
    enuMessage = 0
    enuLoginSuccess
    enuLoginFailed
    enuInternetProblem
    enuFileDoesNotExist
    enuDownloadComplete
    enuDownloadCancelled
    enuError
End Enum

Public Enum enuHistoryUpdateStatus
    enuMessage = 0
    enuComplete
    enuCancelled
    enuError
End Enum

''' <summary>How often a server message is shown again.</summary>
Public Enum enuMessageFrequency
    enuAlways = 0
    enuOnce
    enuDaily
    enuWeekly
End Enum

''' <summary>Which timeframes a scan criteria rule applies to.</summary>
Public Enum enuTimeframeFilter
    enuAll = 0
    enuAllEndOfDay
    enuAllIntraday
    enuSpecific
End Enum

Public Delegate Sub DownloadStatusEventHandler(ByVal nDownloadStatus As enuDownloadStatus, ByVal sMessage As String)

''' <summary>The data feed's modes and the message types of the gateway and distribution servers' protocol.</summary>
Public Module modCommDataFeed
    ''' <summary>Version of the protocol the login messages announce to the gateway and distribution servers.</summary>
    Public Const OMNIDATA_PROTOCOL_VERSION As Integer = 1

    Public Enum enuDataMode
        enuEODBatch = 0
        enuEODSymbol
        enuRTScans
    End Enum

    Public Enum enuDataCommand As Byte
        enuLogin = 1
        enuLogout
        enuPing
        enuPingReply
        enuAlert
        enuIntErrorReply
        enuGetHistory
        enuHistoryReply
        enuGetQuote
        enuGetMultiQuotes
        enuDataUpdate
        enuGetOptionChain
        enuOptionChain
        enuGetOptionableHistory
        enuOptionableHistoryReply
        enuSubscriptionsUpdate
    End Enum

    Public Enum enuBinaryDataType As Byte
        enuBLogin = 101
        enuBLogout
        enuBLogoutNotify
        enuBPing
    End Enum
End Module

''' <summary>Images of the scan-list tree's ImageList (folders, lists, lists with sub-lists).</summary>
Public Enum enuIconIndex
    enuFOLDER = 0
    enuLIST = 1
    enuLISTFOLDER = 2
End Enum

''' <summary>Minute compressions of intraday timeframes.</summary>
Public Enum enuIntradayCPeriod
    Minutes15 = 15
End Enum

''' <summary>How hard a file rename is tried (the number of tries RenameFile makes).</summary>
Public Enum enuRenameErrorReaction
    AutoRetry = 5
End Enum

''' <summary>Kinds of backup of the scan database; the value is the number of tries its rename makes.</summary>
Public Enum enuBackupTypes
    enuBackupDaily = 1
End Enum

''' <summary>The vendor whose symbol translation is loaded (none until InitializeVendorUtils has run).</summary>
Public Enum enuVendor
    enuNoVendor = 0
End Enum
