' Defines the shared numeric vocabularies the program exchanges for chart zones, drawing modes,
' graph and line properties, quote fields, periodicities, orders, time zones, error codes and
' similar settings. Most enums carry a GuidAttribute, which fixes the type's identity when it is
' exported to COM, so those identifiers should stay unchanged; three enums carry none. Several
' enums are sets of bit flags meant to be combined with Or and tested with And, while others
' provide First/Last or Min/Max aliases that serve as loop bounds. Member names such as
' enuInvalid, enuAll and enuLinePropDate1 repeat across enums with different values, so each
' member is referred to through its enum name.
Option Explicit On 

''' <summary>
''' Indicator types are numbered 0 through 8, with 0 as the unknown case. The values are explicit,
''' so reordering the members does not change them.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("9AF36AB3-0526-4731-9650-47A18BCE8C19")> Public Enum enuIndicatorType
    enuIndicatorTypeUnknown = 0
    enuIndicatorTypePriceBased = 1
    enuIndicatorTypePriceEnvelope = 2
    enuIndicatorTypeZeroBased = 3
    enuIndicatorTypeOscillator = 4
    enuIndicatorTypeLevel = 5
    enuIndicatorTypeAccumulation = 6
    enuIndicatorTypeCustomFilter = 7
    enuIndicatorTypeVolumeBased = 8
End Enum
''' <summary>
''' Members after enuImportInvalid take implicit values counting up from 0: Excel is 0, MDB is 1 and
''' Text is 2. NUMBER_IMPORT_TYPES therefore becomes 3, which equals the count of valid types, so a
''' loop from 0 to NUMBER_IMPORT_TYPES - 1 visits each one. A new type keeps that count correct only
''' if it is placed before NUMBER_IMPORT_TYPES.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("D2F5D826-E74D-4175-9255-4B71320AAD75")> Public Enum enuImportType
    enuImportInvalid = -1
    enuImportTypeExcel
    enuImportTypeMDB
    enuImportTypeText
    NUMBER_IMPORT_TYPES
End Enum
'
'
' ERROR CODES
'
<System.Runtime.InteropServices.GuidAttribute("C5FE26E7-AB4A-4CB7-997B-1C2025CA98A1")> Public Enum enuErrorCode
    ''' <summary>
    ''' enuSuccess is the only non-negative code, and every named failure is negative, so a result
    ''' below zero means failure. Values step down by one to -60 and then jump to -70, leaving -61
    ''' through -69 unnamed. Code that turns a number back into a name must therefore allow for
    ''' values that have no member.
    ''' </summary>
    enuSuccess = 0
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
    enuErrorStreamingServerServerFull = -60
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum

'
' EVENT PRIORITY
'
<System.Runtime.InteropServices.GuidAttribute("C66CCC07-2560-4F2A-9D20-03659CC5A441")> Public Enum enuEventPriority
    ''' <summary>
    ''' Only two distinct values exist. enuPriorityMin, enuPriorityHighest and enuPriority0 are all
    ''' 0, while enuPriorityNone, enuPriorityLowest and enuPriorityMax are all 1. Because these
    ''' aliases share values, converting 0 to text yields just one of the three names, so
    ''' comparisons should use the numbers rather than the names.
    ''' </summary>
    enuPriorityMin = 0
    enuPriorityHighest = enuPriorityMin
    enuPriority0 = enuPriorityMin
    enuPriorityNone = 1
    enuPriorityLowest = enuPriorityNone
    enuPriorityMax = enuPriorityNone
End Enum

'
' FULCRUM LINE PROPERTIES
' used as GetProperty, SetProperty parameters
'
<System.Runtime.InteropServices.GuidAttribute("EA263FDD-46D4-4C50-9DB9-DAAC0D80CE29")> Public Enum enuFulcrumProp
    ''' <summary>
    ''' Fulcrum property identifiers occupy 200 through 228. This block is separate from the
    ''' negative numbers in enuGraphProp and the 0-based pitchfork properties, so the three families
    ''' never collide as GetProperty or SetProperty arguments. Note that enuLinePropDate1 is 209
    ''' here but 3 in enuPitchforkProp.
    ''' </summary>
    enuLinePropTradingCushionWidth = 200
    enuLinePropTradingCushionColor = 201
    enuLinePropTradingCushionStyle = 202
    enuLinePropFulcrumCushionWidth = 203
    enuLinePropFulcrumCushionColor = 204
    enuLinePropFulcrumCushionStyle = 205
    enuLinePropFulcrumWidth = 206
    enuLinePropFulcrumColor = 207
    enuLinePropFulcrumStyle = 208
    enuLinePropDate1 = 209
    enuLinePropDate2 = 210
    enuLinePropDateMid = 211
    enuLinePropPrice1 = 212
    enuLinePropPrice2 = 213
    enuLinePropPriceMid = 214
    enuLinePropTag = 215
    enuLinePropTradingCushion = 216
    enuLinePropFulcrumCushion = 217
    enuLinePropTradingCushionUnit = 218
    enuLinePropFulcrumCushionUnit = 219
    enuLinePropTradingCushionActive = 220
    enuLinePropFulcrumCushionActive = 221
    enuLinePropATRPeriods = 222
    enuLinePropTradeCondition = 223
    enuLinePropDateActivated = 224
    enuLinePropDateExpired = 225
    enuLinePropExpired = 226
    enuLinePropEditingTradingParams = 227
    enuLinePropEndTBO = 228 'Property used to specify the end TBO argument to use for the linestyles split.
