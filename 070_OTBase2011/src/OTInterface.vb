' Declares the program's shared contracts: two COM-visible interfaces (a window and the analysis
' "world"), sequential-layout structures passed between components, and enumerations used as their
' field, parameter and result types. Each exported type carries a fixed Guid, so its COM identity
' stays the same from build to build. Most data moves through ByRef structures:
' IWorld.GetAnalyzeSettings fills a caller's TypeAnalyzeSettings, which embeds a
' TypeTradeCommissions by value, and the group-trader settings structure is loaded and saved in
' place. Option Strict Off lets implicit narrowing conversions and late-bound calls compile here.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid pins this interface's COM identity, and COM binds interface members by slot
''' order, so reordering, inserting or removing members breaks clients built against the current
''' layout.
''' </summary>
<Guid("BEB4BC54-0FC3-4A0C-93F6-EF46EBF5B8D5")> _
Public Interface IWindowInfo

	ReadOnly Property Handle() As Integer
	ReadOnly Property Left() As Integer
	ReadOnly Property Top() As Integer
	ReadOnly Property Width() As Integer
	ReadOnly Property Height() As Integer
	ReadOnly Property ScaleLeft() As Integer
	ReadOnly Property ScaleTop() As Integer
	ReadOnly Property ScaleWidth() As Integer
	ReadOnly Property ScaleHeight() As Integer

	''' <summary>
	''' MoveIt takes position and size in the same Left, Top, Width, Height order as the read-only
	''' properties above, so those four values can be passed straight back.
	''' </summary>
	Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
	Sub Refresh()
	Sub Close()

	''' <summary>
	''' WindowState and WindowID are Short, so any value assigned must fit in -32768 to 32767 or the
	''' conversion overflows.
	''' </summary>
	Property WindowState() As Short
	Property WindowID() As Short
	ReadOnly Property IsFormClosed() As Boolean
End Interface

''' <summary>
''' Same slot-order rule as IWindowInfo: members are bound by position, so new members belong at the
''' end.
''' </summary>
<Guid("B7BC6AC2-947F-42E5-985E-62913A29CDA2")> _
Public Interface IWorld

	Property Name() As String
	ReadOnly Property MinPeriodicity() As enuPeriodicity
	ReadOnly Property MinCompression() As Short
	''' <summary>
	''' tSettings is ByRef, so the callee writes into the caller's variable directly instead of
	''' returning a copy, and the Boolean result is the only outcome signal the signature offers.
	''' </summary>
	Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
	Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
	Function GroupExists(ByVal sGroup As String) As Boolean
	ReadOnly Property ProfileMode() As enuProfileMode
	ReadOnly Property IsEODProfile() As Boolean
	ReadOnly Property IsRTProfile() As Boolean
	ReadOnly Property IsTestProfile() As Boolean

	''' <summary>
	''' PCAnalyzed, NumPCS and PCByIndex all deal in periodicity and compression pairs, the same
	''' pair GetAnalyzeSettings and ResetDataLoadStatistics take.
	''' </summary>
	Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
	ReadOnly Property NumPCS() As Integer
	''' <summary>
	''' Every result comes back through ByRef arguments; in VB, passing a constant or expression to
	''' a ByRef parameter hands over a temporary copy, so the value written into it is silently
	''' lost.
	''' </summary>
	Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
	Sub Transform()
	Sub UpdateWorld(ByVal bForced As Boolean)
	Sub UpdatePlots()
	''' <summary>
	''' All six outputs after sSymbol are ByRef, so each one needs a real variable to receive its
	''' value.
	''' </summary>
	Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
	Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
	Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
	''' <summary>
	''' The add and remove methods end with the same bProfile, bGlobal, bEasyView flags in the same
	''' order.
	''' </summary>
	Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
	Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
	''' <summary>
	''' The two arrays are ByRef, so the callee may allocate or resize them, replacing the arrays
	''' the caller passed in.
	''' </summary>
	Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
	''' <summary>
	''' Load fills the caller's structure in place; Save takes the same type ByRef after the same
	''' leading bETF flag.
	''' </summary>
	Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
	Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)

End Interface

''' <summary>
''' Horizontal is 0, so a ScrollDirection that was never assigned reads as Horizontal.
''' </summary>
<Guid("616F9063-1CEE-4945-A494-90B542876A8F")> _
Public Enum ScrollDirection

	Horizontal = 0
	Vertical = 1
End Enum

''' <summary>
''' Any method with this sender/e signature can be attached to an event declared with this delegate
''' type.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

''' <summary>
''' Sequential layout keeps fields in declaration order when marshaled, so inserting, removing or
''' reordering fields shifts every later offset other components expect. Only some Boolean fields
''' carry MarshalAs(Bool); the rest use the runtime's default Boolean marshaling.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("ACB8988D-0F9B-49DB-A63D-E2C5FED6EA2D")> _
Public Structure TypeAnalyzeSettings

	Dim bFixedMarketDate As Boolean
	Dim dMarketDate As Date
	Dim dStatsDate As Date
	Dim bStatsAtLastBar As Boolean
	Dim dLastOptimized As Date
	Dim dBTEndDate As Date
	Dim dBTRunDate As Date
	<MarshalAs(UnmanagedType.Bool)> Dim bFloatingBacktest As Boolean
	Dim dBTFixedStartDate As Date
	Dim dBTFixedEndDate As Date
	Dim nLenBT As Integer
	Dim nLenFT As Integer
	Dim bFloatingForwadTest As Boolean
	Dim dFTFixedStartDate As Date
	Dim dFTFixedEndDate As Date
	Dim dFTStartDate As Date
	Dim dFTEndDate As Date
	Dim nUpdatePeriodicity As enuPeriodicity
	Dim nUpdateCompression As Short
	Dim nPass As enuNeuralNetworkPass
	''' <summary>
	''' tCommissions is held by value, so its four fields are part of this structure's layout and
	''' are copied with it.
	''' </summary>
	Dim tCommissions As TypeTradeCommissions
	<MarshalAs(UnmanagedType.Bool)> Dim bOptimized As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bFullRun As Boolean
	Dim dSymBTStartDate As Date
	Dim dSymBTEndDate As Date
	<MarshalAs(UnmanagedType.Bool)> Dim bOptimizeAsNeeded As Boolean
	Dim nAnalyzedStrategies As enuAnalyzedStrategies
	''' <summary>
	''' asStrategies is an array reference: copying the structure copies the reference, so both
	''' copies share one array and its elements.
	''' </summary>
	Dim asStrategies() As String
	<MarshalAs(UnmanagedType.Bool)> Dim bDynamicBacktest As Boolean
	Dim nDynamicConfirmId As Integer
	<MarshalAs(UnmanagedType.Bool)> Dim bForceFullOptimization As Boolean
End Structure

''' <summary>
''' Copying this structure copies the object reference in its first field, not the object itself.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("DA368ACC-571C-443B-B967-9664C469BB8C")> _
Public Structure TypeCCSymbol

	Dim dp As IOTDP
	Dim fnDate As Date
End Structure

''' <summary>
''' BStr strings marshal as COM BSTRs and the Bool fields as 4-byte Win32 BOOL values.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("ACD4B327-FF45-4DCD-9B8C-53BCED859FB5")> _
Public Structure TypeGroupTraderSettings

	<MarshalAs(UnmanagedType.BStr)> Dim sSortField As String
	<MarshalAs(UnmanagedType.BStr)> Dim sCalcField As String
	Dim nChartsPlotted As Integer
	Dim nTopCharts As Integer
	Dim nLoopBack As Integer
	Dim nVotingMethod As enuGroupVotingMethod
	Dim fPercentage As Single
	<MarshalAs(UnmanagedType.Bool)> Dim bWeightedVoting As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bAnalyzeAll As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bUseNewAndReinforced As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bPlotGroupChart As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bFastPlotting As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bPlotMainSymbolOnly As Boolean
	<MarshalAs(UnmanagedType.Bool)> Dim bRunStrategiesOnGroupSymbols As Boolean
End Structure

