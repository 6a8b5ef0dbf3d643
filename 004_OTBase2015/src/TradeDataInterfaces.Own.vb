' The types of TradeDataInterfaces.vb that EldeLin does not hold. The rest of TradeDataInterfaces.vb is EldeLin's copy and stays out of this build.

#If Not COMPILED Then
''' <EXCLUDE />
Public Enum Constants
	''' <summary>
	''' Enum values are copied into callers at compile time. Changing a number here reaches
	''' other assemblies only after they are rebuilt.
	''' </summary>
	conCountry = 1
	conExchange = 2
	conSymbol = 3
	conSymbolType = 4
	conUnderlyerSymbol = 5
	conUnderlyerCountry = 6
	conUnderlyerExchange = 7
	conUnderlyerSymbolType = 8
	conStrategy = 9
	conDate = 10
	conOrderType = 14
	conExecPrice = 16
	conPriceFactor = 22
	conINIFilename = 23
	conMargin = 24
	conNetPercentChange = 25
	conNetPL = 26
	conLowBOValue = 27
	conHighBOValue = 28
	conABSNetPL = 29
	conEntryPrice = 30
	conExitPrice = 31
	conExitIndex = 32
	conExitSpecs = 33
	conThreshold = 34
	conExitCode = 35
	conDirection = 36

	conLow = 37
	conHigh = 38
	conHLBO = 36

	conSymbolCategory = 39

	'Quantity must be kept contiguous with the Quantity constant
	conQuantity1 = 0
	conQuantity2 = 1
	conQuantity3 = 2
	conQuantity4 = 3
	conQuantity5 = 4

	conStopName = 40

	conStartDate = 41
	conBestSignalStrategy = 42
End Enum

''' <EXCLUDE />
Public Enum enuConstants
	conMaxStrategyFields = 44
	conMaxSymbolFields = 23
End Enum
#End If
