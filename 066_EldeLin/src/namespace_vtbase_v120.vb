Option Strict On
Option Explicit On


Imports FC.DataUtilities

''' <summary>
''' The Guid attribute fixes the COM identity of this type, so changing it changes what COM
''' clients see. The record is a fixed 36 bytes: nine 4-byte fields.
''' </summary>
<Runtime.InteropServices.Guid("905ACD67-B71C-4FD9-87BB-585F18D2DCC1")> _
Public Structure TypeHotStrategyFinderStats
    Dim fPPTNT As Single
    Dim nNT As Integer
    Dim nNL As Integer
    Dim nNS As Integer
    Dim fHR As Single
    Dim fAPR As Single
    Dim fPPT As Single
    Dim fPPercent As Single
    Dim fSortVal As Single

    ''' <summary>
    ''' The write order here is the stream layout. FromBinary must read the same fields in the
    ''' same order, and adding a field changes the layout of every container that embeds this
    ''' record.
    ''' </summary>
    Public Sub ToBinary(oBin As IO.BinaryWriter)
        oBin.Write(fPPTNT)
        oBin.Write(nNT)
        oBin.Write(nNL)
        oBin.Write(nNS)
        oBin.Write(fHR)
        oBin.Write(fAPR)
        oBin.Write(fPPT)
        oBin.Write(fPPercent)
        oBin.Write(fSortVal)
    End Sub

    Public Sub FromBinary(oBin As IO.BinaryReader)
        fPPTNT = oBin.ReadSingle()
        nNT = oBin.ReadInt32()
        nNL = oBin.ReadInt32()
        nNS = oBin.ReadInt32()
        fHR = oBin.ReadSingle()
        fAPR = oBin.ReadSingle()
        fPPT = oBin.ReadSingle()
        fPPercent = oBin.ReadSingle()
        fSortVal = oBin.ReadSingle()
    End Sub


End Structure

<Runtime.InteropServices.Guid("A35DB963-BA81-4C19-934C-54EAC141AB40")> _
Public Structure TypeHotStrategyFinderBin
    Dim dDateBegin As Date
    Dim dDateEnd As Date
    Public Sub ToBinary(oBin As IO.BinaryWriter)
        ' A Date is stored as an OLE Automation double. An unset Date (MinValue) is written as
        ' 0 and reads back as the OLE base date, not MinValue, and precision below a
        ' millisecond is lost.
        oBin.Write(dDateBegin.ToOADate)
        oBin.Write(dDateEnd.ToOADate)
    End Sub
    Public Sub FromBinary(oBin As IO.BinaryReader)
        dDateBegin = Date.FromOADate(oBin.ReadDouble)
        dDateEnd = Date.FromOADate(oBin.ReadDouble)
    End Sub
End Structure

<Runtime.InteropServices.Guid("BEDE8775-571B-42FC-9203-C7B2C1AE08AF")> _
Public Structure TypeHotStrategyFinderResults
    Dim sStrategy As String
    Dim nRank As Integer
    Dim tCumulativeStats As TypeHotStrategyFinderStats
    Dim atBinStats() As TypeHotStrategyFinderStats
    Dim afBinStatValues() As Single

    ''' <summary>
    ''' Layout: strategy string, rank, 36-byte cumulative stats, count plus 36 bytes per bin
    ''' stat, then count plus 4 bytes per value. With 3 bin stats and 3 values, that is the
    ''' string plus 168 bytes.
    ''' </summary>
    Public Sub ToBinary(oBin As IO.BinaryWriter)
        Dim nIt As Integer
        ' sStrategy must not be Nothing, because BinaryWriter.Write(String) throws on Nothing.
        ' The string is stored with a length prefix.
        oBin.Write(sStrategy)
        oBin.Write(nRank)
        tCumulativeStats.ToBinary(oBin)
        If Not atBinStats Is Nothing Then
            oBin.Write(atBinStats.Length)
            For nIt = 0 To atBinStats.Length - 1
                atBinStats(nIt).ToBinary(oBin)
            Next nIt
        Else
            oBin.Write(0)
        End If
        If Not afBinStatValues Is Nothing Then
            oBin.Write(afBinStatValues.Length)
            For nIt = 0 To afBinStatValues.Length - 1
                oBin.Write(afBinStatValues(nIt))
            Next nIt
        Else
            oBin.Write(0)
        End If
    End Sub

    Public Sub FromBinary(oBin As IO.BinaryReader)
        Dim nIt As Integer
        Dim nCnt As Integer
        sStrategy = oBin.ReadString()
        nRank = oBin.ReadInt32()
        tCumulativeStats.FromBinary(oBin)
        nCnt = oBin.ReadInt32()
        ' A count of zero leaves the array untouched. On a fresh value it stays Nothing, but
        ' on a reused value it keeps its old contents. An empty array that was written
        ' therefore reads back as Nothing.
        If nCnt > 0 Then
            ReDim atBinStats(nCnt - 1)
            For nIt = 0 To nCnt - 1
                ' An array element is a variable, so FromBinary fills the stored structure in
                ' place rather than a copy.
                atBinStats(nIt).FromBinary(oBin)
            Next nIt
        End If
        nCnt = oBin.ReadInt32()
        If nCnt > 0 Then
            ReDim afBinStatValues(nCnt - 1)
            For nIt = 0 To nCnt - 1
                afBinStatValues(nIt) = oBin.ReadSingle()
            Next nIt
        End If
    End Sub
