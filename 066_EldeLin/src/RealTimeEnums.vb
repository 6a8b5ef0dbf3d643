' Declares real-time status codes, startup choices, seasonality periods, chart palette slots,
' timeframes, profile modes and types, and drawing property and graph mode codes. enuGraphProperty
' takes every value from PCDDrawProperties constants, while the other enums set their values
' explicitly or by declaration order. Some enums leave 0 unused and others give it to a real
' member, which decides what a default-initialized variable reads as.
Imports System.Runtime.InteropServices

<Guid("E2B1E576-DBC3-4F89-B7F6-498CF8D0712F")>
Public Enum enuRTStatusCode
    ''' <summary>
    ''' Failure is -1 and NotInitialized is 0, so a fresh variable reads as not initialized rather
    ''' than as success or failure.
    ''' </summary>
    enuRTFailure = -1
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

<Guid("7C3129EE-885E-4FC5-90FF-94DB1F4DFD03")>
Public Enum enuRTStartup
    ''' <summary>
    ''' Always is 0, so an unset value reads as Always.
    ''' </summary>
    enuAlways = 0
    enuRTProfile
    enuManual
End Enum

<Guid("74592CE9-5810-439f-8204-4B5ED588D933")>
Public Enum enuSeasonalityFloatingPeriod
    enuYearly = 0
    enuQuarterly = 1
    enuMonthly = 2
    enuWeekly = 3
    enuDaily = 4
End Enum

<Guid("9A198051-E8D5-4ef1-A1F4-D2EA2F91F76B")>
Public Enum enuSeasonalityPeriodicity
    enuSeasonalityQuarterly = 0
    enuSeasonalityMonthly = 1
    enuSeasonalityWeekOfYear = 2
    enuSeasonalityWeekOfQuarter = 3
    enuSeasonalityDayOfMonth = 4
    enuSeasonalityDayOfWeek = 5
    enuSeasonalityHourOfWeek = 6
    enuSeasonalityHourOfDay = 7
End Enum

<Guid("9B74EE17-BFEF-46BF-900A-5F84DAEA6041")>
Public Enum enuPCDPalette
    ' Palette Infotip Description
    ' Base Settings
    enuPalPrice
    ''' <summary>
    ''' Numbering runs implicitly from enuPalPrice at 0, so Volume is 1, Sysplot1 to Sysplot5 are 10
    ''' to 14, and enuPalSysBlue is 30. Inserting a slot renumbers every later one.
    ''' </summary>
    enuPalVolume
    enuPalScale
    enuPalScaleText
    enuPalBackground
    enuPalGridlines
    enuPalAsstlines
    enuPalAsstbuytag
    enuPalAsstselltag

    enuPalOverlayplot

    enuPalSysplot1
    enuPalSysplot2
    enuPalSysplot3
    enuPalSysplot4
    enuPalSysplot5

    enuPalBorder

    enuPalSigLong
    enuPalSigShort
    enuPalSigExit

    enuPalSidTxt
    enuPalSidTxtSel
    enuPalPcdMarkBT

    enuPalGraphText
    enuPalGraphLine
    enuPalGraphAlert


    enuPalGraphEights

    ' Colors for system generated markers
    enuPalSysGenEntry
    ''' <summary>
    ''' Counting on from GraphEights at 25, SysGenEntry is 26 and this member is 27.
    ''' </summary>
    enuPalSysGenExit
    enuPalSysConfirmEntry
    enuPalSysConfirmExit


    enuPalSysBlue
End Enum

''' <summary>
''' Returns the period of the enum
''' </summary>
''' <remarks></remarks>
<Guid("8EF29B52-ADC0-41AD-9913-AD6675D6D2B0")>
Public Enum enuTimeframe
    ''' <summary>
    ''' The minute members run from -5 to -1 and the rest from 1 to 5, with 0 unused. Numeric order
    ''' therefore follows the listed order, and a sign test separates the minute members from the
    ''' rest.
    ''' </summary>
    enu1Min = -5
    enu5Min = -4
    enu15Min = -3
    enu30Min = -2
    enu60Min = -1
    enuDaily = 1
    enuWeekly = 2
    enuMonthy = 3
    enuQuarterly = 4
    enuYearly = 5
End Enum

<Guid("17144884-DA46-46D2-8519-28DA3D91AFFB")>
Public Enum enuTimeframeMethod
    ''' <summary>
    ''' Values start at 1, so 0 matches no member.
    ''' </summary>
    enuDynamic = 1 ' Recent Date First
    enuPrevBar = 2 ' Recent Date Last
    enuPrevBarNative = 3 ' Recent Date in database Just Like RT
End Enum

<Guid("DFB8CE5C-04A8-4FEC-BE40-9D0C0D7D998A")>
Public Enum enuProfileMode
    ''' <summary>
    ''' Invalid takes -1, so a default 0 reads as enuEOD rather than Invalid; enuProfileType below
    ''' uses the same layout with enuStocks.
    ''' </summary>
    enuInvalid = -1
    enuEOD = 0
    enuRT = 1
    enuTest = 2
End Enum

<Guid("C1B9D86D-4A7B-4F5C-982C-BF5A5CF08EEA")>
Public Enum enuProfileType
    enuInvalid = -1
    enuStocks = 0
    enuFutures = 1
    enuFunds = 2
End Enum

<Guid("416AEA12-1BD5-4B84-902A-645B38E803A8")>
Public Enum enuOutRangeProp As Short
    enuLinePropStyle = 0
    enuLinePropWidth = 1
    enuLinePropColor = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropPrice1 = 5
    enuLinePropPrice2 = 6
    enuLinePropPriceR1 = 7
    enuLinePropPriceR2 = 8
    enuLinePropTag = 9
    enuLinePropAlert = 10
    enuLinePropAlertEnabled = 11
    enuGraphPoints = 12