End Enum
'
' RCDraw Modes
' Used as PRI_SetDrawMode parameter
'
<System.Runtime.InteropServices.GuidAttribute("8883D9B4-555F-4082-B174-428C79152C59")> Public Enum enuPCDDrawMode
    ''' <summary>
    ''' The sixteen modes carry the same values and order as the Windows GDI binary raster-operation
    ''' (R2_) codes, from black at 1 to white at 16. No member is defined for 0.
    ''' </summary>
    enuDrawBlack = 1
    enuDrawNotMergePen = 2
    enuDrawMaskNotPen = 3
    enuDrawNotCopyPen = 4
    enuDrawMaskPenNot = 5
    enuDrawNot = 6
    enuDrawXorPen = 7
    enuDrawNotMaskPen = 8
    enuDrawMaskPen = 9
    enuDrawNotXorPen = 10
    enuDrawNop = 11
    enuDrawMergeNotPen = 12
    enuDrawCopyPen = 13
    enuDrawMergePenNot = 14
    enuDrawMergePen = 15
    enuDrawWhite = 16
End Enum
''' <summary>
''' The enum is declared As Short with implicit values, so the properties count from 0
''' (enuLinePropStyle) to 12 (enuGraphPoints), and inserting a member shifts every later value. Its
''' enuGraphPoints is 12, not the -9994 of enuGraphProp.enuGraphPoints, so the two must not be
''' confused even though the names match.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("79A5F0B2-8217-4697-8B90-A8DA498DD4AD")> Public Enum enuOutRangeProp As Short
    enuLinePropStyle
    enuLinePropWidth
    enuLinePropColor
    enuLinePropDate1
    enuLinePropDate2
    enuLinePropPrice1
    enuLinePropPrice2
    enuLinePropPriceR1
    enuLinePropPriceR2
    enuLinePropTag
    enuLinePropAlert
    enuLinePropAlertEnabled
    enuGraphPoints
End Enum

'
' Chart Zones
'
<System.Runtime.InteropServices.GuidAttribute("C6BEEB0A-7208-4D24-BF95-34BE1AFFFDF3")> Public Enum enuPCDChartZone
    ''' <summary>
    ''' Only None (-1) and SystemPlot (-2) are negative, and the fixed areas use 1 to 5.
    ''' enuNumPlotAreas (16) acts as the offset for the numbered panes: PlotN is 16 + N and
    ''' PlotScaleN is 32 + N. For example, Plot3 is 19 and PlotScale3 is 35, so each scale zone is
    ''' always 16 above its plot. The Fibonacci and chevron zones follow at 49 to 52.
    ''' </summary>
    enuChartZoneNone = -1
    enuChartZoneSystemPlot = -2       'sets the current y-scale for the system plot
    enuChartZonePricePlot = 1
    enuChartZonePriceScale = 2
    enuChartZoneVolumePlot = 3
    enuChartZoneVolumeScale = 4
    enuChartZoneStops = 5
    enuNumPlotAreas = 16
    enuChartZonePlot1 = 17
    enuChartZonePlot2 = 18
    enuChartZonePlot3 = 19
    enuChartZonePlot4 = 20
    enuChartZonePlot5 = 21
    enuChartZonePlot6 = 22
    enuChartZonePlot7 = 23
    enuChartZonePlot8 = 24
    enuChartZonePlot9 = 25
    enuChartZonePlot10 = 26
    enuChartZonePlot11 = 27
    enuChartZonePlot12 = 28
    enuChartZonePlot13 = 29
    enuChartZonePlot14 = 30
    enuChartZonePlot15 = 31
    enuChartZonePlot16 = 32
    enuChartZonePlotScale1 = 33
    enuChartZonePlotScale2 = 34
    enuChartZonePlotScale3 = 35
    enuChartZonePlotScale4 = 36
    enuChartZonePlotScale5 = 37
    enuChartZonePlotScale6 = 38
    enuChartZonePlotScale7 = 39
    enuChartZonePlotScale8 = 40
    enuChartZonePlotScale9 = 41
    enuChartZonePlotScale10 = 42
    enuChartZonePlotScale11 = 43
    enuChartZonePlotScale12 = 44
    enuChartZonePlotScale13 = 45
    enuChartZonePlotScale14 = 46
    enuChartZonePlotScale15 = 47
    enuChartZonePlotScale16 = 48
    enuChartZoneFibST = 49
    enuChartZoneFibMT = 50
    enuChartZoneFibLT = 51
    enuChartZoneChevron = 52
End Enum

'
' Supported Graph Type modes
'
<System.Runtime.InteropServices.GuidAttribute("88019831-58C7-4620-8673-A5B0E7674D23")> Public Enum enuPCDGraphMode
    ''' <summary>
    ''' All values are implicit, running from enuGraphModeNone at 0 to enuGraphModeEightsAlert at
    ''' 34, so a member inserted in the middle renumbers everything after it. These numbers do not
    ''' line up with enuGraphType: text is 5 here but 1 there, so casting a mode directly to a graph
    ''' type gives the wrong kind.
    ''' </summary>
    enuGraphModeNone
    enuGraphModeLine
    enuGraphModeSupport
    enuGraphModeSegment
    enuGraphModeRay
    enuGraphModeText
    enuGraphModeAlert
    enuGraphModeEights
    enuGraphModeLongSignal
    enuGraphModeReinforcingLongSignal
    enuGraphModeShortSignal
    enuGraphModeReinforcingShortSignal
    enuGraphModeFibonacciRetracement
    enuGraphModeRewardRisk
    enuGraphModeDelete
    enuGraphModeFulcrum
    enuGraphModePitchfork
    enuGraphModeRegressionChannel
    enuGraphModeFibonacciArc
    enuGraphModeGannFan
    enuGraphModeTironeLevels
    enuGraphModeCycleLines
    enuGraphModeFibonacciExt
    enuGraphModeArc
    enuGraphModeEllipse
    enuGraphModeRectangle
    enuGraphModeParallelLines
    enuGraphModeVLine
    enuGraphModeArrow
    enuGraphModeTarget
    enuGraphModeInRange
    enuGraphModeOutRange
    enuGraphModeSineWave
    enuGraphModeSupResAlert
    enuGraphModeEightsAlert
End Enum

'
' Generic Color Palette elements used throughout the product
'
<System.Runtime.InteropServices.GuidAttribute("EF8F5DBF-CED8-4082-BFC5-99C934BCCE9C")> Public Enum enuPCDPalette
    'core report colors with known indexes for inheriting
    enuPalPrice = 0
    enuPalVolume = 1
    enuPalScale = 2
    enuPalScaleText = 3
    enuPalBackground = 4
    enuPalGridlines = 5
    enuPalAsstlines = 6
    enuPalAsstbuytag = 7
    enuPalAsstselltag = 8
    enuPalOverlayplot = 9
    enuPalSysplot1 = 10
    enuPalSysplot2 = 11
    enuPalSysplot3 = 12
    enuPalSysplot4 = 13
    enuPalSysplot5 = 14
    enuPalBorder = 15

    'Core Drawing Colors
    enuPalSigLong = 16
    ''' <summary>
    ''' The drawing colors take indexes 16 through 29, directly after the sixteen report slots 0 to
    ''' 15, and enuPalSysBlue at 30 follows them. Every index is explicit, so positions hold even if
    ''' members are rearranged.
    ''' </summary>
    enuPalSigShort = 17
    enuPalSigExit = 18
    enuPalSidTxt = 19
    enuPalSidTxtSel = 20
    enuPalPcdMarkBT = 21
    enuPalGraphText = 22
    enuPalGraphLine = 23
    enuPalGraphAlert = 24
    enuPalGraphEights = 25
    enuPalSysGenEntry = 26
    enuPalSysGenExit = 27
    enuPalSysConfirmEntry = 28
    enuPalSysConfirmExit = 29
    ' Start Reports with blue color (User defined system line)
    enuPalSysBlue = 30