End Structure

<Runtime.InteropServices.Guid("3C214477-F0AA-4429-80EB-CBD4E14FD1FD")> _
Public Structure TypeHotStrategyFinderRunResults
    Dim adDate() As Date
    Dim dBTStartDate As Date
    Dim dBTEndDate As Date
    Dim dFTStartDate As Date
    Dim dFTEndDate As Date
    Dim atBins() As TypeHotStrategyFinderBin
    Dim afBinMaxValues() As Single
    Dim afBinMinValues() As Single
    Dim atResults() As TypeHotStrategyFinderResults
    ''' <summary>
    ''' MarshalAs affects interop marshalling only. BinaryWriter writes each Boolean as one byte
    ''' regardless of this attribute.
    ''' </summary>
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Bool)> _
    Dim abPlot() As Boolean

    ''' <summary>
    ''' Section order is fixed: the date list, the four window dates, bins, max values, min
    ''' values, results, then plot flags. FromBinary reads them back in exactly this order.
    ''' </summary>
    Public Sub ToBinary(oBin As IO.BinaryWriter)
        Dim nIt As Integer
        If Not adDate Is Nothing Then
            oBin.Write(adDate.Length)
            For nIt = 0 To adDate.Length - 1
                oBin.Write(adDate(nIt).ToOADate)
            Next
        Else
            oBin.Write(0)
        End If

        oBin.Write(dBTStartDate.ToOADate)
        oBin.Write(dBTEndDate.ToOADate)
        oBin.Write(dFTStartDate.ToOADate)
        oBin.Write(dFTEndDate.ToOADate)
        If Not atBins Is Nothing Then
            oBin.Write(atBins.Length)
            For nIt = 0 To atBins.Length - 1
                atBins(nIt).ToBinary(oBin)
            Next
        Else
            oBin.Write(0)
        End If

        ' The max and min counts are written independently. Nothing here ties them to each
        ' other or to the number of bins.
        If Not afBinMaxValues Is Nothing Then
            oBin.Write(afBinMaxValues.Length)
            For nIt = 0 To afBinMaxValues.Length - 1
                oBin.Write(afBinMaxValues(nIt))
            Next
        Else
            oBin.Write(0)
        End If

        If Not afBinMinValues Is Nothing Then
            oBin.Write(afBinMinValues.Length)
            For nIt = 0 To afBinMinValues.Length - 1
                oBin.Write(afBinMinValues(nIt))
            Next
        Else
            oBin.Write(0)
        End If

        If Not atResults Is Nothing Then
            oBin.Write(atResults.Length)
            For nIt = 0 To atResults.Length - 1
                atResults(nIt).ToBinary(oBin)
            Next
        Else
            oBin.Write(0)
        End If

        If Not abPlot Is Nothing Then
            oBin.Write(abPlot.Length)
            For nIt = 0 To abPlot.Length - 1
                oBin.Write(abPlot(nIt))
            Next
        Else
            oBin.Write(0)
        End If
    End Sub

    Public Sub FromBinary(oBin As IO.BinaryReader)
        Dim nCnt As Integer
        Dim nIt As Integer, nItt As Integer, nItr As Integer, nIts As Integer
        Dim nItu As Integer, nCtw As Integer
        nCnt = oBin.ReadInt32()
        If nCnt > 0 Then
            ReDim adDate(nCnt - 1)
            For nIt = 0 To nCnt - 1
                adDate(nIt) = Date.FromOADate(oBin.ReadDouble())
            Next
        End If

        dBTStartDate = Date.FromOADate(oBin.ReadDouble())
        dBTEndDate = Date.FromOADate(oBin.ReadDouble())
        dFTStartDate = Date.FromOADate(oBin.ReadDouble())
        dFTEndDate = Date.FromOADate(oBin.ReadDouble())

        nCnt = oBin.ReadInt32()
        If nCnt > 0 Then
            ReDim atBins(nCnt - 1)
            For nItt = 0 To nCnt - 1
                atBins(nItt).FromBinary(oBin)
            Next
        End If

        nCtw = oBin.ReadInt32()
        If nCtw > 0 Then
            ReDim afBinMaxValues(nCtw - 1)
            For nItr = 0 To nCtw - 1
                afBinMaxValues(nItr) = oBin.ReadSingle()
            Next
        End If

        nCtw = oBin.ReadInt32()
        If nCtw > 0 Then
            ReDim afBinMinValues(nCtw - 1)
            For nItr = 0 To nCtw - 1
                afBinMinValues(nItr) = oBin.ReadSingle()
            Next
        End If


        nCtw = oBin.ReadInt32()
        If nCtw > 0 Then
            ReDim atResults(nCtw - 1)
            For nIts = 0 To nCtw - 1
                atResults(nIts).FromBinary(oBin)
            Next
        End If

        nCtw = oBin.ReadInt32()
        If nCtw > 0 Then
            ReDim abPlot(nCtw - 1)
            For nItu = 0 To nCtw - 1
                abPlot(nItu) = oBin.ReadBoolean()
            Next
        End If
    End Sub
