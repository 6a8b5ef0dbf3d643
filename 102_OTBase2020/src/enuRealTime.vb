' Enumerations for real-time data: how startup is chosen, which quote statistic to read, and which
' status a connection reports.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("171C685E-985A-4E5B-B4C4-E607BF2992E0")>
Public Enum enuRTStartup
	enuAlways
	enuRTProfile
	enuManual
End Enum

<Guid("A305114F-8B0A-4060-96DE-F143C50FB554")>
Public Enum enuRTStatistic
	''' <summary>
	''' Statistics number from 1, so enuRTNet is 18 and enuRTAskTime is 22.
	''' </summary>
	enuRTOpen = 1
	enuRTHigh
	enuRTLow
	enuRTLast
	enuRTPrevClose
	enuRTBid
	enuRTAsk
	enuRTVolume
	enuRTOpenInt
	enuRTTradeSize
	enuRTBidSize
	enuRTAskSize
	enuRTBidExchange
	enuRTAskExchange
	enuRTTradeTime
	enuRT52WeekHigh
	enuRT52WeekLow
	enuRTNet
	enuRTNetPct
	enuRTBidIndicator
	enuRTBidTime
	enuRTAskTime
End Enum

<Guid("FCFC89EA-D779-41D2-A5D1-B0290D37E51E")>
Public Enum enuRTStatusCode
	''' <summary>
	''' Failure is -1 and the rest count up from 0, so success is 1, logon OK is 5 and reconnecting
	''' is 14.
	''' </summary>
	enuRTFailure = -1
	enuRTNotInitialized
	enuRTSuccess
	enuRTServerClosed
	enuRTLogoff
	enuRTLogonFailed
	enuRTLogonOK
	enuRTMaxConnectionsReached
	enuRTUserNotFound
	enuRTPasswordNotFound
	enuRTSymbolNotFound
	enuRTTimeout
	enuRTConnectFailed
	enuRTInitializePending
	enuRTDisconnected
	enuRTReconnecting
End Enum