''' <summary>
''' Unlike its neighbours this structure has no Guid; its layout is six consecutive Singles, 24
''' bytes with no padding.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeIVParams

	Dim IVA As Single
	Dim IVB As Single
	Dim IVC As Single
	Dim IVD As Single
	Dim IVE As Single
	Dim IVAvg As Single
End Structure

<StructLayout(LayoutKind.Sequential), Guid("BD371919-74F4-4C70-A99E-9E76DD3E7153")> _
Public Structure TypeOptionCurvesInfo

	''' <summary>
	''' aoPositions is an array reference, shared between copies of the structure.
	''' </summary>
	Dim aoPositions() As CPositionInfo
	Dim fStockPrice As Single
	Dim fPositionValueAtEntry As Single
	Dim dStartDate As Date
	Dim dEndDate As Date
	Dim bDirty As Boolean
	Dim fCommissionPerContract As Single
	Dim bDrawFixedLoss As Boolean
	Dim fFixedLoss As Single
	Dim bDrawFixedProfit As Boolean
	Dim fFixedProfit As Single
End Structure

''' <summary>
''' The VariantBool flags marshal as 2-byte VARIANT_BOOL (True is -1), not the 4-byte BOOL used
''' elsewhere here; the unmanaged layout is fifteen 4-byte Integers (60 bytes) plus two 2-byte
''' flags, 64 bytes in all.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("39CB7174-6BB0-4A7B-89FA-4DB1EFC723B3")> _
Public Structure TypeOrderRec

	Dim lSigEntryRec As Integer
	Dim lSigEntryTBO As Integer
	Dim nSigEntryMask As Integer
	Dim lSigEntrySigIndex As Integer
	Dim lSigExitRec As Integer
	Dim lSigExitTBO As Integer
	Dim lSigExitSigIndex As Integer
	Dim nSigExitMask As Integer
	Dim lEntryTBO As Integer
	Dim lEntrySigIndex As Integer
	Dim nEntryMask As Integer
	Dim lExitTBO As Integer
	Dim lExitSigIndex As Integer
	Dim nExitMask As Integer
	Dim nEntryExecution As Integer
	<MarshalAs(UnmanagedType.VariantBool)> Dim bMechanical As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
End Structure

<StructLayout(LayoutKind.Sequential), Guid("31D446DB-6D76-4B41-B865-55C2D3BEAFE5")> _
Public Structure TypePatternInfo

	Dim sPattern As String
	Dim sShortName As String
	Dim nDirection As enuPatternDirection
	Dim nStrength As enuPatternPower
	Dim dDate As Date
End Structure

''' <summary>
''' sProgID crosses as a BSTR, while oPlottable is an interface reference that copies of the
''' structure share.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("33379A47-A785-4697-A835-FC3C6DB35ADB")> _
Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure

''' <summary>
''' Two Doubles give a 16-byte point.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("021D028D-DFE0-4741-A2A6-6762D379F62A")> _
Public Structure TypePoint
	Dim dX As Double
	Dim dY As Double
End Structure

''' <summary>
''' nNumValues is stored apart from afValues; nothing in this declaration ties the count to the
''' array's actual length.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("D2903972-C369-4BAA-86FB-92FD7555F1E2")> _
Public Structure TypeResult
	Dim sItem As String
    Dim nNumValues As Integer
    Dim afValues() As Single
End Structure

''' <summary>
''' One record carries three typed value slots, Single, Integer and BSTR String, beside the symbol
''' identity and nRecord.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("3BFC8F74-F9DE-4B1A-AF5A-620614ABDD46")> _
Public Structure TypeSortRecord

	<MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
	<MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
	<MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
	Dim nSymbolType As enuSymbolType
	Dim nRecord As Integer
	Dim fDataSingle As Single
	Dim nDataInteger As Integer
	<MarshalAs(UnmanagedType.BStr)> Dim sDataString As String
End Structure

''' <summary>
''' Like TypeOrderRec, the flags here are 2-byte VARIANT_BOOL values.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("7439E0D4-AB5B-4A4D-A95F-4FF49F9F1246")> _
Public Structure TypeStrategyRecord

	<MarshalAs(UnmanagedType.BStr)> Dim sName As String
	<MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean
	<MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean
End Structure

''' <summary>
''' The strings marshal as BSTRs; the Date range and the six price and volume Singles follow them in
''' declaration order.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("C1537DD9-F328-44B2-BBC7-95BB216E7392")> _
Public Structure TypeSymbolInfo

	<MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
	<MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
	Dim nSymbolType As enuSymbolType
	<MarshalAs(UnmanagedType.BStr)> Dim sName As String
	<MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
	<MarshalAs(UnmanagedType.BStr)> Dim sSector As String
	<MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
	<MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
	Dim dStartDate As Date
	Dim dEndDate As Date
	Dim fOpen As Single
	Dim fhigh As Single
	Dim fLow As Single
	Dim fClose As Single
    Dim fVOlume As Single
    Dim fPrevClose As Single