End Enum

'
' Enumeration of the types of fields that can be passed to/from the DRS
'
<System.Runtime.InteropServices.GuidAttribute("CC9574EA-292A-4A84-9445-85C03A83FF6C")> Public Enum enuFieldType
    ''' <summary>
    ''' Field types are numbered 0 to 7 with strings at 0. An unset field-type variable, which
    ''' defaults to 0, therefore reads as enuFieldTypeString.
    ''' </summary>
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
    enuFieldTypeAutoPrune = 7
End Enum

<System.Runtime.InteropServices.GuidAttribute("D035E13C-64BA-4C4F-9DAF-31AD000DB6ED")> Public Enum enuField
    ''' <summary>
    ''' Each field is a distinct power of two, from 2^0 (Open) to 2^24 (AskTime), so fields combine
    ''' with Or into one mask. For example, Open Or Last is 1 + 8 = 9, and (mask And enuFieldLast)
    ''' &lt;&gt; 0 tests whether a single field is present.
    ''' </summary>
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608
    enuFieldAskTime = 16777216
    ''' <summary>
    ''' &amp;H7FFFFFFF sets the 31 low bits of a 32-bit Integer. It covers every named field and
    ''' also bits 25 to 30, which have no member.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF
End Enum
<System.Runtime.InteropServices.GuidAttribute("6ADF6CC1-C3B9-4313-95D7-4938B2AB40F6")> Public Enum enuFLColumnClass
    ''' <summary>
    ''' Column classes are numbered 0 to 6, with 0 meaning no class. Since 0 is the default, an
    ''' unset variable falls into that case.
    ''' </summary>
    enucolumnClassNone = 0
    enuColumnClassVisual = 1
    enuColumnClassProfile = 2
    enuColumnClassDatabase = 3
    enuColumnClassIntraday = 4
    enuColumnClassMTSignal = 5
    enuColumnClassOmniVest = 6
