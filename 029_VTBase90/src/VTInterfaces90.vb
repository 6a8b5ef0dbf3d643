' Declares the shared contracts of the program: two interfaces (a window-geometry contract and a
' large world and symbol-management contract), plus enumerations, a scrollbar delegate and plain
' data structures passed between components. Most types carry a fixed Guid attribute so their
' identity stays stable across COM interop, and many structure fields carry MarshalAs attributes
' that fix how strings and Booleans cross that boundary. No behavior lives here. Several IWorld
' methods exchange these structures ByRef; for example, GetAnalyzeSettings fills a
' TypeAnalyzeSettings, and Load/SaveGroupTraderSettings pass a TypeGroupTraderSettings. Reordering
' members, renumbering enums or changing marshaling therefore changes the contract for every
' implementer and caller.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.ComponentModel

<Guid("DFE217BE-38B6-45AA-AF9C-44675040C682")> _
Public Interface IWindowInfo
    ''' <summary>
    ''' The handle is exposed as a 32-bit Integer, so it carries the value through an Integer rather
    ''' than a pointer-sized type.
    ''' </summary>
    ReadOnly Property Handle() As Integer
    ''' <summary>
    ''' Left, Top, Width and Height are read-only, so through this interface MoveIt is the only way
    ''' to change a window's position or size.
    ''' </summary>
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer
    ''' <summary>
    ''' The Scale* values are separate read-only properties from the outer geometry above, and
    ''' MoveIt takes only the outer four values.
    ''' </summary>
    ReadOnly Property ScaleLeft() As Integer
    ReadOnly Property ScaleTop() As Integer
    ReadOnly Property ScaleWidth() As Integer
    ReadOnly Property ScaleHeight() As Integer
    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()
    ''' <summary>
    ''' WindowState and WindowID are read/write Short values.
    ''' </summary>
    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean
End Interface

<Guid("A0A00E46-9020-4D50-ADE1-10B1AD985045")> _
Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
    ''' <summary>
    ''' Returns a Boolean and also fills the caller's TypeAnalyzeSettings through the ByRef
    ''' argument, so the caller must pass a variable to receive the settings.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Returns five values through ByRef arguments rather than a return value (a
    ''' periodicity/compression pair and two analyze flags), so callers must pass variables to
    ''' receive them.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub CheckSymbolsDataSource(ByVal sService As String)
    Sub ReInitialize()
    ''' <summary>
    ''' Besides the Boolean result, reports through bGroupAdded and bSymbolAlreadyExists what
    ''' happened. bUpdateWorld, like the flag on RemoveGroup and RemoveSymbol, is passed in by the
    ''' caller on each call.
    ''' </summary>
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Integer, ByVal sName As String, ByVal sBaseSymbol As String, ByVal sGroup As String, ByVal nTradeSession As Integer, ByVal sDataSource As String, ByVal sDataPath As String, ByRef bGroupAdded As Boolean, ByRef bSymbolAlreadyExists As Boolean, ByVal bUpdateWorld As Boolean) As Boolean
    Sub RemoveGroup(ByVal sGroup As String, ByVal bUpdateWorld As Boolean)
    Sub RemoveSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Integer, ByVal sGroup As String, ByVal bUpdateWorld As Boolean)
    Function IsGroupSelected() As Boolean
    ''' <summary>
    ''' Load and Save both take the settings structure ByRef, and the Boolean argument separates the
    ''' ETF case from the non-ETF case.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    ''' <summary>
    ''' GetAllSymbols and GetMySymbols take the array ByRef, so the callee may replace or resize the
    ''' caller's array; each also returns an Integer.
    ''' </summary>
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()
End Interface

<Guid("E527FD89-1828-4782-9889-26078FFC903E")> _
Public Enum enuAITrain
    ''' <summary>
    ''' Implicitly numbered from zero: None = 0, ResumeTraining = 1, Full = 2.
    ''' </summary>
    enuAITrainNone
    enuAITrainResumeTraining
    enuAITrainFull
End Enum

<Guid("BAE0973F-F820-4C3D-9CD1-4F6AD12FC12B")> _
Public Enum enuAccountValues
    ''' <summary>
    ''' Numbering starts at 1 and runs to 19, so a zero-initialized variable of this type matches no
    ''' named member.
    ''' </summary>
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

<Guid("1B6873E7-D0A3-4A35-87F4-514490CF5A61")> _
Public Enum enuAllocationMode
    ''' <summary>
    ''' SingleSymbolAllocation = 0, BuyingPower = 1.
    ''' </summary>
    enuDefineSingleSymbolAllocation
    enuDefineBuyingPower
End Enum

<Guid("8FF6EC28-113E-49AA-B820-380FA1EF998D")> _
Public Enum enuAnalyzedStrategies
    ''' <summary>
    ''' None = 0, All = 1, Specified = 2; TypeAnalyzeSettings.nAnalyzedStrategies holds one of
    ''' these.
    ''' </summary>
    enuNone
    enuAll
    enuSpecified
End Enum

<Guid("0D5F6AA0-F4A7-4E9C-B40B-A843C290B12F")> _
Public Enum enuBadTicksFilter
    ''' <summary>
    ''' Starts at 1, so Default = 2, VT7 = 3, OT2008 = 4. enuNone also exists in
    ''' enuAnalyzedStrategies with the value 0, so uses must be qualified by the enum name.
    ''' </summary>
    enuNone = 1
    enuDefault
    enuVT7
    enuOT2008
End Enum

<Guid("65D8740B-0F3C-4725-8D59-02D94975C9E1")> _
Public Enum enuBarPos
    ''' <summary>
    ''' Left = 0, Middle = 1, Right = 2.
    ''' </summary>
    enuBarPosLeft
    enuBarPosMiddle
    enuBarPosRight
End Enum

<Guid("E1F26EEB-8FA3-4E2F-8320-EDAB339369D8")> _
Public Enum enuBasketType
    ''' <summary>
    ''' EquallyWeighted = 1 and Individual = 2; zero has no member.
    ''' </summary>
    enuBasketTypeEquallyWeighted = 1
    enuBasketTypeIndividual
End Enum

<Guid("70F9F649-FEA7-4E82-A9AD-C09FB8D31F87")> _
Public Enum enuBoxStyle
    ''' <summary>
    ''' None = 0, Simple = 1, X = 2, Both = 3.
    ''' </summary>
    enuBoxStyleNone
    enuBoxStyleSimple
    enuBoxStyleX
    enuBoxStyleBoth
End Enum

<Guid("9B5BA9E8-5D07-47E0-BFA7-A4D6A4018C68")> _
Public Enum enuBrokerHistory
    ''' <summary>
    ''' Bought = 1 through Other = 7, each member one above the previous.
    ''' </summary>
    enuBrokerHistoryBought = 1
    enuBrokerHistorySold
    enuBrokerHistoryCashDividend
    enuBrokerHistoryCredit
    enuBrokerHistoryMargin
    enuBrokerHistoryOrderFlowRebate
    enuBrokerHistoryOther
End Enum

<Guid("865B6678-7ACD-4CA2-8CBA-5E836896A164")> _
Public Enum enuBrokerService
    ''' <summary>
    ''' Order = 0, Prices = 1, All = 2.
    ''' </summary>
    enuBrokerServiceOrder
    enuBrokerServicePrices
    enuBrokerServiceAll
End Enum

<Guid("5E770F3A-BC20-4534-BAF3-6F7F36B06929")> _
Public Enum enuCalculationMethod
    ''' <summary>
    ''' Net = 0 and Percent = 1; TypeTradeCommissions.nCalculationMethod holds one of these.
    ''' </summary>
    enuCalculationMethodNet
    enuCalculationMethodPercent
End Enum

<Guid("B0D1CF66-4275-446C-A6F2-30ED0F70A7F3")> _
Public Enum enuCalculationType
    ''' <summary>
    ''' HitRate takes 0, but APR is set explicitly to 2, so NetProfit = 3, AvgPerTrade = 4, and the
    ''' value 1 has no member.
    ''' </summary>
    enuCalculationTypeHitRate
    enuCalculationTypeAPR = 2
    enuCalculationTypeNetProfit
    enuCalculationTypeAvgPerTrade
End Enum

<Guid("E9517405-3B7C-442D-8E0D-5E3D4B711EB8")> _
Public Enum enuChartColorScheme
    ''' <summary>
    ''' Custom = 1 through BlackWhite = 6. enuChartColorLast is an alias sharing the value 6, so it
    ''' marks the highest scheme value, and a new scheme must be added before it and the alias
    ''' updated to keep the range correct.
    ''' </summary>
    enuChartColorSchemeCustom = 1
    enuChartColorSchemeNormal
    enuChartColorSchemeGrey
    enuChartColorSchemeReversed
    enuChartColorSchemeClasssicOT
    enuChartColorSchemeBlackWhite
    enuChartColorLast = enuChartColorSchemeBlackWhite
End Enum

<Guid("C261F9B5-3EAE-481A-B860-8CBE28A159EC")> _
Public Enum ScrollDirection
    ''' <summary>
    ''' Written as hex literals but simply Horizontal = 0 and Vertical = 1.
    ''' </summary>
    Horizontal = &H0
    Vertical = &H1
End Enum

''' <summary>
''' Follows the usual sender/event-args handler shape, with ScrollbarEventArgs as the argument type.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

<Guid("5F10185C-43E2-44D7-BEBA-ECBC9C5F81B2")> _
Public Structure TypeAnalyzeSettings
    ''' <summary>
    ''' bFixedMarketDate, bStatsAtLastBar and bFloatingForwadTest have no attribute, but a Boolean
    ''' structure field's default marshaling is already the 4-byte Win32 BOOL, so they marshal like
    ''' the attributed flags.
    ''' </summary>
    Dim bFixedMarketDate As Boolean
    Dim dMarketDate As DateTime
    Dim dStatsDate As DateTime
    Dim bStatsAtLastBar As Boolean
    Dim dLastOptimized As DateTime
    Dim dBTEndDate As DateTime
    Dim dBTRunDate As DateTime
    <MarshalAs(UnmanagedType.Bool)> Dim bFloatingBacktest As Boolean
    Dim dBTFixedStartDate As DateTime
    Dim dBTFixedEndDate As DateTime
    ''' <summary>
    ''' Backtest and forward-test lengths are plain Integers alongside the fixed start/end date
    ''' pairs for each test.
    ''' </summary>
    Dim nLenBT As Integer
    Dim nLenFT As Integer
    Dim bFloatingForwadTest As Boolean
    Dim dFTFixedStartDate As DateTime
    Dim dFTFixedEndDate As DateTime
    Dim dFTStartDate As DateTime
    Dim dFTEndDate As DateTime
    ''' <summary>
    ''' This periodicity/compression pair has the same shape as the pairs used by IWorld.PCAnalyzed
    ''' and PCByIndex.
    ''' </summary>
    Dim nUpdatePeriodicity As enuPeriodicity
    Dim nUpdateCompression As Short
    Dim nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' A nested structure, so it is copied by value along with the settings.
    ''' </summary>
    Dim tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Dim bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bFullRun As Boolean              'Flag to indicate that symbol's Full Backtest and IS range are the same
    Dim dSymBTStartDate As DateTime
    Dim dSymBTEndDate As DateTime
    <MarshalAs(UnmanagedType.Bool)> Dim bOptimizeAsNeeded As Boolean
    Dim nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Nothing until assigned; read it together with nAnalyzedStrategies.
    ''' </summary>
    Dim asStrategies() As String                        'Gets Used as Analyzed Strategy List
    <MarshalAs(UnmanagedType.Bool)> Dim bDynamicBacktest As Boolean    'Called from Confirm Form
    Dim nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Dim bForceFullOptimization As Boolean    'To correctly determine Full Optimization
    <MarshalAs(UnmanagedType.Bool)> Dim bDSSEnabled As Boolean
End Structure

<Guid("AD0852B1-5243-4626-8FA1-DFAAE6D804A5")> _
Public Structure TypeCCSymbol
    ''' <summary>
    ''' Pairs a data object reference with a DateTime; copying the structure shares the IOTDP object
    ''' and does not duplicate it.
    ''' </summary>
    Dim dp As IOTDP
    Dim fnDate As DateTime
End Structure

<Guid("478D1935-1889-4987-BC2F-E10F5D1150F3")> _
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' BStr marshals these strings as COM BSTRs.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sSortField As String   'Elder-Ray, Trend Intensity Index, etc..
    <MarshalAs(UnmanagedType.BStr)> Dim sCalcField As String   'Sortfield that displays the calculated velues
    'of the SortField
    Dim nChartsPlotted As Integer                               'number of charts to plot based on number of
    'displayed Trading symbols
    Dim nTopCharts As Integer                                   'number of charts to display as "Top Charts"
    Dim nLoopBack As Integer                                    '# days to look at to determine the "torque"
    Dim nVotingMethod As enuGroupVotingMethod                   'System.Votes, Trending Indicators, Crossovers
    ''' <summary>
    ''' A Single, so it holds a fractional percentage rather than a whole number.
    ''' </summary>
    Dim fPercentage As Single                                   'user input percentage required to justify a
    'group "focus list"
    <MarshalAs(UnmanagedType.Bool)> Dim bWeightedVoting As Boolean
    'if True, Analyze all Group Symbols
    'Used only with New & Reinforced S/Rs
    <MarshalAs(UnmanagedType.Bool)> Dim bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bUseNewAndReinforced As Boolean
    'option used to speed up PD generation times... This option simply
    'doesn't fully analyze the group symbols, just the main trading symbols
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotGroupChart As Boolean
    ''' <summary>
    ''' The flags from here on marshal as 4-byte BOOLs.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Dim bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bRunStrategiesOnGroupSymbols As Boolean  'MULTI-DAY ISSUE
    ''' <summary>
    ''' I4 marshals these counts as 4-byte signed integers, which is also the default for Integer.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationPeriods As Integer                    'MULTI-DAY ISSUE
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationEMAPeriods As Integer                 'MULTI-DAY ISSUE
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationSecantPeriods As Integer  'MULTI-DAY ISSUE
    <MarshalAs(UnmanagedType.I4)> Dim nBetaCorrelationPeriods As Integer                'MULTI-DAY ISSUE
    ''' <summary>
    ''' The attribute continues onto the next line and applies to nRelativeStrengthPeriods.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> _
    Dim nRelativeStrengthPeriods As Integer
End Structure

''' <summary>
''' No Guid or marshaling attributes; all eight fields are Single.
''' </summary>
Public Structure TypeIVParams

    Public IVA As Single
    Public IVB As Single
    Public IVC As Single
    Public IVD As Single
    Public IVE As Single
    Public IVAvg As Single
    Public VolSum As Single
    Public OISum As Single

End Structure

''' <summary>
''' Mirrors TypeIVParams field for field with Double precision; moving between the two needs a
''' field-by-field copy, narrowing each value when going to Single.
''' </summary>
Public Structure TypeIVParamsDouble
    Public IVA As Double
    Public IVB As Double
    Public IVC As Double
    Public IVD As Double
    Public IVE As Double
    Public IVAvg As Double
    Public VolSum As Double
    Public OISum As Double
End Structure

<Guid("BA6E6312-7964-4B96-A1F1-8CE5758ABFB3")> _
Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' A reference to a List: copying the structure shares the list, and a new instance starts with
    ''' it set to Nothing until assigned.
    ''' </summary>
    Public colPositions As Collections.Generic.List(Of CPositionInfo)
    Public fStockPrice As Single
    Public fPositionValueAtEntry As Single
    Public dStartDate As DateTime
    Public dEndDate As DateTime
    ''' <summary>
    ''' bDirty is a plain Boolean with no marshaling attribute, like every flag in this structure.
    ''' </summary>
    Public bDirty As Boolean

    ''' <summary>
    ''' The fixed-loss and fixed-profit values each sit next to a Boolean that controls whether they
    ''' are drawn.
    ''' </summary>
    Public fCommissionPerContract As Single
    Public bDrawFixedLoss As Boolean
    Public fFixedLoss As Single

    Public bDrawFixedProfit As Boolean
    Public fFixedProfit As Single

    ''' <summary>
    ''' The three label flags are independent Booleans, so any combination can be set.
    ''' </summary>
    Public bLabelPercGain As Boolean
    Public bLabelPoints As Boolean
    Public bLabelTotalGain As Boolean
End Structure

<Guid("7968AEC8-49E2-4B8C-961D-10C74206CF88")> _
Public Structure TypeOrderRec
    ''' <summary>
    ''' The Signal bar/TBO/index fields each sit beside a mask; per the existing comments, entry
    ''' masks are compared against SigMasks and EntryMasks, and exit masks against SigMasks and
    ''' ExitMasks.
    ''' </summary>
    Dim lSigEntryRec As Integer         'Beginning bar for Entry Buy Signals Look
    Dim lSigEntryTBO As Integer         'Beginning TBO for Entry Buy Signals Look
    Dim nSigEntryMask As Integer        'Entry Buy Key signals Mask - compared against SigMasks
    Dim lSigEntrySigIndex As Integer    'Beginning Buy Signal Index for Entry Buy Signals Look
    Dim lSigExitRec As Integer          'Ending bar for Exit Sell Signals Look
    Dim lSigExitTBO As Integer          'Ending TBO for Exit Sell Signals Look
    Dim lSigExitSigIndex As Integer     'Ending Sell Signal Index for Exit Sell Signals Look
    Dim nSigExitMask As Integer         'Exit Sell Key signals Mask - compared against SigMasks
    Dim lEntryTBO As Integer            'Buy Order (market order) TBO
    Dim lEntrySigIndex As Integer       'Buy Signal Index
    Dim nEntryMask As Integer           'Buy Key signals Mask - compared against EntryMasks
    Dim lExitTBO As Integer             'Sell Order (market order) TBO
    Dim lExitSigIndex As Integer        'Sell Signal Index
    Dim nExitMask As Integer            'Sell Key signals Mask - compared against ExitMasks
    Dim nEntryExecution As Integer
    ''' <summary>
    ''' VariantBool marshals as a 2-byte VARIANT_BOOL, where True is -1 and False is 0, unlike the
    ''' 4-byte BOOL used by most other structures here.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanical As Boolean  'Is Mechanical Exit Rule
    <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean        'Is Long position
End Structure

<Guid("E9127DAB-7C33-464F-A9B4-ACBECEE40123")> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    ''' <summary>
    ''' Direction and strength are typed by the enuPatternDirection and enuPatternPower enums.
    ''' </summary>
    Dim nDirection As enuPatternDirection
    Dim nStrength As enuPatternPower
    Dim dDate As DateTime
End Structure

<Guid("27B58684-F92E-4908-9FAF-DD03570EF6CC")> _
Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String
    ''' <summary>
    ''' Holds an object reference, so copies of the template share the same plottable instance.
    ''' </summary>
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure

<Guid("06D32654-CC9F-4F8F-A58B-895D6DCC99AD")> _
Public Structure TypePoint
    ''' <summary>
    ''' A pair of Doubles with no marshaling attributes.
    ''' </summary>
    Dim dX As Double
    Dim dY As Double
End Structure

<Guid("52EA14CD-AD6D-4529-BF43-FA43EBF7E7A2")> _
Public Structure TypeResult
    ''' <summary>
    ''' afValues starts as Nothing; nNumValues is kept separately from the array rather than read
    ''' from its length.
    ''' </summary>
    Dim sItem As String
    Dim nNumValues As Integer
    Dim afValues() As Single
End Structure

<Guid("F7F9B7C8-688F-41A3-A269-B2F55CDDDB3A")> _
Public Structure TypeSortRecord
    ''' <summary>
    ''' The symbol, country, exchange and type fields form the symbol key, and the three Data fields
    ''' carry a sort value of Single, Integer or String type.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    Dim nRecord As Integer
    Dim fDataSingle As Single
    Dim nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Dim sDataString As String
End Structure

<Guid("37BC8573-DEC1-4963-80E0-687EE19A815C")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    ''' <summary>
    ''' All flags in this record marshal as 2-byte VARIANT_BOOLs.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean 'this flag determines if strategy is not to be optimized
    <MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean 'used only for LanraFen UI selection
    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsesOptions As Boolean
End Structure

<Guid("E7D92CB2-4799-45F0-B447-052BFE8FF3DE")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSector As String
    <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
    ''' <summary>
    ''' The start/end dates and the OHLC, volume and previous-close values are unattributed and use
    ''' default marshaling.
    ''' </summary>
    Dim dStartDate As DateTime
    Dim dEndDate As DateTime
    Dim fOpen As Single
    Dim fhigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVOlume As Single
    Dim fPrevClose As Single
End Structure

<Guid("E9B08E6A-4EAA-4E06-BC36-BE4462BA6177")> _
Public Structure TypeSysStats
    ''' <summary>
    ''' resParm is an array reference shared between copies and starts as Nothing.
    ''' </summary>
    Dim resParm() As Single
    Dim nl As Integer
    Dim pl As Integer
    Dim lpp As Single
    Dim ns As Integer
    Dim ps As Integer
    Dim spp As Single
    Dim fNet As Single
    Dim fAPR As Single
    Dim nDaysInMarket As Integer
    Dim fAvgPerTrade As Single
    ''' <summary>
    ''' nHitRate is a Short, while nSigRate, despite its prefix, is a Single.
    ''' </summary>
    Dim nHitRate As Short
    Dim nSigRate As Single
    Dim dBTEndDate As DateTime
End Structure

<Guid("49BB262E-069C-4c38-B3AD-85FE2B215261")> _
Public Structure TypeThrottleTrade
    ''' <summary>
    ''' No MarshalAs attributes in this structure; oSymbol is a nested tSymbol copied by value with
    ''' the record.
    ''' </summary>
    Public sBroker As String
    Public sAccount As String
    Public oSymbol As tSymbol
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sThrottleID As String
    Public nQuantity As Integer
    Public dLastPrice As Double
    Public bLong As Boolean
    ''' <summary>
    ''' The choke stop price is paired with a DateTime that records when it was updated.
    ''' </summary>
    Public dChokeStop As Double
    Public dChokeUpdate As DateTime
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean
End Structure

<Guid("39E61F25-B648-4460-B711-C1FEFFEBBFFB")> _
Public Structure TypeTradeCommissions
    Dim nCalculationMethod As enuCalculationMethod
    ''' <summary>
    ''' Slippage and both commissions are Singles whose unit depends on nCalculationMethod being Net
    ''' or Percent.
    ''' </summary>
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure

<Guid("DAD9A310-5BBE-4BBE-BBCE-4921943286CE")> _
Public Structure TypeUserScale
    ''' <summary>
    ''' Two tScale values, device and user, held side by side with their own flags and chart zone.
    ''' </summary>
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure
