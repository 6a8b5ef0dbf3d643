''' <summary>
''' Bits a strategy's voted signal array carries beside the enuSignals values: the order type of the
''' bar (entry, liquidation, cover) and how the trade plan executed it. sbLongSignal and
''' sbShortSignal are the raw enuSignals long and short values; the other bits lie above the
''' enuSignals bits (bit 16 upward) so both combine with Or.
''' </summary>
<Flags()> _
Public Enum eSignalBits
    sbNone = 0
    sbLongSignal = enuSignals.enuSignalsLong
    sbShortSignal = enuSignals.enuSignalsShort

    ' Order type of the bar
    sbLongEntry = &H10000
    sbLongLiquidation = &H20000
    sbShortEntry = &H40000
    sbShortCover = &H80000
    sbOrderTypeMask = &HF0000

    ' Execution of the trade plan
    sbStratEntry = &H100000
    sbStratExit = &H200000
    sbNotExecuted = &H400000
    sbPartialExecution = &H800000
    sbLongExecutionError = &H1000000
    sbShortExecutionError = &H2000000
    sbTradePlanCompleted = &H4000000
    sbExecutionMultiplier = &H8000000
    sbDirectionMoneymaker = &H40000000
End Enum

''' <summary>
''' How an order's entry was executed (COrderStrategy.nEntryExecution).
''' </summary>
Public Enum enuOrderExecution
    NotExecuted = 0
    ExecutedAtMarket = 1
End Enum

''' <summary>
''' Flags added to COrderStrategy.nEntryExecution when a limit entry was not filled.
''' </summary>
<Flags()> _
Public Enum enuOrderExecutionBits
    EXEC_LimitFailedBid = &H100
    EXEC_LimitFailedAsk = &H200
End Enum

''' <summary>
''' TSTATS.sig values below the signal numbers (2, 3, 4...): no signal, or no data to count.
''' </summary>
Public Enum enuTSTATS_Signal
    NONE = 0
    NO_DATA = 1
End Enum

''' <summary>
''' The direction a voting advisor shows: the sign of the new order's signal (OSUtility enuSigSign), as the strategy manager hands it.
''' </summary>
Public Enum enuAdvisorTypes
    ADVISOR_TYPE_BULLISH = 1
    ADVISOR_TYPE_BEARISH = -1
End Enum

''' <summary>
''' The kind of moving average a calculation parameter asks for.
''' </summary>
Public Enum enuMovingAvgType
    simple = 0
    exponential = 1
End Enum