End Enum

''' <summary>
''' Each member is set to a PCDDrawProperties constant, so its integer follows that constant and
''' changes whenever the constant does. The block comments group the members but do not affect their
''' values.
''' </summary>
<Guid("5821B8B4-D8E1-49E6-A86F-B7D7CCAC38B7")>
Public Enum enuGraphProperty
    ' BlockID 0
    ' Font
    enuTextFont = PCDDrawProperties.GraphTextFont

    'Color
    enuTextColor = PCDDrawProperties.TextColor

    ' BlockID 17
    enuLinePropStyle = PCDDrawProperties.LinePropStyle
    enuLinePropWidth = PCDDrawProperties.LinePropWidth ' May cease to have importance in the future if think or swim release their desktop client
    enuLinePropColor = PCDDrawProperties.LinePropColor
    enuLinePropTag = PCDDrawProperties.LinePropTag
    enuLineSignalDirection = PCDDrawProperties.LineSignalDirection
    enuLinePropDate1 = PCDDrawProperties.LinePropDate1
    enuLinePropDate2 = PCDDrawProperties.LinePropDate2
    enuLinePropPrice1 = PCDDrawProperties.LinePropPrice1
    enuLinePropPrice2 = PCDDrawProperties.LinePropPrice2
    enuLinePropPriceR1 = PCDDrawProperties.LinePropPriceR1
    enuLinePropPriceR2 = PCDDrawProperties.LinePropPriceR2

    'BlockID 2000
    'Alert flag
    enuLinePropAlert = PCDDrawProperties.LinePropAlert

    'Alert flag
    enuLinePropAlertEnabled = PCDDrawProperties.LinePropAlertEnabled

    'Alert flag
    enuPatternAlerts = PCDDrawProperties.PatternAlerts

    'Alert flag
    enuUncluterPivots = PCDDrawProperties.UncluterPivots

    'BlockID 3000
    'Datacalculationmode
    enuLinePropDCMode = PCDDrawProperties.LinePropDCMode
    'Datatype
    enuLinePropDataType = PCDDrawProperties.LinePropDataType
    ''' <summary>
    ''' The four Result1 members parallel the four price members above, and each takes its own
    ''' PCDDrawProperties constant.
    ''' </summary>
    enuLinePropPrice1Result1 = PCDDrawProperties.LinePropPrice1Result1
    enuLinePropPrice2Result1 = PCDDrawProperties.LinePropPrice2Result1
    enuLinePropPriceR1Result1 = PCDDrawProperties.LinePropPriceR1Result1
    enuLinePropPriceR2Result1 = PCDDrawProperties.LinePropPriceR2Result1
    'BlockID 4000
    'AlertCounter
    enuAlertCounter = PCDDrawProperties.AlertCounter

    enuAlertNotification = PCDDrawProperties.AlertNotification

    ' BlockID 18000
    ' Cycle
    enuGraphPoints = PCDDrawProperties.GraphPoints
    enuGraphPointsR = PCDDrawProperties.GraphPointsR

End Enum

''' <summary>
''' Represents the existing Draw Modes
''' </summary>
''' <remarks></remarks>
<Guid("38A8D3A8-8EB0-401F-8E42-A2C6476C1A4F")>
Public Enum enuPCDDrawMode
    ''' <summary>
    ''' Only Black is explicit, at 1, and the rest count up from it, making XorPen 7 and White 16.
    ''' An inserted member renumbers everything after it.
    ''' </summary>
    enuDrawBlack = 1
    enuDrawNotMergePen
    enuDrawMaskNotPen
    enuDrawNotCopyPen
    enuDrawMaskPenNot
    enuDrawNot
    enuDrawXorPen
    enuDrawNotMaskPen
    enuDrawMaskPen
    enuDrawNotXorPen
    enuDrawNop
    enuDrawMergeNotPen
    enuDrawCopyPen
    enuDrawMergePenNot
    enuDrawMergePen
    enuDrawWhite
End Enum

<Guid("2AA25F6E-14E1-41C5-A1E8-699819B55774")>
Public Enum enuPCDGraphMode
    ''' <summary>
    ''' Every value from 0 to 34 is written out, so reordering members keeps their numbers, and a
    ''' new mode needs its own unused value.
    ''' </summary>
    enuGraphModeNone = 0
    enuGraphModeLine = 1
    enuGraphModeSupport = 2
    enuGraphModeSegment = 3
    enuGraphModeRay = 4
    enuGraphModeText = 5
    enuGraphModeAlert = 6
    enuGraphModeEights = 7
    enuGraphModeLongSignal = 8
    enuGraphModeReinforcingLongSignal = 9
    enuGraphModeShortSignal = 10
    enuGraphModeReinforcingShortSignal = 11
    enuGraphModeFibonacciRetracement = 12
    enuGraphModeRewardRisk = 13
    enuGraphModeDelete = 14
    enuGraphModeFulcrum = 15
    enuGraphModePitchfork = 16
    enuGraphModeRegressionChannel = 17
    enuGraphModeFibonacciArc = 18
    enuGraphModeGannFan = 19
    enuGraphModeTironeLevels = 20
    enuGraphModeCycleLines = 21
    enuGraphModeFibonacciExt = 22
    enuGraphModeArc = 23
    enuGraphModeEllipse = 24
    enuGraphModeRectangle = 25
    enuGraphModeParallelLines = 26
    enuGraphModeVLine = 27
    enuGraphModeArrow = 28
    enuGraphModeTarget = 29
    enuGraphModeInRange = 30
    enuGraphModeOutRange = 31
    enuGraphModeSineWave = 32
    enuGraphModeSupResAlert = 33
    enuGraphModeEightsAlert = 34
End Enum
