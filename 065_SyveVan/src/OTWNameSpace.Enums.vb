' Named integer codes for chart, trade, strategy, scan, import and export state, with no logic of
' their own. A member written without a value takes the previous member's value plus one, or zero
' when it comes first, so inserting a member mid-list renumbers the unnumbered ones after it.
Option Explicit On 

Public Enum enuCommissionsStyle
    enuNone = 0
    enuPercentage = 1
End Enum

Public Enum enuUPHGraphState
    enuUnknown = 0
    enuDirty = 1
    enuUnchanged = 2
End Enum

Public Enum enuMoneyZoneMode
    enuMoneyZoneModeUnknown = 0
    enuMoneyZoneModeOneRR = 1
    enuMoneyZoneModeCustom = 2
    enuMoneyZoneInit1RR = 3
    enuMoneyZoneInitCustom = 4
End Enum

Public Enum enuGraphSignalType
    enuGraphOther = 0
    enuGraphSignalEntry = 1
    enuGraphSignalRR = 2
    enuGraphSignalStudy = 3
End Enum

Public Enum enuPCDChartStyle
    enuPCDChartStyleUnknown = 0
    enuPCDChartStyleCandles = 1
    enuPCDChartStyleTickchart = 2
End Enum

Public Enum enuAccountingTimeFrameMode
    enuPL = 0
    enuAllData = 1
End Enum

''' <summary>
''' BOTH is 3, the sum of LIVE (1) and SIMULATION (2), so the two single modes are distinct bits and
''' BOTH has both set.
''' </summary>
Public Enum enuTWSAccountsMode
    enuTWSMode_UNDEFINED = 0
    enuTWSMode_LIVE = 1
    enuTWSMode_SIMULATION = 2
    enuTWSMode_BOTH = 3
End Enum

'// Trade Edit State enum
Public Enum enuGNMTradeEditState
    enuStateNone = 0
    enuStateCanSave = 1
    enuStateCanSubmit = 2
    enuStateIsSubmitted = 3
    enuStateIsFilled = 4
    enuStateIsCancelled = 5
    enuStateIsTerminated = 6
End Enum

Public Enum STATUS_CHANGED_SCOPE
    MAP = 0
    LIST = 1
    SYMBOL = 2

End Enum

''' <summary>
''' Numbering starts at 1, so the default value 0 of an unset field of this type matches no member.
''' </summary>
Public Enum enuChartProviderId
    enuCP_TWS = 1
    enuCP_CQG2K = 2
End Enum

''' <summary>
''' Both members are unnumbered, so scanByFL is 0 and scanByPattern is 1.
''' </summary>
Public Enum enuFLOperationMode
    scanByFL
    scanByPattern
End Enum

Public Enum enuChartProgress
    Deactivate = 0
    SymbolChanged = 1
    Updated = 2
    DataBlockAdded = 3
    BuyExecuted = 4
    SellExecuted = 5
    OrderCancelled = 6
    OrderAlreadyTriggered = 7
    ' New progress values

    TradeCanceled
    ''' <summary>
    ''' TradeCanceled, written without a value, follows OrderAlreadyTriggered as 8; counting on,
    ''' TEntryInit is 9 and MoneyZoneCancel is 17.
    ''' </summary>
    TEntryInit
    TEntryQuantityChanged
    TEntryPriceChanged
    TEntryStopChanged
    TradeSubmitted
    TradeCompleted
    TradeClosed  'Trade canceled - Cancelled, Filled, Terminated
    MoneyZoneSave
    MoneyZoneCancel


    SpreadChanged = 11
    SpreadSubmitted = 12
    SpreadCancelled = 13
    SpreadNewTrade = 14
    SpreadReset = 15

    CancelSpread = 16
    CancelAllSpread = 17
End Enum

Public Enum enuTimeAggregation
    enuDaily = 0
    enuWeekly = 1
    enuMonthly = 2
End Enum

''' <summary>
''' Values 1, 2 and 4 are distinct bits, so several properties can be held in one Integer and tested
''' with And.
''' </summary>
Public Enum enuColumnProperty
    enuHidden = 1
    enuDisabled = 2
    enuColumnWidth = 4
End Enum