End Enum


<System.Runtime.InteropServices.GuidAttribute("DABEA9DB-9C48-4056-8894-9084C7FD4BB3")> Public Enum enuFLGrid
    ''' <summary>
    ''' Each grid kind is a single bit from 1 to 32, so a set of grids is stored as their Or. For
    ''' example, FOCUS Or USER is 1 + 4 = 5.
    ''' </summary>
    GRID_FOCUS = 1
    GRID_EASY = 2
    GRID_USER = 4
    GRID_WORDEN = 8
    GRID_WATCH = 16
    GRID_GROUP = 32
End Enum

<System.Runtime.InteropServices.GuidAttribute("1D1F383F-8A03-411B-A553-12FD2D708643")> Public Enum enuListRunOptions
    ''' <summary>
    ''' The shifts give enuCurrentList = 1 and enuAllListsInProfile = 2, two separate bits that can
    ''' be combined into 3.
    ''' </summary>
    enuCurrentList = 1 << 0
    enuAllListsInProfile = 1 << 1
End Enum
<System.Runtime.InteropServices.GuidAttribute("FA7C2C61-DD6E-43E1-AE5C-EEA24F707CE8")> Public Enum enuModelingDataUpdate
    ''' <summary>
    ''' Zero is reserved for enuInvalid, so an unset variable is never mistaken for a real update
    ''' mode.
    ''' </summary>
    enuInvalid = 0
    enuOnFirstUse = 1
    enuOpenProfile = 2
    enuManual = 3
End Enum

<System.Runtime.InteropServices.GuidAttribute("2DD4CB0E-4DA8-42D1-87DD-521E2EE39BEC")> Public Enum enuFillStyle
    enuFillStyleTransparent = 1
    enuFillStyleOpaque = 2
End Enum

<System.Runtime.InteropServices.GuidAttribute("1A197748-016C-4464-BF6D-1A12E9973BEE")> Public Enum enuNeuralNetworkPass
    ''' <summary>
    ''' Passes have explicit values 0 to 5. An unset variable therefore holds enuAnalyze.
    ''' </summary>
    enuAnalyze = 0
    enuCollectDataInitialize = 1
    enuCollectData = 2
    enuCollectDataFinalize = 3
    enuTrain = 4
    enuTrainPerSymbol = 5
End Enum

<System.Runtime.InteropServices.GuidAttribute("B679FA5C-7F34-477F-91BA-30CE0B9D2CC0")> Public Enum enuNSTimeZone
    ''' <summary>
    ''' enuTZFirst and enuTZSystem share 0, and enuTZLast equals enuTZTonga at 74, so For tz =
    ''' enuTZFirst To enuTZLast visits 75 values while leaving enuTZInvalid at -1 outside the range.
    ''' A zone added after Tonga also requires enuTZLast to move; otherwise such loops skip it.
    ''' </summary>
    enuTZInvalid = -1
    enuTZFirst = 0
    enuTZSystem = 0
    enuTZDateline = 1
    enuTZSamoa = 2
    enuTZHawaiian = 3
    enuTZAlaskan = 4
    enuTZPacific = 5
    enuTZMountain = 6
    enuTZUSArizona = 7
    enuTZCanadaCentral = 8
    enuTZCentral = 9
    enuTZMexico = 10
    enuTZCentralAmerica = 11
    enuTZEastern = 12
    enuTZSAPacific = 13
    enuTZUSIndiana = 14
    enuTZAtlantic = 15
    enuTZSAWestern = 16
    enuTZPacificSA = 17
    enuTZNewfoundland = 18
    enuTZESouthAmerica = 19
    enuTZSAEastern = 20
    enuTZGreenland = 21
    enuTZMidAtlantic = 22
    enuTZAzores = 23
    enuTZCapeVerde = 24
    enuTZGMT = 25
    enuTZGreenwich = 26
    enuTZCentralEurope = 27
    enuTZRomance = 28
    enuTZCentralEuropean = 29
    enuTZWEurope = 30
    enuTZWCentralAfrica = 31
    enuTZSouthAfrica = 32
    enuTZEEurope = 33
    enuTZGTB = 34
    enuTZIsrael = 35
    enuTZEgypt = 36
    enuTZFLE = 37
    enuTZEAfrica = 38
    enuTZRussian = 39
    enuTZIran = 40
    enuTZCaucasus = 41
    enuTZArab = 42
    enuTZArabian = 43
    enuTZArabic = 44
    enuTZAfghanistan = 45
    enuTZWestAsia = 46
    enuTZEkaterinburg = 47
    enuTZIndia = 48
    enuTZNepal = 49
    enuTZSriLanka = 50
    enuTZCentralAsia = 51
    enuTZNCentralAsia = 52
    enuTZMyanmar = 53
    enuTZSEAsia = 54
    enuTZNorthAsia = 55
    enuTZNorthAsiaEast = 56
    enuTZTaipei = 57
    enuTZWAustralia = 58
    enuTZChina = 59
    enuTZSingapore = 60
    enuTZTokyo = 61
    enuTZYakutsk = 62
    enuTZKorea = 63
    enuTZCenAustralia = 64
    enuTZAUSCentral = 65
    enuTZAUSEastern = 66
    enuTZWestPacific = 67
    enuTZVladivostok = 68
    enuTZTasmania = 69
    enuTZEAustralia = 70
    enuTZCentralPacific = 71
    enuTZFiji = 72
    enuTZNewZealand = 73
    enuTZTonga = 74
    enuTZLast = 74
