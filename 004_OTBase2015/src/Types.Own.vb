' Enumerations with a fixed Guid attribute on each type, which pins its identity when exposed to
' COM. They hold only constants: callers store, combine and compare these values.
Option Explicit On
Imports System.Runtime.InteropServices
' The types of Types.vb that EldeLin does not hold. The rest of Types.vb is EldeLin's copy and stays out of this build.

<Guid("762F6030-A1C9-4C52-9EE7-B87F67569796")> _
Public Enum enuVoteableStrategyTypes
    enuMTVote = 0
    enuMTEdit = 1
    enuMTEntries = 2
    enuMTExits = 3
    enuMTNonOptimized = 4
    enuMTDynOptimized = 5
    enuMTAll = 6
    enuMTInterday = 7
    enuMTIntraday = 8
End Enum

<Guid("1C929012-F54D-4d57-A34B-420BFD09B9AC")> _
Public Enum enuPCDSelectionMode
    ''' <summary>
    ''' Numbering starts at 1, so a variable left at its default of 0 matches no member.
    ''' </summary>
    enuPCDModeID = 1
    enuPCDModeText = 2
End Enum

<Guid("35E47561-85BF-4248-BBA9-5939FF52A7AB")> _
Public Enum enuRealTimeMode
    enuRealTimeAll = 1
    enuRealTimeNone = 2
    enuRealTimeCurrentList = 3
End Enum

'    Maintenance enumeration
<Guid("47E23D0D-2C4D-4B94-A1CC-E5E02481A2EE")> _
Public Enum enuSDAAction
    ''' <summary>
    ''' Apart from enuSDAInvalid (0, no bit set), each value is a distinct power of two, so actions
    ''' combine with Or and are tested with And.
    ''' </summary>
    enuSDACheckFolder = 2048
    enuSDACreateFolder = 1024
    enuSDACreateFoldersForSymbol = 128
    enuSDACreateFoldersForSymbols = 256
    enuSDACreateFoldersForTimeframe = 32
    enuSDADeleteActualTickData = 512
    enuSDADeletePriceData = 1
    enuSDADeleteTFData = 2
    enuSDAInvalid = 0
    enuSDAResetDataFile = 4096
    enuSDAUpdateDataVersion = 8192
End Enum

<Guid("5f49abb9-7acd-4fd8-a954-6cc66b67c994")> _
Public Enum enuRevV6

    ''' <summary>
    ''' With no values given, F is 0 and G is 1.
    ''' </summary>
    F
    G
End Enum

<Guid("A860C2A0-E15A-4F54-BF19-B4DB2BAE8863")> _
Public Enum enuSendEmailAction
    enuSendEmailPreview = 1
    enuSendEmailSend = 2
    enuSendEmailCancel = 3
End Enum

<Guid("BE079BDD-CAEF-4277-9BD3-1A8DC147EA24")> _
Public Enum enuOrderType

    ''' <summary>
    ''' Single-bit values, so they can be combined.
    ''' </summary>
    enuRTTicketBuy = &H1000000
    enuRTTicketSell = &H2000000
    enuRTTicketSellShort = &H4000000
    enuRTTicketBuyToCover = &H8000000
    enuRTTicketAccount = &H10000000
    enuRTTicketSymbol = &H20000000
    enuRTTicketAllOrSome = &H40000000
    ''' <summary>
    ''' &amp;H80000000 as an Integer literal is the sign bit, Integer.MinValue (-2147483648).
    ''' </summary>
    enuRTTicketOrderType = &H80000000
    enuRTTicketLimitOrder = &H100000
    enuRTTicketStopOrder = &H200000
    enuRTTicketStopLimitOrder = &H400000
    enuRTTicketMarketOrder = &H800000
    enuRTTicketPriceOrder = &H10000000
End Enum
