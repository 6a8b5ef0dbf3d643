' Defines the data contract between the world object and its callers: a scrollbar event delegate,
' value-type records for analysis settings, symbols, strategies, statistics, orders and option
' curves, and the IWorld interface. IWorld exposes profile mode, periodicity and compression
' pairs, symbol and group editing, and settings storage. Most records carry a Guid and sequential
' layout. Many of their string and Boolean fields have MarshalAs attributes, so they cross COM
' boundaries as BSTRs and as Win32 or VARIANT Booleans. IWorld methods pass these records and
' arrays ByRef, so an implementation can fill the caller's copy in place.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

''' <summary>
''' Declared at file level so any class can raise or handle scrollbar events that carry a
''' DorbeTor.ScrollbarEventArgs payload.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(sender As Object, e As DorbeTor.ScrollbarEventArgs)

''' <summary>
''' Gathers the inputs of an analysis run: market and statistics dates, backtest and forward-test
''' windows, update periodicity, commissions, forming-bar options, strategy selection and scan
''' lists. As a structure it is copied on assignment. However, asStrategies, the two Object
''' collections and oParentWindow are references, so a copy still shares those objects with the
''' original.
''' </summary>
<Guid("B150E00D-4F85-4691-A353-253F1073774E")> _
<StructLayout(LayoutKind.Sequential)> _
                                         Public Structure TypeAnalyzeSettings
    Dim bFixedMarketDate As Boolean
    Dim dMarketDate As Date
    Dim dStatsDate As Date
    Dim bStatsAtLastBar As Boolean
    Dim dLastOptimized As Date '22-10-2007
    Dim dBTEndDate As Date '30/06/2011
    Dim dBTRunDate As Date '12/09/2011
    ''' <summary>
    ''' UnmanagedType.Bool pins these fields to the 4-byte Win32 BOOL layout, which is also the
    ''' marshaler's default for Boolean structure fields without the attribute.
    ''' </summary>
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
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
    ''' A nested structure, so it is copied with the settings rather than shared between copies.
    ''' </summary>
    Dim tCommissions As TypeTradeCommissions
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bAnalyzeFormingBars As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bAnalyzePriorBarCompletion As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bFullRun As Boolean
    Dim dSymBTStartDate As Date
    Dim dSymBTEndDate As Date
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Dim nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' A dynamic array that is Nothing in a new instance, so check it before calling UBound on it.
    ''' </summary>
    Dim asStrategies() As String
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Dim nDynamicConfirmId As Integer
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bDynamicScans As Boolean
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sDynamicScansList As String
    ''' <summary>
    ''' Declared As Object, so members are reached by late binding, which Option Strict Off permits.
    ''' </summary>
    Dim colDynamicScansSymbols As Object
    Dim colStaticScansSymbols As Object
    Dim nSecondsPriorBarCompletion As Integer  'Added in 17 1 16
    Dim nFormingBarsEODFrequency As Integer  'Added in 17 1 16
    Dim nFormingBarsIntradayFrequency As Integer  'Added in 17 1 16
    Dim oParentWindow As Object  'Added in 01 11 17
    Dim GAMaxTotalIterations As Integer
End Structure

''' <summary>
''' Pairs a data provider reference with a date. Copying the structure copies the IOTDP reference,
''' not the object behind it.
''' </summary>
<Guid("E1120D81-D01D-45D3-A6C5-5373F213F3DA")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeCCSymbol
    Dim dp As IOTDP
    Dim fnDate As Date
End Structure