End Enum

<System.Runtime.InteropServices.GuidAttribute("11468F48-6CC3-46AE-BD01-2A30835CEB83")> Public Enum enuGroupVotingMethod
    ''' <summary>
    ''' Voting methods start at 1, so an uninitialised variable holding 0 matches none of them.
    ''' </summary>
    enuMajority = 1
    enuAll = 2
    enuPercentage = 3
End Enum

<System.Runtime.InteropServices.GuidAttribute("BDE249A7-5CC8-4A82-923A-18F089213DC3")> Public Enum enuHigherTimeframesMethod
    ''' <summary>
    ''' Zero is enuInvalid, as in the other enums that reuse this member name, so an unset value is
    ''' rejected rather than treated as a method.
    ''' </summary>
    enuInvalid = 0
    enuAlign = 1
    enuUsePreviousBar = 2
    enuUseCurrentBar = 3
End Enum

<System.Runtime.InteropServices.GuidAttribute("87C18CE5-9BE1-4DDC-9E04-3AA4144A692E")> Public Enum enuPeriodicity
    ''' <summary>
    ''' Periods from ticks at 0 up to yearly at 6 are contiguous, and the remaining periodicities
    ''' take -1 to -7. Invalid sits apart at -100 and enuPeriodAll at 255, so value &gt;=
    ''' enuPeriodTicks And value &lt;= enuPeriodYearly selects exactly the seven members from ticks
    ''' through yearly.
    ''' </summary>
    enuPeriodInvalid = -100
    enuPeriodHeikinAshi = -7
    enuPeriodPointAndFigure = -6
    enuPeriodRenko = -5
    enuPeriodKagi = -4
    enuPeriodThreeLineBreak = -3
    enuPeriodRange = -2
    enuPeriodVolume = -1
    enuPeriodTicks = 0
    enuPeriodMinutes = 1
    enuPeriodDaily = 2
    enuPeriodWeekly = 3
    enuPeriodMonthly = 4
    enuPeriodQuarterly = 5
    enuPeriodYearly = 6
    enuPeriodAll = 255
End Enum

'
' OTBase Application Modes
'
<System.Runtime.InteropServices.GuidAttribute("5EBB6761-C752-4EFA-8714-11B7D8EA48EC")> Public Enum enuMode
    ''' <summary>
    ''' Modes use implicit values from STARTUP_MODE at 0 to HOT_STRATEGY_FINDER_MODE at 11. Adding a
    ''' mode at the end keeps every existing number unchanged.
    ''' </summary>
    STARTUP_MODE
    REAL_MODE
    LAB_MODE
    GAME_MODE
    AUTO_MODE
    WELCOME_MODE
    MARKET_MODE
    SIGNALS_MODE
    TRADES_MODE
    REMOTE_MODE
    SIMULATION_MODE
    HOT_STRATEGY_FINDER_MODE
End Enum

<System.Runtime.InteropServices.GuidAttribute("23110C54-BAA7-4FBE-BE28-C8A5659202C6")> Public Enum enuMoneyZoneUnit
    ''' <summary>
    ''' Units are numbered 0 to 3, with 0 meaning no unit.
    ''' </summary>
    enuMoneyZoneUnitNone = 0
    enuMoneyZoneUnitTicksPerIncrement = 1
    enuMoneyZoneUnitPointsPerIncrement = 2
    enuMoneyZoneUnitIncrements = 3
End Enum