End Structure

<StructLayout(LayoutKind.Sequential), Guid("98AD3004-90A3-45C1-99A2-A1C04DD30F9B")> _
Public Structure TypeSysStats
	''' <summary>
	''' resParm is declared Public while the rest use Dim, but inside a Structure Dim fields are
	''' Public too, so access is the same.
	''' </summary>
	Public resParm() As Single
	Dim nl As Short
	Dim pl As Short
	Dim lpp As Single
	Dim ns As Short
	Dim ps As Short
	Dim spp As Single
	Dim fNet As Single
	Dim fAPR As Single
	''' <summary>
	''' nDaysInMarket is Short, so a count above 32767 overflows when assigned.
	''' </summary>
	Dim nDaysInMarket As Short
	Dim fAvgPerTrade As Single
	Dim nHitRate As Short
	Dim nSigRate As Single
	Dim dBTEndDate As Date
End Structure

''' <summary>
''' A zeroed structure has nCalculationMethod = 0, which is enuCalculationMethodNet.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("20C9BE34-989D-4D79-A55A-43840D0DAB49")> _
Public Structure TypeTradeCommissions

	Dim nCalculationMethod As enuCalculationMethod
	Dim fSlippage As Single
	Dim fEntryCommission As Single
	Dim fExitCommission As Single
End Structure

''' <summary>
''' The two tScale values are held by value and copied with the structure.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("5D0F5A3B-B317-406F-AEB9-9F3D61860032")> _
Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure

''' <summary>
''' Implicit numbering starts at 0, so the default value is enuAITrainNone.
''' </summary>
<Guid("CC37747F-5170-4B73-A0FB-1042969D7093")> _
Public Enum enuAITrain

	enuAITrainNone
	enuAITrainResumeTraining
	enuAITrainFull
End Enum