End Structure

<Runtime.InteropServices.Guid("3D9AE6B0-827F-497C-A055-39528DA86982")> _
Public Structure TypeSimulationParams
    Dim nNumParams As Integer       ' number of parameters in the series
    Dim asNames() As String
    Dim afValues() As Single     ' values of the parameters, returned by SST()
    Dim asValues() As String
    Dim abStringType() As Boolean

    Public Sub CopyFrom(tFromParams As TypeSimulationParams)
        ' A source array that is Nothing leaves this instance's matching array unchanged, so
        ' CopyFrom does not clear old data. Non-Nothing arrays are copied into new arrays, so
        ' later edits to one value do not affect the other.
        If tFromParams.asNames IsNot Nothing Then
            ReDim asNames(tFromParams.asNames.Length - 1)
            Array.Copy(tFromParams.asNames, asNames, tFromParams.asNames.Length)
        End If
        If tFromParams.abStringType IsNot Nothing Then
            ReDim abStringType(tFromParams.abStringType.Length - 1)
            Array.Copy(tFromParams.abStringType, abStringType, tFromParams.abStringType.Length)
        End If
        If tFromParams.afValues IsNot Nothing Then
            ReDim afValues(tFromParams.afValues.Length - 1)
            Array.Copy(tFromParams.afValues, afValues, tFromParams.afValues.Length)
        End If
        If tFromParams.asValues IsNot Nothing Then
            ReDim asValues(tFromParams.asValues.Length - 1)
            Array.Copy(tFromParams.asValues, asValues, tFromParams.asValues.Length)
        End If
        ' nNumParams is copied as-is and is not checked against the array lengths. ToBinary
        ' relies on the arrays being at least this long.
        nNumParams = tFromParams.nNumParams
    End Sub

    Public Sub ToBinary(oWriter As IO.BinaryWriter)
        oWriter.Write(nNumParams)
        Dim nIt As Integer
        ' nNumParams drives the loop. asNames and abStringType must each hold at least that
        ' many items, along with whichever value array each flag selects. Every name must be
        ' non-Nothing, because BinaryWriter.Write(String) throws on Nothing.
        For nIt = 0 To nNumParams - 1
            oWriter.Write(asNames(nIt))
            oWriter.Write(abStringType(nIt))
            ' Only one value is written per parameter. The flag is written before the value so
            ' the reader knows whether a string or a 4-byte Single follows. A parameter costs
            ' its name, 1 flag byte, and then either a string or 4 bytes.
            If (abStringType(nIt)) Then
                oWriter.Write(asValues(nIt))
            Else
                oWriter.Write(afValues(nIt))
            End If
        Next nIt
    End Sub

    Public Sub FromBinary(oReader As IO.BinaryReader)
        nNumParams = oReader.ReadInt32
        ' All four arrays are sized to nNumParams. For each parameter, the slot not chosen by
        ' abStringType stays Nothing or 0. A count of zero gives empty arrays.
        ReDim asNames(nNumParams - 1)
        ReDim abStringType(nNumParams - 1)
        ReDim afValues(nNumParams - 1)
        ReDim asValues(nNumParams - 1)
        Dim nIt As Integer
        For nIt = 0 To nNumParams - 1
            asNames(nIt) = oReader.ReadString()
            abStringType(nIt) = oReader.ReadBoolean
            If (abStringType(nIt)) Then
                asValues(nIt) = oReader.ReadString()
            Else
                afValues(nIt) = oReader.ReadSingle()
            End If
        Next nIt
    End Sub

End Structure

Public Structure tTEMPLINEARRAY

    Dim nMax As Integer
    Dim nIdx As Integer
    Dim atStack() As tTrendLine

    Public Sub New(nMax As Integer)
        Me.nMax = nMax
        Me.nIdx = 0
        ' nMax must be 0 or more, and 0 gives an empty stack. A value created without this
        ' constructor has atStack = Nothing.
        ReDim atStack(nMax - 1)
    End Sub

    Public Sub Destroy()
        nMax = 0            ' Maximum number of items on the stack
        nIdx = 0            ' The stack pointer
        ' ReDim to -1 leaves a zero-length array, not Nothing. A check for Nothing will not
        ' treat a destroyed stack as unset.
        ReDim atStack(-1)   ' The stack
    End Sub

End Structure


Public Structure tHULL
    Dim nSize As Integer
    Dim nSP As Integer
    Dim anStack() As Integer
    Dim nAllocation As Integer

    Public Sub New(nStackSize As Integer)
        ' nStackSize must be 0 or more. A default tHULL value has anStack = Nothing, while
        ' Destroy leaves it as an empty array.
        ReDim anStack(nStackSize - 1)
        nSP = 0
        nSize = nStackSize
        nAllocation = 0
    End Sub

    Public Sub Destroy()
        ReDim anStack(-1)
        nSP = 0
        nSize = 0
        nAllocation = 0
    End Sub
End Structure