'
' OTBase Mouse Buttons
'
<System.Runtime.InteropServices.GuidAttribute("6A7FE3AA-6802-49FB-99AF-8F84DE375EA6")> Public Enum enuMouseButtons
    ''' <summary>
    ''' Buttons are single bits, so a left and right press together gives 1 Or 2 = 3.
    ''' </summary>
    enuLeftButton = 1
    enuRightButton = 2
    enuMiddleButton = 4
End Enum

'
' MOUSE POINTERS
'
<System.Runtime.InteropServices.GuidAttribute("5352A8B3-4AC9-443F-A416-7F017EF0FF69")> Public Enum enuMousePointers
    ''' <summary>
    ''' Members are declared alphabetically rather than by value. The values cover 0 through 15 plus
    ''' 99 for a custom pointer, and each member depends on its explicit number, not its position.
    ''' </summary>
    enuArrow = 1
    enuArrowHourGlass = 13
    enuArrowQuestion = 14
    enuCrossHair = 2
    enuCustom = 99
    enuDefault = 0
    enuHourGlass = 11
    enuIBeam = 3
    enuIconPointer = 4
    enuNoDrop = 12
    enuSizeAll = 15
    enuSizeNESW = 6
    enuSizeNS = 7
    enuSizeNWSE = 8
    enuSizePointer = 5
    enuSizeWE = 9
    enuUpArrow = 10
End Enum

'
' GRAPHS
' 

'
' Graph Properties
' used as GetProperty, SetProperty parameters on GraphTypes
'
<System.Runtime.InteropServices.GuidAttribute("893D726B-AE5C-484F-A0CD-BB95229640F8")> Public Enum enuGraphProp
    ''' <summary>
    ''' Graph properties occupy -9999 through -9992, well away from the positive type-specific
    ''' property numbers such as the fulcrum block starting at 200. Both kinds can therefore share
    ''' one GetProperty or SetProperty parameter without overlap.
    ''' </summary>
    enuGraphPropChartZone = -9999
    enuGraphPropDataPeriod = -9998
    enuGraphPropDataCompression = -9997
    enuGraphType = -9996
    enuGraphActive = -9995
    enuGraphPoints = -9994
    enuGraphTPExchange = -9993
    enuGraphPropShowAcrossAllTimeframes = -9992
End Enum

'
' Graph Types
'
<System.Runtime.InteropServices.GuidAttribute("505A5829-5CE1-4BB1-8082-35A13339D2A9")> Public Enum enuGraphType
    ''' <summary>
    ''' Graph types are explicitly numbered 0 to 35, and enuGraphTypeOther at 0 is the value of an
    ''' unset variable.
    ''' </summary>
    enuGraphTypeOther = 0
    enuGraphTypeText = 1
    enuGraphTypeLine = 2
    enuGraphTypeSegment = 3
    enuGraphTypeRay = 4
    enuGraphTypeSupport = 5
    enuGraphTypeSystem = 6
    enuGraphTypeEights = 7
    enuGraphTypeAlert = 8
    enuGraphTypeSignalsArray = 9
    enuGraphTypeSignal = 10
    enuGraphTypeZigZag = 11
    enuGraphTypeFibonacciRetracement = 12
    enuGraphTypeRewardRisk = 13
    enuGraphTypePatternAssistant = 14
    enuGraphTypeChart = 15
    enuGraphTypeEquityCurve = 16
    enuGraphTypeFulcrum = 17
    enuGraphTypeStrategyFinderCurve = 18
    enuGraphTypePitchfork = 19
    enuGraphTypeRegressionChannel = 20
    enuGraphTypeFibonacciArc = 21
    enuGraphTypeGannFan = 22
    enuGraphTypeTironeLevels = 23
    enuGraphTypeCycleLines = 24
    enuGraphTypeFibonacciExt = 25
    enuGraphTypeRectangle = 26
    enuGraphTypeEllipse = 27
    enuGraphTypeArc = 28
    enuGraphTypeParallelLines = 29
    enuGraphTypeArrow = 30
    enuGraphTypeVLine = 31
    enuGraphTypeTarget = 32
    enuGraphTypeInsideRange = 33
    enuGraphTypeOutsideRange = 34
    enuGraphTypeSineWave = 35
End Enum

' Enum to determine how higher time frames are handled
' when a symbol has a date that is not a trading date.
<System.Runtime.InteropServices.GuidAttribute("29F91FBD-FF96-495B-AA37-6A841F5578AA")> Public Enum enuNTBCalcPrice
    ''' <summary>
    ''' As with enuHigherTimeframesMethod, 0 is reserved for enuInvalid, and the three pricing
    ''' choices take 1 to 3.
    ''' </summary>
    enuInvalid = 0
    enuClose = 1
    enuHighLow = 2
    enuOpenHighLowClose = 3
End Enum

'
' Used to specify the types of price fields that should be stored on
' the money zones created.
'
<System.Runtime.InteropServices.GuidAttribute("B2BC37CD-412F-433E-86EC-DDF267253220")> Public Enum enuMoneyZoneHistorical
    ''' <summary>
    ''' The options are numbered 0 to 2 with historical as the default 0. enuAll here is 2, unlike
    ''' enuGroupVotingMethod.enuAll, which also happens to be 2 but belongs to a different enum.
    ''' </summary>
    enuHistorical = 0
    enuCurrent = 1
    enuAll = 2