Public Enum enuGroupField
    enuGroupFieldGroupKey = 1
    enuGroupFieldSymbol = 2
    enuGroupFieldSymbolKeyLocal = 3
End Enum

Public Enum enuGroupType
    enuWatchGroupList = 0
End Enum

''' <summary>
''' Only the first member is numbered, so FileNotExists is 2, FileCorrupted is 3 and
''' EncryptedVbaProject is 4.
''' </summary>
Public Enum enuImportStatusCode
    FileSucessfull = 1
    FileNotExists
    FileCorrupted
    EncryptedVbaProject
End Enum

''' <summary>
''' Counting on from enuTextFiles, enuExcellSheet is 2 and enuAccessDB is 3.
''' </summary>
Public Enum enuExportFileType
    enuTextFiles = 1
    enuExcellSheet
    enuAccessDB
End Enum

''' <summary>
''' The place is signed relative to the target item: -1 before it, 0 onto it, 1 after it.
''' </summary>
Public Enum enuDropItemsPlace
    enuDropBeforeItem = -1
    enuDropToItem = 0
    enuDropAfterItem = 1
End Enum

Public Enum enuPositionOpenedBy
    enuPositionOpenedByStrategy = 0         'Position opened after a strategy signal
    enuPositionOpenedByAllocation = 1       'Position opened by allocation mechanism
End Enum

'defines the frequency should be applied
Public Enum enuRunStrategy_ExecutionFrequency
    enuExecuteManualTrading = 1 'manual select symbols
    enuWaitingForClose = 2 'update each bar
End Enum

Public Enum enuStrategyContext
    enuStrategyContextFL = 0 'runs on list of symbols
    enuStrategyContextSymbol = 1 ' runs on a symbol (active symbol)
End Enum

Public Enum enuFLSelectAllOptions
    enuOptionNoSelection = 1
    enuOptionSelectNotBlocked = 2
    enuOptionSelectAll = 3
    enuOptionSelectActiveSymbol = 4
    enuOptionSelectAllSymbols = 5
End Enum

''' <summary>
''' No member is numbered, so the events run from enuLButtonDown at 0 to enuMouseOut at 5.
''' </summary>
Public Enum enuMouseEvent
    enuLButtonDown
    enuLButtonUp
    enuLButtonDblClick
    enuMouseMove
    enuMouseOver
    enuMouseOut

End Enum

Public Enum enuPatternGridMode
    enuGridModeAdd = 0
    enuGridModeDelete = 1
End Enum

Public Enum enuAIScanSelPar
    enuAISelParAlgo = 1 'selected algo
    enuAISelParLabel = 2 'selected label
    enuAISelParLabelInst = 3  'selected label line from labels editor
    enuAISelParScan = 4  'specific scan run instance in AIInstaces object
    enuAISelParRanks = 5 ' selected ranking name
    enuAISelParRun = 6 ' run selected item
    enuAISelParSetProfileTimeframe = 7 ' run selected item
End Enum

''' <summary>
''' Every mode is negative. The Validate modes repeat the seven Train variants in the same order, so
''' each Validate value is its Train counterpart minus 7: enuAITrain_FT is -4 and enuAIValidate_FT
''' is -11.
''' </summary>
Public Enum enuAIRunScanMode
    enuAIRunScan = -1
    enuAITrain_NewTraining = -2
    enuAITrain_NewTrainingLooped = -3
    enuAITrain_FT = -4
    enuAITrain_ResumeTraining = -5
    enuAITrain_ResumeTrainingOptimized = -6
    enuAITrain_RefineByRank = -7
    enuAITrain_RefineByRankN = -8
    enuAIValidate_NewTraining = -9
    enuAIValidate_NewTrainingLooped = -10
    enuAIValidate_FT = -11
    enuAIValidate_ResumeTraining = -12
    enuAIValidate_ResumeTrainingOptimized = -13
    enuAIValidate_RefineByRank = -14
    enuAIValidate_RefineByRankN = -15
End Enum

Public Enum enuchartStudy_DataProvider

    enuDataProvider_Not_defined = 0
    enuDataProvider_TWS = 1
    enuDataProvider_CqG1K = 2
    enuDataProvider_CqG2K = 3
    enuDataProvider_Modeling_Snapshot = 4
    enuDataProvider_DB_Snapshot = 5
End Enum