<Runtime.InteropServices.Guid("64612401-ADC1-4B4E-9E26-DE1E90981506")> _
Public Class CEquityParameters
    Public nTestPeriod As enuSimulationPeriod
    Public dBTStartDate As Date
    Public dBTEndDate As Date
    Public dFTEndDate As Date
    Public dStartDate As Date
    Public dEndDate As Date             ' Simulation run to this date
    Public nWarmupNumBars As Integer    ' The number of bars to setup logic...
    Public nTradeSource As enuSymbolSource
    Public sAccount As String
    Public sList As String
    Public sSymbol As String
    Public sProfile As String
    Public sStrategy As String          'The strategy being tested (in XOs we currently always test single strategy portfolios; one XO handles one tradeable)...
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public nBasePeriodicity As enuPeriodicity
    Public nBaseCompression As Short
    Public bWorstDrawdown As Boolean
    Public fWorstDrawdown As Single
    Public bWorstTrade As Boolean
    Public fWorstTrade As Single
    Public bProfitFactor As Boolean
    Public fProfitFactor As Single
    Public bReturnDrawdownRatio As Boolean
    Public fReturnDrawdownRatio As Single
    Public nOptimizationGoal As enuOptimizationGoal
    Public bSetOptimizedValuesAsDefaults As Boolean
    Public dblStartingBalance As Double
    Public nLeverageMode As enuLeverageMode
    Public fLeverage As Single
    Public nAllocationMode As enuAllocationMode
    Public bMinPercent As Boolean
    Public fMinPercent As Single
    Public bMaxPercent As Boolean
    Public fMaxPercent As Single
    Public bMinShares As Boolean
    Public nMinShares As Integer
    Public bMaxShares As Boolean
    Public nMaxShares As Integer
    Public bMinAmount As Boolean
    Public dblMinAmount As Double
    Public bMaxAmount As Boolean
    Public dblMaxAmount As Double
    Public bTradeinIncrementsOf As Boolean
    Public nTradeinIncrementsOf As Integer
    Public bAdvisorFilter As Boolean
    Public fAdvisorFilter As Single
    Public bReuseIntradayMoney As Boolean
    Public atSortOrder() As typePortSimCompareField
    Public oCommissions As ICommissions
    Public tProfileAnalyzeSettings As TypeAnalyzeSettings
    Public oTestBoundaryTP As INSTradePeriodPC  'the session template start and end date. 
    Public oDefaultTP As INSTradePeriodPC
    Public bIntradayRun As Boolean

End Class

<System.Runtime.InteropServices.Guid("81BE0DDB-B4B6-45F2-8C53-5554B3A4E9EF")> _
Public Class CEquityOrder

    Public nTradeID As Integer                  ' unique trade id - for matching.

    Public sSymbol As String                    ' The symbol
    Public sBaseSymbol As String                ' The underlying symbol
    Public sCountry As String                   ' The country where the symbol was traded (passed to the strategy for potential rule-set switching)
    Public sExchange As String                  ' The exchange where the symbol was traded (passed to the strategy for potential rule-set switching)
    Public nSymbolType As enuSymbolType         ' The type of symbol (Stock, future, option...)
    Public nBaseSymbolType As enuSymbolType     ' The type of underlying symbol (Stock, future, option...) - typically equity for options
    Public oTradeOnSymbolX As CSymbolX          ' for symbol for ext (ie continuous on root) for trading
    Public nLegID As Integer                    ' used in determining what leg this is on a spread symbol (returned by symbol contract fn)
    Public sStrategy As String                  '  The strategy that generated this signal
    Public nTradeplanOrderIndex As Integer      '  Index into the equity de's trade plan that the signal was copied from
    Public nADV As Integer                      ' Average daily volume -- copied into the signal from the CEquityDetails...
    Public tBTStats As TSTATS                   ' The backtest statistics for this strategy symbol combination - copied into the signal from the CEquityDetails...
    Public dPriceFactor As Double               ' The price factor: this is the amount you should multiply the price difference transaction by to get the total return
    Public dMargin As Double                ' Added to support futures (& margined securities [if we start allowing bp to be allocated to these]).
    Public dDate As Date                        ' The date of the transaction - again, copied into the signal... could be used in porfolio optimization...
    Public dSigDate As Date                     ' The date of the signal after manipulation (for t+n minute trades, this is the time that trade will execute at eod intraday price data.)
    Public dPrevDate As Date                    ' The date of the previous equity position entry or exit 
    Public dPriceDate As Date                   ' Used in on bar price/transaction date matched for backtesting so we keep the price for multiply/negative tradesymbolid
    Public bLong As Boolean                     ' Whether the signal is long or short
    Public bNewPosition As Boolean              ' Whether to open a new position in the equity 

    Public bExit As Boolean                     ' Whether the position will be exitted (if false - no signal today)
    Public sCondition As String                 ' conditions for trading. 
    Public nOrderType As IOrder.enuOrderType    ' The type of order (market, limit...) going to be placed for the position... 

    Public fQuantity As Single                  ' Fractional shares would be certainly interesting... 
    Public fCommissions As Single               ' The unit cost to trade the symbol... 

    Public fCurrentPrice As Single              ' #2#The current price of the "trading symbol" - call this Current... so we don't confuse "traded underlyer" and "underlyer"
    Public fUnderlyerPrice As Single            ' #1#
    Public fMarginPrice As Single
    Public fCurrentExchangeRate As Single

    ' for computing the PV of an entry:
    Public fPreviousPrice As Single     ' Should be multiplied by the number of shares to get the value of a current position... 
    Public fPreviousExchangeRate As Single

    Public fInvestment As Single   ' the amount of money needed to be injested into the strategy portfolio to initiate the 
    ' signal (should be positive always)... In futures accts, this may only be the margin requirement $ (in an option strategy it could be
    ' the premium required to short a call (less the product of the S-K, and a multiplier). In options, one should be carefull to determine the 
    ' amount thats needed to short that option (well what about options on futures?)...
    Public bCash As Boolean             ' Whether to apply the investment... This should be a gross parameter coming in... strategies should be able to use it if the want...
    Public nUniqueStepID As Integer         '  Starting with 1, iterate up to determine the various groups of signals that need to executed simultaneously
    Public fRankValue As Single               '  A value in [0..1] used for ranking/ordering signals... Used when aggregating the signals into strategy portfolios
    Public sVotedStrategy As String 'if (sStrategy = "<Vote>") this holds the strategy name that made this trade
    Public bPendingSignal As Boolean '... fDaysInSignalFound >= CEquityDetails.fNDayValidity

    Public bPriceNotFound As Boolean        ' Whether the fCurrentPrice was found...
    Public bUsedForProtection As Boolean
    Public fQuantityForProtection As Single

    Public dProfit As Double
    Public colMarketStates As HashSet(Of String)

    ''' <summary>
    ''' The set is created here, so a newly constructed order always starts with an empty
    ''' colMarketStates.
    ''' </summary>
    Public Sub New()
        colMarketStates = New HashSet(Of String)
    End Sub


    ''' <summary>
    ''' There are four outcomes: bLong selects Long or Short, and bPendingSignal adds "Forming"
    ''' in front.
    ''' </summary>
    Public ReadOnly Property SignalDesc() As String
        Get
            If bLong = False Then
                If bPendingSignal = False Then
                    Return "Short"
                Else
                    Return "Forming Short"
                End If
            Else
                If bPendingSignal = False Then
                    Return "Long"
                Else
                    Return "Forming Long"
                End If
            End If
        End Get
    End Property