End Enum

Public Enum enuMoneyZoneBoundaries
    ''' <summary>
    ''' This enum has no GuidAttribute, unlike most in this file. Its enuDefault is 0, which is also
    ''' the value of an unset variable.
    ''' </summary>
    enuDefault = 0
    enuWeekly = 1
    enuMonthly = 2
    enuQuartly = 3
End Enum

'
' ORDER TYPES
'

'
' Order time frames
'
<System.Runtime.InteropServices.GuidAttribute("B1A65CDE-9B97-458F-9470-A263B1E3DDBE")> Public Enum enuOrderTimeFrame
    ''' <summary>
    ''' Time frames start at 1, so 0 is not a valid order time frame.
    ''' </summary>
    enuOrderTimeFrameGoodForDay = 1
    enuOrderTimeFrameGoodTillCancelled = 2
    enuOrderTimeFrameGoodForDayAfterHours = 3
    enuOrderTimeFrameGoodTillCancelledAfterHours = 4
    enuOrderTimeFrameImmediateOrCancel = 5
End Enum

'
' Transaction types
' 
<System.Runtime.InteropServices.GuidAttribute("40BCEB04-9773-43DE-B108-AEAE107F20BF")> Public Enum enuOrderTransactions
    ''' <summary>
    ''' enuOrderTransactionsNone is 5, not 0, so a zero value matches no transaction, including
    ''' "none".
    ''' </summary>
    enuOrderTransactionsBuy = 1
    enuOrderTransactionsSell = 2
    enuOrderTransactionsSellShort = 3
    enuOrderTransactionsCover = 4
    enuOrderTransactionsNone = 5
    enuOrderTransactionsInLong = 6
End Enum

<System.Runtime.InteropServices.GuidAttribute("19D3F30D-FA19-4DB0-9177-DD50D6C2004C")> Public Enum enuPivotPointType
    ''' <summary>
    ''' Pivot kinds are 0 and 1, and enuAny (2) stands for either one.
    ''' </summary>
    enuPeak = 0
    enuValley = 1
    enuAny = 2
End Enum
<System.Runtime.InteropServices.GuidAttribute("E9C228CB-BE29-4417-B7FC-7AFAEC204707")> Public Enum enuLineFlags As Short
    B = 22
    BF = 38
End Enum

'
' LINE STYLES
' Used as GetStyle, SetStyle parameters
'
<System.Runtime.InteropServices.GuidAttribute("9C68BFFF-E767-4C70-B581-EEFE49B8AE15")> Public Enum enuLineStyle
    ''' <summary>
    ''' Solid is an alias of First at 0, and Last is 4, the same as DashDotDot. For s =
    ''' enuLineStyleFirst To enuLineStyleLast therefore visits all five styles, and adding a style
    ''' means raising enuLineStyleLast as well.
    ''' </summary>
    enuLineStyleFirst = 0
    enuLineStyleSolid = enuLineStyleFirst
    enuLineStyleDash = 1
    enuLineStyleDot = 2
    enuLineStyleDashDot = 3
    enuLineStyleDashDotDot = 4
    enuLineStyleLast = 4
End Enum

<System.Runtime.InteropServices.GuidAttribute("4B4A4CE5-9371-482E-A12E-1D0058800FDC")> Public Enum enuGlobalCurrencyIndicator
    ''' <summary>
    ''' Implicit values run 0 to 3, with enuInvalid at 0 as the default of an unset variable.
    ''' </summary>
    enuInvalid
    enuGlobalCurrencyBase
    enuGlobalCurrencyCounter
    enuGlobalCurrencyNotPresent
End Enum

Public Enum enuFilledPriceType
    ''' <summary>
    ''' Only FilledWithClose is set explicitly. FilledWithOpen, FilledWithStop and FilledWithLimit
    ''' follow implicitly as 1, 2 and 3. This enum has no GuidAttribute.
    ''' </summary>
    FilledWithClose = 0
    FilledWithOpen
    FilledWithStop
    FilledWithLimit
End Enum

'
' Keyboard key masks
'
<System.Runtime.InteropServices.GuidAttribute("2517FECB-0B25-43EA-AE68-0CCC9CEBC175")> Public Enum enuKeyMasks
    ''' <summary>
    ''' Each modifier is one bit, so Shift Or Ctrl is 3 and all three together are 7.
    ''' </summary>
    enuShiftMask = 1
    enuCtrlMask = 2
    enuAltMask = 4
End Enum

<System.Runtime.InteropServices.GuidAttribute("691609AA-3245-4015-9007-17BC28E8203C")> Public Enum enuFundamentalHistoricalField
    ''' <summary>
    ''' enuFirst aliases enuBasicEPS at 1, and enuLast aliases enuDaysToEarnings at 14. A loop from
    ''' enuFirst to enuLast therefore covers the fourteen fields and skips enuNotSet, and a new
    ''' field placed after DaysToEarnings must also become the target of enuLast.
    ''' </summary>
    enuNotSet = 0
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
    enuLast = enuDaysToEarnings