''' <summary>
''' Members start at 1, so the default 0 of an unassigned variable matches no member.
''' </summary>
<Guid("912350FB-16D8-4A04-9D87-EEC8E2B9BF22")> _
Public Enum enuAccountValues

	enuAccountValuesCashBalance = 1
	enuAccountValuesAccountValue = 2
	enuAccountValuesStockValue = 3
	enuAccountValuesAvailableCash = 4
	enuAccountValuesAvailableCashwoOpenOrders = 5
	enuAccountValuesAvailableCashForWithDrawal = 6
	enuAccountValuesAvailableCashForWithDrawalwoOpenOrders = 7
	enuAccountValuesStockBuyingPower = 8
	enuAccountValuesStockBuyingPowerwoOpenOrders = 9
	enuAccountValuesStockDayTradingBuyingPower = 10
    enuAccountValuesOptionBuyingPower = 11
    enuAccountValuesOptionValue = 12
    enuAccountValuesMarginableEquity = 13
    enuAccountValuesEquityWithLoan = 14
    enuAccountValuesInitMarginReq = 15
    enuAccountValuesUnalteredInitMarginReq = 16
    enuAccountValuesMaintMarginReq = 17
    enuAccountValuesUnalteredMaintMarginReq = 18
    enuAccountValuesNetLiquidation = 19
End Enum

<Guid("FD16C330-8226-4E25-9F2E-2EC8D9B30258")> _
Public Enum enuAllocationMode

	enuDefineSingleSymbolAllocation
	enuDefineBuyingPower
End Enum

<Guid("F43CBCBD-FC3D-402C-ADD6-B702851D526C")> _
Public Enum enuAnalyzedStrategies

	enuNone
	enuAll
	enuSpecified
End Enum

''' <summary>
''' enuNone here is 1, while enuNone in enuAnalyzedStrategies and enuCommandId is 0, so the name
''' must always be qualified by its enum.
''' </summary>
<Guid("23409E8D-9AF7-49AB-91D2-9542D7B01233")> _
Public Enum enuBadTicksFilter

    enuNone = 1
	enuDefault
	enuVT7
	enuOT2008
End Enum

<Guid("6F7C74A0-F3F3-40E7-A71E-C9AD59982228")> _
Public Enum enuBarPos

	enuBarPosLeft
	enuBarPosMiddle
	enuBarPosRight
End Enum

<Guid("F994DB9F-C78C-468D-A931-FFBEE57049B1")> _
Public Enum enuBasketType

	enuBasketTypeEquallyWeighted = 1
	enuBasketTypeIndividual = 2
End Enum

''' <summary>
''' enuBoxStyleBoth equals Simple Or X (1 Or 2 = 3), so testing a value with And against each of
''' those two bits works.
''' </summary>
<Guid("CAB3B775-9F40-4DBE-AAC8-E782176D6C0B")> _
Public Enum enuBoxStyle

	enuBoxStyleNone = 0
	enuBoxStyleSimple = 1
	enuBoxStyleX = 2
	enuBoxStyleBoth = 3
End Enum

<Guid("F1C7BC8C-4A88-4FF8-A057-F76ECF5A0C1C")> _
Public Enum enuBrokerHistory

	enuBrokerHistoryBought = 1
	enuBrokerHistorySold = 2
	enuBrokerHistoryCashDividend = 3
	enuBrokerHistoryCredit = 4
	enuBrokerHistoryMargin = 5
	enuBrokerHistoryOrderFlowRebate = 6
	enuBrokerHistoryOther = 7
End Enum

<Guid("023CAD72-437F-418A-874E-D86C6B64FBD5")> _
Public Enum enuBrokerService

	enuBrokerServiceOrder
	enuBrokerServicePrices
	enuBrokerServiceAll
End Enum

<Guid("6EEEA134-2B0C-41CC-80BE-4EA364E6FFD2")> _
Public Enum enuCalculationMethod

	enuCalculationMethodNet
	enuCalculationMethodPercent
End Enum

''' <summary>
''' HitRate is 0 and APR is 2, then NetProfit 3 and AvgPerTrade 4; the value 1 matches no member.
''' </summary>
<Guid("A0C7EFD3-2EEF-4071-8830-03890A74C8E9")> _
Public Enum enuCalculationType

	enuCalculationTypeHitRate = 0
	enuCalculationTypeAPR = 2
	enuCalculationTypeNetProfit
	enuCalculationTypeAvgPerTrade
End Enum

<Guid("17E81035-DB01-4839-AA8B-E0788A8CCC22")> _
Public Enum enuChartColorScheme

	enuChartColorSchemeCustom = 1
	enuChartColorSchemeNormal = 2
	enuChartColorSchemeGrey = 3
	enuChartColorSchemeReversed = 4
	enuChartColorSchemeClasssicOT = 5
	enuChartColorSchemeBlackWhite = 6
	''' <summary>
	''' enuChartColorLast shares 6 with BlackWhite, so converting 6 to its name may yield either
	''' one.
	''' </summary>
	enuChartColorLast = 6
End Enum