End Class

<System.Runtime.InteropServices.Guid("A74DC04B-5C21-4B2B-847D-5246B743FDA9")> _
Public Class CEquityRunDetails
    Public dCurrentDate As Date                     ' Current run bar date
    Public dPreviousDate As Date                    ' Previous run bar date
    Public dNextDate As Date                        '  The next run bar date (consistent with the simulation run)
    Public dMargin As Double                ' Added to support futures (& margined securities [if we start allowing bp to be allocated to these]).

    Public dCurrentCash As Double
    Public dCurrentInvested As Double
    Public dCurrentEquity As Double
    Public dCurrentBP As Double
    Public dEquityAtLastOrder As Double

    Public dABSInvested As Double           ' Stores the largest (absolute) amount of (advisor-defined) dollars invested... 
    Public dAvgProfit As Double
    Public dAvgLoss As Double
    Public dMaximumLoss As Double
    Public dOptimalF As Double
    Public dPercentInvested As Double
    Public nNumOpenPositions As Integer             ' Hotwire: we need long/short positions tracked separately because we may allow one, but not the other!
    Public nNumOpenPositionsLong As Integer         ' Number of open long ("traded symbol' positions (standard practice... multiposition)...
    Public nNumOpenPositionsShort As Integer        ' Number of open short positions...
    Public nNumPositionsOpened As Integer           ' Number of positions opened with "Existing" strategy signals during intraday [Trading (Tradeable can be both init and exit in one day)]
    Public nNumPositionsClosed As Integer           ' Number of positions closed with "Existing" strategy signals during intraday [Trading (Tradeable can be both init and exit in one day)]
    Public nNumWinners As Integer                   ' Current running total of winning positions... 
    Public nNumLosers As Integer                    ' Current running total of losing positions... 
    Public nEquityIndex As Integer      ' the index in the equity that this trade plan is applied to, used in HashSet
    Public bConstraintsMet As Boolean
    Public tOptimizedParams As TypeSimulationParams      ' For optimized portfolio simulation run only, this holds the optimized parameters
    Public oStats As CEquityStatistics

    Public nRunDetailIndex As Integer

    Public adSimDates() As Date
    ''' <summary>
    ''' Equity is kept as Single, which carries about 7 significant digits. Between 1,048,576
    ''' and 2,097,152 the step between values is 0.125, so cents are lost at that size.
    ''' </summary>
    Public afEquity() As Single
    Public afOptionHedge() As Single
    Public afPercentInvested() As Single
    Public aoEntryDetails() As CEntryDetails  '  holds the entry detail for this tradeplan array during backtest from the equity.

    ''' <summary>
    ''' SortedList keys must be unique, so each trade ID holds a single array of protection
    ''' orders. Adding an existing ID with Add throws.
    ''' </summary>
    Public colProtectionTradesByTradeId As New SortedList(Of Integer, CEquityOrder())
    Public fLastProtectionLevel As Single
    Public fLastProtectionSymbolPrice As Single
    Public dLastCheckedProtection As Date
    Public dLastProtectionExposure As Double
    Public bProtectionLevelViolated As Boolean

    Public dInvestedExcludingProtection As Double
    Public bDisplayHedgeLevel As Boolean
    Public oAllocationMethodForProtection As CSimulationMethodBase

    ''' <summary>
    ''' dNextDate, nEquityIndex, nRunDetailIndex, oStats, the result arrays other than the
    ''' per-bar ones, and all protection fields are not part of the stream. FromBinary leaves
    ''' them as they were.
    ''' </summary>
    Public Sub ToBinary(oBin As IO.BinaryWriter)
        Dim nCount As Integer
        Dim nIt As Integer
        oBin.Write(dCurrentDate.ToOADate)
        oBin.Write(dPreviousDate.ToOADate)
        oBin.Write(dMargin)
        oBin.Write(dCurrentCash)
        oBin.Write(dCurrentInvested)
        oBin.Write(dCurrentEquity)
        oBin.Write(dCurrentBP)
        oBin.Write(dEquityAtLastOrder)
        oBin.Write(dABSInvested)
        oBin.Write(dAvgProfit)
        oBin.Write(dAvgLoss)
        oBin.Write(dMaximumLoss)
        oBin.Write(dOptimalF)
        oBin.Write(dPercentInvested)
        oBin.Write(nNumOpenPositions)
        oBin.Write(nNumOpenPositionsLong)
        oBin.Write(nNumOpenPositionsShort)
        oBin.Write(nNumPositionsOpened)
        oBin.Write(nNumPositionsClosed)
        oBin.Write(nNumWinners)
        oBin.Write(nNumLosers)
        oBin.Write(bConstraintsMet)
        ' nCount stays 0 when adSimDates is Nothing or empty. In that case only the count is
        ' written and the per-bar loop does not run.
        If adSimDates IsNot Nothing AndAlso adSimDates.Length > 0 Then
            nCount = adSimDates.Length
        End If
        oBin.Write(nCount)
        Dim nEntryDetailCount As Integer
        If aoEntryDetails IsNot Nothing AndAlso aoEntryDetails.Length > 0 Then
            nEntryDetailCount = aoEntryDetails.Length
            ' Don't currently write this out, too expensive.
        End If
        ' The entry-detail count is always written as zero, so FromBinary never reads
        ' CEntryDetails records from data this method produces. Any writer that puts a nonzero
        ' count here must follow the per-bar records with that many CEntryDetails records,
        ' before tOptimizedParams.
        oBin.Write(CInt(0))

        ' The loop is bounded by the length of adSimDates, so afEquity, afPercentInvested and
        ' afOptionHedge must each have at least that many items. Each bar takes 20 bytes (8 +
        ' 4 + 4 + 4) after a 149-byte header, so 250 bars add 5,000 bytes.
        For nIt = 0 To nCount - 1
            oBin.Write(adSimDates(nIt).ToOADate)
            oBin.Write(afEquity(nIt))
            oBin.Write(afPercentInvested(nIt))
            oBin.Write(afOptionHedge(nIt))
        Next nIt

        tOptimizedParams.ToBinary(oBin)
    End Sub

    Public Sub FromBinary(oBin As IO.BinaryReader)
        Dim nNumSymbolsInParams As Integer
        Dim nCount As Integer
        Dim nIt As Integer

        dCurrentDate = Date.FromOADate(oBin.ReadDouble)
        dPreviousDate = Date.FromOADate(oBin.ReadDouble)
        dMargin = oBin.ReadDouble()
        dCurrentCash = oBin.ReadDouble
        dCurrentInvested = oBin.ReadDouble
        dCurrentEquity = oBin.ReadDouble
        dCurrentBP = oBin.ReadDouble
        dEquityAtLastOrder = oBin.ReadDouble
        dABSInvested = oBin.ReadDouble
        dAvgProfit = oBin.ReadDouble
        dAvgLoss = oBin.ReadDouble
        dMaximumLoss = oBin.ReadDouble
        dOptimalF = oBin.ReadDouble
        dPercentInvested = oBin.ReadDouble
        nNumOpenPositions = oBin.ReadInt32
        nNumOpenPositionsLong = oBin.ReadInt32
        nNumOpenPositionsShort = oBin.ReadInt32
        nNumPositionsOpened = oBin.ReadInt32
        nNumPositionsClosed = oBin.ReadInt32
        nNumWinners = oBin.ReadInt32
        nNumLosers = oBin.ReadInt32
        bConstraintsMet = oBin.ReadBoolean
        nCount = oBin.ReadInt32
        ' This second count is read as the number of CEntryDetails records that come after the
        ' per-bar data. The reader trusts it, so a count that does not match the records that
        ' follow misaligns every later read, including tOptimizedParams.
        nNumSymbolsInParams = oBin.ReadInt32

        ' Unlike the other FromBinary methods in this namespace, these arrays are always
        ' reallocated. A count of zero leaves four empty arrays, not Nothing.
        ReDim adSimDates(nCount - 1)
        ReDim afEquity(nCount - 1)
        ReDim afPercentInvested(nCount - 1)
        ReDim afOptionHedge(nCount - 1)

        For nIt = 0 To nCount - 1
            adSimDates(nIt) = Date.FromOADate(oBin.ReadDouble())
            afEquity(nIt) = oBin.ReadSingle
            afPercentInvested(nIt) = oBin.ReadSingle
            afOptionHedge(nIt) = oBin.ReadSingle
        Next nIt

        ' With a zero count, ReDim to -1 gives an empty array rather than Nothing, and it
        ' replaces any entry details this instance already held.
        ReDim aoEntryDetails(nNumSymbolsInParams - 1)
        For nIt = 0 To nNumSymbolsInParams - 1
            aoEntryDetails(nIt) = New CEntryDetails
            aoEntryDetails(nIt).FromBinary(oBin)
        Next nIt

        ' tOptimizedParams is a structure held in a field, so this call fills the stored value
        ' in place. If it were exposed as a property, the call would fill a temporary copy and
        ' the data would be lost.
        tOptimizedParams.FromBinary(oBin)
    End Sub

End Class

' Literally dumping what's in the de into a class here..
<System.Runtime.InteropServices.Guid("91CEC838-892B-4C6F-98EF-493F7D9FE549")> _
Public Class CEquityStatistics
    ' Summary
    Public dRunDate As Date
    Public sMethodName As String
    Public nPositionUnits As enuPositionUnit  ' The position units in which our statistics are presented...Shares or Dollars
    Public dblMaxSizeDollar As Double      ' the max investment size in dollars  (invested*Exchange rate)
    Public dblMaxSizeShares As Double
    Public dblMinSizeDollar As Double      ' bug 1349
    Public dblMinSizeShares As Double
    Public dblAvgSizeDollar As Double
    Public dblAvgSizeShares As Double
    Public dblStartingEquity As Double
    Public dblEndingEquity As Double
    Public dblEquityHigh As Double
    Public dblEquityLow As Double
    Public dblEndingCash As Double
    Public dblNetProfit As Double
    Public fROI As Single         ' Is this actually the return on equity? 
    Public nNumberOfTrades As Integer
    Public dblHR As Double               '  this is the NET profitability (aka PPT * numorders)
    Public fAvgDaysInTrade As Single
    Public dblLargestWin As Double       ' the largest win in dollars
    Public fLargestWinPercent As Single  ' the largest win as a percentage
    Public dblAvgWinDollar As Double     ' The average win in dollars
    Public dblAvgWinPercent As Double    ' The average win as a percentage
    Public nMaxConsecutiveWins As Integer
    Public dblLargestLoss As Double        ' The largest loss in dollars
    Public fLargestLossPercent As Single    ' The largest loss as a percentahe
    Public dblAveLossDollar As Double        ' The average loss in dollars...
    Public dblAvgLossPercent As Double      ' The average loss as a percentage
    Public nMaxConsecutiveLosses As Integer
    Public fWinLossRatio As Single

    Public dblAvgGainDollar As Double      ' the average gain in dollars
    Public fAvgGainPercent As Single       ' the average gain in percent
    Public fGainStandardDeviation As Single     ' the Annualized Standard deviation of the strategy gain
    Public dblMaxDrawDownDollar As Double       ' the max drawdown in dollars
    Public fMaxDrawDownPercent As Single        ' the max drawdown in %
    Public fAvgMonthlyDrawdownPercent As Single
    Public fAvgQuarterlyDrawdownPercent As Single
    Public fAvgYearlyDrawdownPercent As Single
    Public fProfitFactor As Single
    Public fReturnDrawDownRatio As Single       ' the return/drawdown ratio
    Public fSharpeRatioModified As Single

    Public fLargestLossOnEquity As Single            ' the largest percent loss on equity (Actually I think this is the max(avg loss) across runs...)
    Public fAvgInvestedPercent As Single
    Public fAvgYealryROI As Single
    Public dMaxDrawDownDate As Date        ' the date when max drawdown is occured
    Public fCalmarRatio As Single            ' CalmarRatio: annual Rate of return/MaxDrawdown (bug 1545, chg instruction 70)
    Public tOptimizedParams As TypeSimulationParams
    Public afReturn() As Single         ' The return % (periodic %) used to compute the stats... (store in the database as a blob)
    Public asReturnLabel() As String    ' Labels for the beginning of each perioid (%) return interval
    Public nNumReturn As Integer        ' Number of return periods...


    ''' <summary>
    ''' dblEndingCash, afReturn, asReturnLabel and nNumReturn are not written.
    ''' fGainStandardDeviation is written after fAvgInvestedPercent rather than where it is
    ''' declared, so the stream order is set by these two methods, not by the declarations.
    ''' </summary>
    Public Sub ToBinary(oWriter As IO.BinaryWriter)
        oWriter.Write(dRunDate.ToOADate)
        ' sMethodName must not be Nothing, because BinaryWriter.Write(String) throws on
        ' Nothing.
        oWriter.Write(sMethodName)
        oWriter.Write(CInt(nPositionUnits))
        oWriter.Write(dblMaxSizeDollar)
        oWriter.Write(dblMaxSizeShares)
        oWriter.Write(dblMinSizeDollar)
        oWriter.Write(dblMinSizeShares)
        oWriter.Write(dblAvgSizeDollar)
        oWriter.Write(dblAvgSizeShares)
        oWriter.Write(dblStartingEquity)
        oWriter.Write(dblEndingEquity)
        oWriter.Write(dblEquityHigh)
        oWriter.Write(dblEquityLow)
        oWriter.Write(dblNetProfit)
        oWriter.Write(fROI)
        oWriter.Write(nNumberOfTrades)
        oWriter.Write(dblHR)
        oWriter.Write(fAvgDaysInTrade)
        oWriter.Write(dblLargestWin)
        oWriter.Write(fLargestWinPercent)
        oWriter.Write(dblAvgWinDollar)
        oWriter.Write(dblAvgWinPercent)
        oWriter.Write(nMaxConsecutiveWins)
        oWriter.Write(dblLargestLoss)
        oWriter.Write(fLargestLossPercent)
        oWriter.Write(dblAveLossDollar)
        oWriter.Write(dblAvgLossPercent)
        oWriter.Write(nMaxConsecutiveLosses)
        oWriter.Write(fWinLossRatio)
        oWriter.Write(dblAvgGainDollar)
        oWriter.Write(fAvgGainPercent)
        oWriter.Write(dblMaxDrawDownDollar)
        oWriter.Write(fMaxDrawDownPercent)
        oWriter.Write(fAvgMonthlyDrawdownPercent)
        oWriter.Write(fAvgQuarterlyDrawdownPercent)
        oWriter.Write(fAvgYearlyDrawdownPercent)
        oWriter.Write(fProfitFactor)
        oWriter.Write(fReturnDrawDownRatio)
        oWriter.Write(fSharpeRatioModified)
        oWriter.Write(fLargestLossOnEquity)
        oWriter.Write(fAvgInvestedPercent)
        oWriter.Write(fGainStandardDeviation)
        oWriter.Write(fAvgYealryROI)
        oWriter.Write(dMaxDrawDownDate.ToOADate)
        oWriter.Write(fCalmarRatio)
        tOptimizedParams.ToBinary(oWriter)
    End Sub

    Public Sub FromBinary(oReader As IO.BinaryReader)
        dRunDate = Date.FromOADate(oReader.ReadDouble())
        sMethodName = oReader.ReadString()
        ' CType does not validate enum values, so an unknown integer is stored in
        ' nPositionUnits as-is.
        nPositionUnits = CType(oReader.ReadInt32(), enuPositionUnit)
        dblMaxSizeDollar = oReader.ReadDouble()
        dblMaxSizeShares = oReader.ReadDouble()
        dblMinSizeDollar = oReader.ReadDouble()
        dblMinSizeShares = oReader.ReadDouble()
        dblAvgSizeDollar = oReader.ReadDouble()
        dblAvgSizeShares = oReader.ReadDouble()
        dblStartingEquity = oReader.ReadDouble()
        dblEndingEquity = oReader.ReadDouble()
        dblEquityHigh = oReader.ReadDouble()
        dblEquityLow = oReader.ReadDouble()
        dblNetProfit = oReader.ReadDouble()
        fROI = oReader.ReadSingle()
        nNumberOfTrades = oReader.ReadInt32()
        dblHR = oReader.ReadDouble()
        fAvgDaysInTrade = oReader.ReadSingle()
        dblLargestWin = oReader.ReadDouble()
        fLargestWinPercent = oReader.ReadSingle()
        dblAvgWinDollar = oReader.ReadDouble()
        dblAvgWinPercent = oReader.ReadDouble()
        nMaxConsecutiveWins = oReader.ReadInt32()
        dblLargestLoss = oReader.ReadDouble()
        fLargestLossPercent = oReader.ReadSingle()
        dblAveLossDollar = oReader.ReadDouble()
        dblAvgLossPercent = oReader.ReadDouble()
        nMaxConsecutiveLosses = oReader.ReadInt32()
        fWinLossRatio = oReader.ReadSingle()
        dblAvgGainDollar = oReader.ReadDouble()
        fAvgGainPercent = oReader.ReadSingle()
        dblMaxDrawDownDollar = oReader.ReadDouble()
        fMaxDrawDownPercent = oReader.ReadSingle()
        fAvgMonthlyDrawdownPercent = oReader.ReadSingle
        fAvgQuarterlyDrawdownPercent = oReader.ReadSingle
        fAvgYearlyDrawdownPercent = oReader.ReadSingle
        fProfitFactor = oReader.ReadSingle()
        fReturnDrawDownRatio = oReader.ReadSingle()
        fSharpeRatioModified = oReader.ReadSingle()
        fLargestLossOnEquity = oReader.ReadSingle()
        fAvgInvestedPercent = oReader.ReadSingle()
        fGainStandardDeviation = oReader.ReadSingle()
        fAvgYealryROI = oReader.ReadSingle()
        dMaxDrawDownDate = Date.FromOADate(oReader.ReadDouble())
        fCalmarRatio = oReader.ReadSingle()
        tOptimizedParams.FromBinary(oReader)
    End Sub

End Class