End Enum


<System.Runtime.InteropServices.GuidAttribute("6F0F09D7-8905-456A-AE4A-41CB0861A26B")> Public Enum enuOptionType
    ''' <summary>
    ''' enuUnknown at 0 is the default, and the known option types take 1 to 3.
    ''' </summary>
    enuUnknown = 0
    enuWeekly = 1
    enuRegular = 2
    enuQuarterly = 3
End Enum

<System.Runtime.InteropServices.GuidAttribute("6EFCAC0B-894E-41ED-918D-4D14EAA5BE0A")> Public Enum enuPatternDirection
    ''' <summary>
    ''' Every direction is negative, from -1 to -8, so 0 and all positive numbers match no member.
    ''' </summary>
    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3
    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6
    enuNone = -7
    enuBoth = -8
End Enum

<System.Runtime.InteropServices.GuidAttribute("D91280C6-8093-49A3-9629-404F463D831C")> Public Enum enuPatternPower
    ''' <summary>
    ''' Each member is defined as the previous one plus one, so the chain gives ToolbarDefined -1
    ''' and Off 0. enuPatternPower1 through enuPatternPower5 then equal 1 through 5, making each
    ''' level match its value; changing the first value shifts all the rest.
    ''' </summary>
    enuPatternPowerToolbarDefined = -1
    enuPatternPowerOff = enuPatternPowerToolbarDefined + 1
    enuPatternPower1 = enuPatternPowerOff + 1
    enuPatternPower2 = enuPatternPower1 + 1
    enuPatternPower3 = enuPatternPower2 + 1
    enuPatternPower4 = enuPatternPower3 + 1
    enuPatternPower5 = enuPatternPower4 + 1
End Enum


<System.Runtime.InteropServices.GuidAttribute("0FCA6DE5-D2C3-4181-9176-8A623BE1F392")> Public Enum enuOrderModification
    ''' <summary>
    ''' Zero means success, and each non-zero value gives the reason a modification failed.
    ''' </summary>
    enuOrderModificationSuccess = 0
    enuOrderModificationUnknownError = 1
    enuOrderModificationAlreadyExecuted = 2
    enuOrderModificationUnknownOrder = 3
End Enum

'
' PITCHFORK GRAPHS
' Used as GetProperty, SetProperty parameters
'
<System.Runtime.InteropServices.GuidAttribute("CE474F38-4120-41C0-BF88-068B00BC3C61")> Public Enum enuPitchforkProp
    ''' <summary>
    ''' Pitchfork properties are numbered 0 to 9, with three date/price pairs for the three anchor
    ''' points. The member name enuLinePropLinetyle is used exactly as spelled.
    ''' </summary>
    enuLinePropLineWidth = 0
    enuLinePropLineColor = 1
    enuLinePropLinetyle = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropDate3 = 5
    enuLinePropPrice1 = 6
    enuLinePropPrice2 = 7
    enuLinePropPrice3 = 8
    enuLinePropTag = 9
End Enum

'
' LOCK SYMBOL TYPES
'
<System.Runtime.InteropServices.GuidAttribute("F3A57C0B-FC5C-4BCA-81A5-EBB5E2270378")> Public Enum enuLockType
    ''' <summary>
    ''' Lock types are numbered 0 to 5, with the current symbol at 0 as the default.
    ''' </summary>
    enuLockSymbolCurrent = 0
    enuLockSymbolSector = 1
    enuLockSymbolGroup = 2
    enuLockSymbolSubGroup = 3
    enuLockSymbolIndex = 4
    enuLockSymbolSymbol = 5
End Enum

'
' PairRatio date types
'
Public Enum enuPairRatioDateType
    ''' <summary>
    ''' This enum has no GuidAttribute. BacketestEnd is 0, so it is also the value of an unset
    ''' variable.
    ''' </summary>
    BacketestEnd = 0
    FloatDate = 1
    Current = 2
    Dynamic = 3
End Enum

'
' Param cell type enumeration
'
<System.Runtime.InteropServices.GuidAttribute("9A952F84-388A-492B-B894-3C4F361F93C0")> Public Enum enuParamType
    ''' <summary>
    ''' Parameter cell types are numbered 0 to 6, with float at 0 as the default of an unset
    ''' variable.
    ''' </summary>
    enuParamTypeFloat = 0
    enuParamTypeInteger = 1
    enuParamTypeBoolean = 2
    enuParamTypeString = 3
    enuParamTypeEnum = 4
    enuParamTypePeriod = 5
    enuParamTypePlot = 6
End Enum