''' <summary>
''' The record that IWorld.LoadGroupTraderSettings and SaveGroupTraderSettings pass by reference.
''' </summary>
<Guid("4B28360C-BACC-4C32-BE93-BB2D6F00AE32")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeGroupTraderSettings
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sCalcField As String
    Dim nChartsPlotted As Integer
    Dim nTopCharts As Integer
    Dim nLoopBack As Integer
    Dim nVotingMethod As enuGroupVotingMethod
    Dim fPercentage As Single
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAsAttribute(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' These period counts are marshalled as explicit 4-byte integers, the same size as Integer.
    ''' </summary>
    <MarshalAsAttribute(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAsAttribute(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAsAttribute(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAsAttribute(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAsAttribute(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure

<Guid("7F1B78EA-DDDB-4CFF-AB6C-644648B8201A")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeCysaTroSymbol
    <MarshalAsAttribute(UnmanagedType.BStr)> Public Symbol As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public Country As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public Exchange As String
    <MarshalAsAttribute(UnmanagedType.R8)> Public InScanAt As Double
    <MarshalAsAttribute(UnmanagedType.R8)> Public OutOfScanAt As Double
    <MarshalAsAttribute(UnmanagedType.Bool)> Public TradingHalted As Boolean
End Structure

<Guid("0C4AB5A9-063F-4DB5-9F44-8A5C8004F8D3")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeOptionCurvesInfo
    ''' <summary>
    ''' A List reference, Nothing in a new instance. Copies of the structure share one list, so
    ''' adding a position through one copy shows in all of them.
    ''' </summary>
    Dim colPositions As List(Of CPositionInfo)
    Dim fStockPrice As Single
    Dim fPositionValueAtEntry As Single
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim bDirty As Boolean
    Dim fCommissionPerContract As Single
    Dim dMultiplierDate As Date
    'drawing helper fields
    Dim bDrawFixedLoss As Boolean
    Dim fFixedLoss As Single
    Dim bDrawFixedProfit As Boolean
    Dim fFixedProfit As Single
    Dim bLabelPercGain As Boolean
    Dim bLabelPoints As Boolean
    Dim bLabelTotalGain As Boolean
    ''' <summary>
    ''' The type is an enum nested inside IOptionFinderSettings, so it is reached through that
    ''' interface's name.
    ''' </summary>
    Dim nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify
End Structure

<Guid("31CD4D9A-B1A0-4872-A689-1932577522AF")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypePatternInfo
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sDescription As String
    Dim nDirection As enuPatternDirection
    Dim nStrength As enuPatternPower
    Dim dDate As Date
    Dim nBarsAgo As Integer
End Structure

<Guid("B3D894C8-0B9C-4705-8656-1EAD39354FF2")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sProgID As String
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure

''' <summary>
''' Has a Guid but no StructLayout attribute. Visual Basic structures are sequential by default, so
''' its two Doubles lie in declaration order, just like the explicitly sequential records.
''' </summary>
<Guid("D798E206-BFCA-4116-A910-7126C28CD04D")> Public Structure TypePoint
    Dim dX As Double
    Dim dY As Double
End Structure

''' <summary>
''' Carries no Guid or layout attributes. It mirrors TypeIVParamsDouble field for field in Single
''' precision. The two types are not assignable to each other, so converting means copying all eight
''' fields; Double to Single narrows each value.
''' </summary>
Public Structure TypeIVParams
    Dim IVA As Single
    Dim IVB As Single
    Dim IVC As Single
    Dim IVD As Single
    Dim IVE As Single
    Dim IVAvg As Single
    Dim VolSum As Single
    Dim OISum As Single

End Structure

Public Structure TypeIVParamsDouble
    Dim IVA As Double
    Dim IVB As Double
    Dim IVC As Double
    Dim IVD As Double
    Dim IVE As Double
    Dim IVAvg As Double
    Dim VolSum As Double
    Dim OISum As Double
End Structure

''' <summary>
''' nNumValues is stored apart from afValues, and nothing in the structure keeps it equal to the
''' array length. afValues is Nothing in a new instance.
''' </summary>
<Guid("F48CD763-2891-4542-A9E3-F93EC9839EF3")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeResult
    Dim sItem As String
    Dim nNumValues As Integer
    Dim afValues() As Single
End Structure

<Guid("69CDD487-7A43-42CA-8F8F-020D4FFC2C69")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeSortRecord
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sExchange As String
    'NEW ADDED ON 14-06-2011
    Dim nSymbolType As enuSymbolType
    ''' <summary>
    ''' The record holds three data slots of different types, Single, Integer and String, beside
    ''' nRecord. Which slot holds the value is decided by the code that fills the record.
    ''' </summary>
    Dim nRecord As Integer
    Dim fDataSingle As Single
    Dim nDataInteger As Integer
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sDataString As String
End Structure

''' <summary>
''' Every Boolean here uses VariantBool, marshalled as a 2-byte VARIANT_BOOL where True is -1. Most
''' other records use the 4-byte BOOL.
''' </summary>
<Guid("D5CD7FD7-C66B-44D8-9C85-3B30C3F8EE2D")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeStrategyRecord
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sName As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sType As String
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sTimeframe As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sNotes As String
End Structure

<Guid("0C71BD0E-9EF1-4DD4-A3A8-60B7E01D1359")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeSymbolInfo
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sName As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sSector As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sMSector As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sMGroup As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sMSubGroup As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sZSector As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sZGroup As String
    <MarshalAsAttribute(UnmanagedType.BStr)> Public sZSubGroup As String
    Dim dStartDate As Date
    Dim dEndDate As Date
    Dim fOpen As Single
    Dim fhigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVOlume As Single
    Dim fPrevClose As Single
End Structure

''' <summary>
''' resParm is a dynamic Single array, so structure copies share it. The remaining fields are value
''' types and are copied with the record.
''' </summary>
<Guid("05EA1E4A-3454-486A-93C9-4524B3F50EF4")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeSysStats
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
    ''' nHitRate is a Short, while nSigRate is a Single despite its n prefix, so go by the declared
    ''' types when reading or assigning them.
    ''' </summary>
    Dim nHitRate As Short
    Dim nSigRate As Single
    Dim dBTEndDate As Date
End Structure

''' <summary>
''' No field carries a MarshalAs attribute, so its strings and Booleans take the marshaler's
''' defaults, unlike most records in this file. oSymbol is a nested tSymbol.
''' </summary>
<Guid("A53FDEC6-DE79-4D53-85F0-395FE308E086")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeThrottleTrade
    Dim sBroker As String
    Dim sAccount As String
    Dim oSymbol As tSymbol
    Dim nPeriodicity As enuPeriodicity
    Dim nCompression As Short
    Dim sThrottleID As String
    Dim nQuantity As Integer
    Dim dLastPrice As Double
    Dim bLong As Boolean
    Dim dChokeStop As Double
    Dim dChokeUpdate As Date
    Dim dFundsNeeded As Double
    Dim dMargin As Double
    Dim bTrade As Boolean
    Dim sTradePlan As String
    Dim bOption As Boolean
End Structure

<Guid("2C214FCC-5EEB-4EA3-9769-3BD73C90061B")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeTradeCommissions
    ''' <summary>
    ''' A new record has 0 here, which is enuCalculationMethodNet, so slippage and commissions
    ''' default to the Net method.
    ''' </summary>
    Dim nCalculationMethod As enuCalculationMethod
    Dim fSlippage As Single
    Dim fEntryCommission As Single
    Dim fExitCommission As Single
End Structure

<Guid("A8A97E9C-F173-4F00-A5BD-2B2031115F98")> _
<StructLayout(LayoutKind.Sequential)> _
Public Structure TypeUserScale
    Dim tDevScale As tScale
    Dim tUserScale As tScale
    Dim bUsed As Boolean
    Dim bLogScale As Boolean
    Dim nChartZone As enuPCDChartZone
    Dim bUseThisScale As Boolean
End Structure

''' <summary>
''' Describes a trade in four Integer groups: signal entry, signal exit, entry and exit, each with
''' TBO, index and mask fields. The signal-entry group puts its mask before its index, while the
''' signal-exit group puts its index before its mask. With sequential layout that order is the
''' binary layout, so the fields must not be reordered. The two Booleans are 2-byte VARIANT_BOOLs.
''' </summary>
<Guid("0D3D9CF6-F2AD-4FA1-B6AD-A4579FAD294F")> _
<StructLayout(LayoutKind.Sequential)> _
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
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAsAttribute(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure

''' <summary>
''' Through this contract callers query the profile mode and its minimum periodicity, walk the
''' analysed periodicity and compression pairs, edit symbols and groups, and load or save settings.
''' </summary>
<Guid("07967BD4-42FC-4223-9748-66188A736013")> _
Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
    ''' <summary>
    ''' tSettings is ByRef, so the implementation writes into the caller's structure, including its
    ''' array and object references. The Boolean result is separate from that output.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' NumPCS gives a count, and PCByIndex returns one periodicity and compression pair with its
    ''' two analysis flags through ByRef parameters. Callers loop over indexes within that count and
    ''' read the outputs.
    ''' </summary>
    ReadOnly Property NumPCS() As Integer
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    ''' <summary>
    ''' Returns a Boolean and passes back the base symbol, name, country, exchange, group and symbol
    ''' type through ByRef parameters.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' Fills both arrays by reference as a pair and returns an Integer.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Sub CheckSymbolsDataSource(ByVal sService As String)
    Sub ReInitialize()
    ''' <summary>
    ''' Besides the Boolean result, reports through ByRef flags whether a group was added and
    ''' whether the symbol already existed. AddSymbol, RemoveSymbol and RemoveGroup each take a
    ''' bUpdateWorld flag, separate from the UpdateWorld method.
    ''' </summary>
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Integer, ByVal sName As String, ByVal sBaseSymbol As String, ByVal sGroup As String, ByVal nTradeSession As Integer, ByVal sDataSource As String, ByVal sDataPath As String, ByRef bGroupAdded As Boolean, ByRef bSymbolAlreadyExists As Boolean, ByVal bUpdateWorld As Boolean) As Boolean
    Sub RemoveGroup(ByVal sGroup As String, ByVal bUpdateWorld As Boolean)
    Sub RemoveSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As Integer, ByVal sGroup As String, ByVal bUpdateWorld As Boolean)
    Function IsGroupSelected() As Boolean
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    ''' <summary>
    ''' Each of these Get methods fills a tSymbol array passed ByRef and returns an Integer.
    ''' </summary>
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function GetAllGroups(ByRef atGroups() As tSymbol) As Integer
    Function GetMainFocusListGroups(ByRef atGroups() As tSymbol) As Integer
    Function GetSecondFocusListGroups(ByRef atGroups() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()
    ''' <summary>
    ''' These five properties share their names, minus the type prefixes, with the forming-bar
    ''' fields of TypeAnalyzeSettings.
    ''' </summary>
    Property AnalyzeFormingBars() As Boolean
    Property AnalyzePriorBarCompletion() As Boolean
    Property SecondsPriorBarCompletion() As Integer
    Property FormingBarsIntradayFrequency() As Integer
    Property FormingBarsEODFrequency() As Integer
    Sub SetPosition(ByVal sSymbol As String, ByVal nValue As Integer)
    ''' <summary>
    ''' Spelt SetindIcatorValue. Visual Basic names are case-insensitive, so callers may write it in
    ''' any case.
    ''' </summary>
    Sub SetindIcatorValue(ByVal sSymbol As String, ByVal sIndicator As String, ByVal fValue As Single)
    Property LongSignalColor() As Integer
    Property ShortSignalColor() As Integer
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean
    ''' <summary>
    ''' Takes the same periodicity and compression pair as PCAnalyzed and ResetDataLoadStatistics,
    ''' and returns a Date.
    ''' </summary>
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

End Interface