<Guid("BD07EC68-E37D-47CE-A8BA-837835196120")> _
Public Enum enuChartField
    ''' <summary>
    ''' enuChartFieldNone is -1, so the implicit sequence that follows starts at 0 with Open.
    ''' </summary>
    enuChartFieldNone = -1
	enuChartFieldOpen
	enuChartFieldHigh
	enuChartFieldLow
	enuChartFieldLast
	enuChartFieldPrevClose
	enuChartFieldVolume
	enuChartFieldOpenInt
	enuChartFieldNet
	enuChartFieldNetPct
	enuChartField52WeekHigh
	enuChartField52WeekLow
	enuChartFieldTradeTime
	enuChartFieldTradeSize
	enuChartFieldBidIndicator
	enuChartFieldBid
	enuChartFieldAsk
	enuChartFieldBidSize
	enuChartFieldAskSize
	enuChartFieldBidExchange
	enuChartFieldAskExchange
	enuChartFieldBarOpen
	enuChartFieldBarHigh
	enuChartFieldBarLow
	enuChartFieldBarClose
	enuChartFieldBarPrevClose
	enuChartFieldBarVolume
	enuChartFieldBarNet
	enuChartFieldBarNetPct
	enuChartFieldSymbol
	enuChartFieldCountry
	enuChartFieldExchange
	enuChartFieldType
	enuChartFieldClose
	''' <summary>
	''' Counting from Open = 0, enuChartFieldClose is 32, the same value as enuChartFieldLastField;
	''' a member inserted before Close would push Close to 33, past LastField.
	''' </summary>
	enuChartFieldLastField = 32
End Enum

<Guid("671E9F88-B72B-460B-A78D-D2001B25A3FD")> _
Public Enum enuChartSpeed

	enuAnalyzeEntireChart = 1
	enuVoteLineOnly = 2
	enuCacheSignals = 3
	enuFocusListSignalOnly = 4
End Enum

<Guid("6D097203-1045-4EFE-8AF4-1D493B428950")> _
Public Enum enuChartType

	enuChartTypeBar
	enuChartTypeCandle
	enuChartTypeLine
	enuChartTypeAuto
End Enum

''' <summary>
''' Implicit numbering runs from enuNone = 0 to enuRolloverContracts = 46; inserting a member
''' mid-list renumbers every later one and changes any value stored or exchanged as a number.
''' </summary>
<Guid("4182CD57-A606-404D-8C76-1130797A8696")> _
Public Enum enuCommandId

	enuNone
	enuExit
	enuModeChange
	enuModeChangeProgramatically
	enuCloseProfile
	enuOpenProfile
	enuSelectProfile
	enuCopyProfile
	enuNewProfile
	enuImportProfile
    enuDataPeriods_Update
	enuProfile_EditStrategy
	enuViewTODOList
	enuViewPatternSettings
	enuContinueTODOList
    enuFL_EditSymbols
    enuFL_RemoveSymbols
	enuFL_DeleteData
	enuMDI_ViewDataSettings
	enuMDI_ViewBrokerageSettings
	enuMenuReloadData
	enuReloadAllData
	enuSymbolReloadData
	enuViewOptionChain
	enuUpdateAllSessions
	enuSymbolUpdateAllSessions
    enuFL_ConfigureFL
	enuUpdatePortfolio
	enuTrainNeuralNetwork
	enuFLResort
    enuRunPortfolioSimulation
    enuCallFreeKeepGetReferences
    enuFL_SetQuickChart
    enuMDI_PrintReports
    enuCalculateGroupStatistics
    enuSaveMapAs
    enuTimeframesToVote
    enuOpenMap
    enuNewMap
    enuImportSymbols
    enuConnectToDatafeed
    enuDisconnectFromDatafeed
    enuOpenHandle
    enuCloseHandle
    enuRequestData
    enuInitializeRealTime
    enuRolloverContracts
End Enum

<Guid("81F0A886-B6F7-4EB9-8331-2B47D2F9DA21")> _
Public Enum enuCommissionReference

	enuShareContract = 1
	enuTrade = 2
End Enum

''' <summary>
''' Values are explicit from 1 to 12, so members can be reordered without changing them, but 0 is
''' not a member.
''' </summary>
<Guid("D0FE3FF7-4F04-40BD-95A8-DFE95538FD2F")> _
Public Enum enuDPCalculationType

    enuDPCalculationTypeVolatility = 1
    enuDPCalculationTypeTrendLines = 2
    enuDPCalculationTypePivotPoints = 3
    enuDPCalculationTypeMedian = 4
    enuDPCalculationTypeSimpleMovAvg = 5
    enuDPCalculationTypeCOTNetLongData = 6
    enuDPCalculationTypePointAndFigure = 7
    enuDPCalculationSWLevels = 8
    enuDPCalculationEquityCurve = 9
    enuDPCalculationOptionPLCurve = 10
    enuDPCalculationWildersPivots = 11
    enuDPCalculationDynamicTarget = 12
End Enum

<Guid("705CC215-2632-47CE-A0AB-66A02E93A590")> _
Public Enum enuDPConfirmation

	enuDPConfirmationTimeFrame
	enuDPConfirmationIndex
	enuDPConfirmationSector
	enuDPConfirmationGroup
	enuDPConfirmationSubGroup
End Enum

''' <summary>
''' Values run from 1 to 5; a default 0 matches no member.
''' </summary>
<Guid("6358F79D-9D8C-43F8-9E1C-A13DB4ED7367")> _
Public Enum enuDataChangedType

	enuRTData_SeizeDPUsage = 1
	enuRTData_DPChanged = 2
	enuRTData_ReduceBarsPC = 3
	enuRTData_StatusChanged = 4
	enuRTData_StatusChangedPC = 5
End Enum

<Guid("2E1E827B-56BE-4215-A9A8-0BDDC237908D")> _
Public Enum enuDeleteData

	enuDeleteNRecords
	enuDeletePastDate
	enuDeleteAll
End Enum

<Guid("750821DD-083C-4E2F-BC77-B8689448109A")> _
Public Enum enuDirection

	''' <summary>
	''' Down is 0, so an unassigned enuDirection reads as Down.
	''' </summary>
	enuDirectionDown
	enuDirectionUp
End Enum

<Guid("24AEEF67-7CFD-4638-A8AC-00586806CB1D")> _
Public Enum enuDrawCommand

	''' <summary>
	''' Members without the enuDraw prefix still follow the implicit count, for example
	''' enuRegressionChannel is 19.
	''' </summary>
	enuDrawPointer
	enuDrawSupport
	enuDrawRay
	enuDrawLine
	enuDrawSegment
	enuDrawAlert
	enuDrawEights
	enuDrawFibonacciRetracement
	enuDrawRewardRisk
	enuDrawText
	enuDrawLongSignal
	enuDrawShortSignal
	enuDrawReinforcingLongSignal
	enuDrawReinforcingShortSignal
	enuDrawDelete
	enuDrawPriceMagnet
	enuDrawProp
	enuDrawPublish
	enuDrawFulcrum
    enuRegressionChannel
	enuPitchfork
	enuFibonacciArc
	enuGannFan
	enuTironeLevels
	enuDrawCycleLines
	enuDrawFibonacciExt
	enuDrawArc
	enuDrawEllipse
	enuDrawRectangle
	enuDrawParallelLines
    enuDrawVLine
    enuDrawArrow
    enuDrawTarget
    enuDrawInRange
    enuDrawOutRange
End Enum

<Guid("C5046122-5B1F-4404-A518-5604B736883E")> _
Public Enum enuErrorCode

	''' <summary>
	''' Zero is success and every failure is negative, so a result below 0 marks an error.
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
	''' <summary>
	''' The values run one apart down to -60, then this member jumps to -70, so -61 to -69 match no
	''' member.
	''' </summary>
	enuErrorHistoryServerServerFull = -70
	enuErrorStreamingServerStackFull = -71
	enuErrorHistoryServerStackFull = -72
	enuErrorStreamingServerUnknown = -73
	enuErrorHistoryServerUnknown = -74
	enuErrorSetServerInsterestTimeout = -75
End Enum

<Guid("8A03DEFA-8226-4971-B508-9E791039CA34")> _
Public Enum enuFLColumnClass

	''' <summary>
	''' VB names are case-insensitive, so enuColumnClassNone also refers to this member despite its
	''' lowercase c.
	''' </summary>
	enucolumnClassNone = 0
	enuColumnClassVisual = 1
	enuColumnClassProfile = 2
	enuColumnClassDatabase = 3
	enuColumnClassIntraday = 4
	enuColumnClassMTSignal = 5
End Enum

<Guid("B65157AE-8810-422B-8D19-B8F2D077675C")> _
Public Enum enuFLGrid

	''' <summary>
	''' Each value is a separate bit, so grids combine with Or and test with And, for example
	''' GRID_FOCUS Or GRID_WATCH = 17.
	''' </summary>
	GRID_FOCUS = 1
	GRID_EASY = 2
	GRID_USER = 4
	GRID_WORDEN = 8
	GRID_WATCH = 16
	GRID_GROUP = 32
End Enum
