Option Explicit On
Option Strict On

Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

''' <summary>
''' Settings for one portfolio equity run. Each Boolean flag pairs with the value field declared
''' right after it.
''' </summary>
<Guid("F73A5093-0FA7-464A-B856-F935945526BF")> _
Public Class CEquityParameters
    Public nTestPeriod As enuSimulationPeriod    ' The nAmount of history to test on
    Public dBTStartDate As DateTime     'Start of backtest period
    Public dBTEndDate As DateTime       'End of backtest period
    Public dFTEndDate As DateTime       'End of forward test period
    Public dStartDate As DateTime       ' Start of the user-specific period
    Public dEndDate As DateTime         ' End of the user-specific period
    Public nTradeSource As enuSymbolSource         ' nList or Account
    Public sAccount As String                   ' Account ID
    Public sList As String                      ' List ID
    Public sSymbol As String                    ' Symbol
    Public sProfile As String                  ' Profile Name
    Public sStrategy As String                  ' Strategy
    Public nPeriodicity As enuPeriodicity             ' Periodicity
    Public nCompression As Short                ' Compression
    'View & Trade
    Public bWorstDrawdown As Boolean             ' Worst Drawdown cutoff enabled?
    Public fWorstDrawdown As Single              ' Value
    Public bWorstTrade As Boolean                ' Worst Trade cutoff enabled?
    Public fWorstTrade As Single                 ' Value
    Public bProfitFactor As Boolean              ' Profit Factor cutoff enabled?
    Public fProfitFactor As Single               ' Value
    Public bReturnDrawdownRatio As Boolean       ' Return Drawdown Ratio cutoff enabled?
    Public fReturnDrawdownRatio As Single        ' Value
    'Money Management
    Public dblStartingBalance As Double
    Public nLeverage As Integer
    Public nAllocationMode As enuAllocationMode
    Public bMinPercent As Boolean            ' Check for Min % of portfolio amount
    Public fMinPercent As Single
    Public bMaxPercent As Boolean            ' Check for max % of portfolio amount
    Public fMaxPercent As Single
    Public bMinShares As Boolean             ' Check for Min shares
    Public nMinShares As Integer
    Public bMaxShares As Boolean             ' Check for max shares
    Public nMaxShares As Integer
    Public bMinAmount As Boolean             ' Check for min $$ amount
    Public dblMinAmount As Double
    Public bMaxAmount As Boolean             ' Check for max $$ amount
    Public dblMaxAmount As Double
    Public bTradeinIncrementsOf As Boolean   ' Check for 'Trade in increments of'
    Public nTradeinIncrementsOf As Integer
    Public bAdvisorFilter As Boolean         ' Check for Advisor Filter on
    Public fAdvisorFilter As Single
    Public bReuseIntradayMoney As Boolean    ' Use new money earned during the day immediately. 
    Public atSortOrder() As typePortSimCompareField ' Sort order
    Public oCommissions As ICommissions     ' The commissions that are expected to be used for the commissions.

End Class

''' <summary>
''' One order in the equity simulation. tBTStats is a structure, so assigning it stores a copy
''' of the statistics, not a reference.
''' </summary>
<Guid("2B7B5F35-5BC7-4410-B945-AFB58F3F2CC5")> _
Public Class CEquityOrder
    Public nTradeID As Integer      ' Totally unique Order identifier
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX
    Public nLegID As Integer        'Useful for multi-leg strategies
    Public sStrategy As String
    Public nTradeplanOrderIndex As Integer  'index of TypeRawOrder at entry
    Public nADV As Integer
    Public tBTStats As TSTATS
    Public dPriceFactor As Double
    Public dMargin As Double            ' For Futures we now need to know how much margin was put up.
    Public dDate As Date                ' timestamp of trade
    Public bLong As Boolean             ' Long or Short?
    Public bNewPosition As Boolean      ' Is this a new position being entered?
    Public bExit As Boolean             ' Is this an exit position order?
    Public fQuantity As Single          ' Quantity - shares, bonds, contracts, etc.
    Public fCommissions As Single       ' No longer part of the simulation parameters, as it varies from symbol to symbol
    Public fCurrentPrice As Single      ' Current price
    Public fUnderlyerPrice As Single
    Public fCurrentExchangeRate As Single   ' Current Exchange Rate
    Public fPreviousPrice As Single     'Previous Opposite price
    Public fPreviousExchangeRate As Single  ' Previous exchange rate
    Public fInvestment As Single        ' Money invested (Number of positions * Price * Contract(Bond)Size
    Public bCash As Boolean             ' Cash balance indicator
    Public nUniqueStepID As Integer     ' Every order has a unique step ID. There may be 2 trades (BT/FT) for joined strategies.
End Class

#Region " Structures "

'Actual quote data
<Guid("909928A3-D6E5-4ABE-B50F-00CF4E680BEE")> _
Public Structure TypeQuoteInfo
    Implements System.IComparable
    Dim fOpen As Single
    Dim fHigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVolume As Single
    Dim fOpenInt As Single

    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Me.fOpen = fOpen
        Me.fHigh = fHigh
        Me.fLow = fLow
        Me.fClose = fClose
        Me.fVolume = fVolume
        Me.fOpenInt = fOpenInt
    End Sub

    'Checks to see if this is a null quote
    Public Function IsNullQuote() As Boolean
        'Some broker quote systems are using Open Interest column for currency exchange rates.
        Return (fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0)
    End Function

    'Reads the quote data from binary
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        ' The stored order is Close, Open, High, Low, Volume, OpenInt, not the declaration
        ' order. It must match ToBinary, or every stored quote reads back with its prices
        ' swapped.
        fClose = oBin.ReadSingle
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fVolume = oBin.ReadSingle
        fOpenInt = oBin.ReadSingle
    End Sub

    'Writes the quote data to binary.
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        ' Writes 24 bytes per quote, the figure Size returns. Reordering these writes breaks
        ' quotes already stored.
        oBin.Write(fClose) : oBin.Write(fOpen) : oBin.Write(fHigh) : oBin.Write(fLow) : oBin.Write(fVolume) : oBin.Write(fOpenInt)
    End Sub
    'This returns the size in bytes for each quote
    Public Shared Function Size() As Integer
        ' Six Single fields of 4 bytes each gives 6 * 4 = 24 bytes. Keep this in step with the
        ' fields ToBinary writes.
        Dim nCount As Integer = 6
        Dim fValue As Single
        Return nCount * Len(fValue)
    End Function

    ''' <summary>
    ''' Compares prices after rounding to nDecimals and volume in units of nShares, so quotes
    ''' that differ only below that precision count as equal. Open interest is compared exactly.
    ''' Fields decide in the order Open, High, Low, Close, Volume, OpenInt, and the first
    ''' difference wins.
    ''' </summary>
    Public Function CompareTo(ByVal tQuote As TypeQuoteInfo, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer
        ' Math.Round takes each Single as a Double, rounds half to even, and needs nDecimals
        ' from 0 to 15. With 2 decimals, 10.004 and 10.001 both become 10.00 and compare
        ' equal, and 10.125 becomes 10.12.
        Dim nComp As Integer
        Dim nVolume As Long

        ' --- Rounding is built into TypeQuoteInfo.CompareTo as of 2010.03.03

        'Open
        nComp = Math.Round(fOpen, nDecimals).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
        If nComp <> 0 Then Return nComp

        'High
        nComp = Math.Round(fHigh, nDecimals).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
        If nComp <> 0 Then Return nComp

        'Low
        nComp = Math.Round(fLow, nDecimals).CompareTo(Math.Round(tQuote.fLow, nDecimals))
        If nComp <> 0 Then Return nComp

        'Close
        nComp = Math.Round(fClose, nDecimals).CompareTo(Math.Round(tQuote.fClose, nDecimals))
        If nComp <> 0 Then Return nComp

        'Volume
        nVolume = CLng(fVolume / nShares)
        nComp = nVolume.CompareTo(CLng(tQuote.fVolume / nShares))
        If nComp <> 0 Then Return nComp

        'Open Interest
        nComp = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nComp <> 0 Then Return nComp

        Return 0
    End Function

    ''' <summary>
    ''' Exact comparison of all six fields in the same order, with no rounding. Passing Nothing
    ''' converts to an all-zero quote, and an object of another type throws
    ''' InvalidCastException. Single.CompareTo places NaN before every number, so sorting stays
    ''' consistent.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim nComp As Integer
        Dim tQuote As TypeQuoteInfo = CType(obj, TypeQuoteInfo)

        'Open
        nComp = fOpen.CompareTo(tQuote.fOpen)
        If nComp <> 0 Then Return nComp

        'High
        nComp = fHigh.CompareTo(tQuote.fHigh)
        If nComp <> 0 Then Return nComp

        'Low
        nComp = fLow.CompareTo(tQuote.fLow)
        If nComp <> 0 Then Return nComp

        'Close
        nComp = fClose.CompareTo(tQuote.fClose)
        If nComp <> 0 Then Return nComp

        'Volume
        nComp = fVolume.CompareTo(tQuote.fVolume)
        If nComp <> 0 Then Return nComp

        'Open Interest
        nComp = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nComp <> 0 Then Return nComp

        Return 0
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("O={0},H={1},L={2},C={3},V={4}, OI={5}", _
                             Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), _
                             Format(fClose, "G"), _
                             Format(fVolume, "G"), Format(fOpenInt, "G"))
    End Function
End Structure

''' <summary>
''' Strategy statistics: the bt fields hold backtest results and the ft fields hold forward-test
''' results. MarshalAs makes sStrategy cross COM as a BSTR.
''' </summary>
<Guid("F679574D-30F5-4B9B-9289-C28D0C973E44")> _
  Public Structure TSTATS
    Dim sig As Integer
    Dim sigOP As Integer
    Dim sigUnMasked As Integer
    Dim adv As Short
    <MarshalAs(UnmanagedType.BStr)> Dim sStrategy As String
    Dim fATR As Single
    Dim nAdvCutoff As Short             'advisor filter above which trades were not executed
    Dim dBTBeginDate As Date              'First day tested
    Dim dBTEndDate As Date                'Last day tested
    Dim bthr As Integer                 'Number of trading days (in hours)
    Dim btsr As Single                  'Sharpe ratio
    Dim btapr As Single                 'Annualized rate of return
    Dim btnp As Single
    Dim fBTAvgPerTrade As Single
    Dim btnl As Short                   'Number of trading days (Long) is in sig(b0000)..it should never be less than sig(b0011)
    Dim btns As Short                   'Number of trading days (Short) is in sig(b0000)..it should never be less than sig(b0011)
    Dim btnt As Short                   'Number of trades
    Dim btpl As Short                   'Percentage long
    Dim btps As Short                   'Percentage short
    Dim btpt As Short                   'Percentage trades
    Dim btzs As Single
    Dim bttdays As Short
    Dim fthr As Integer                 'Forward Test number of trading days (in hours)
    Dim ftsr As Single                  'Forward Test Sharpe ratio
    Dim ftapr As Single                 'Forward Test Anualized return
    Dim ftnp As Single                  'Forward Test net profit
    Dim fFTAvgPerTrade As Single        'Forward Test Average Profit per trade
    Dim ftnl As Short                   'Forward Test Number trades per month long
    Dim ftns As Short                   'Forward Test Number trades per month short
    Dim ftnt As Short                   'Forward Test Number of trades per month
    Dim ftpl As Short                   'Forward Test Percent of months long
    Dim ftps As Short                   'Forward Test Percent of months short
    Dim ftpt As Short                   'Forward test Percent of months with trades
    Dim ftzs As Single                  'Forward Test Zacks Score
    Dim fttdays As Short
    Dim DaysInSig As Short
    Dim SigType As Short                'See Constants: Security types and Contract sizes.
    Dim BarsPerYear As Integer          'Number of bars in a year for a particular periodicity. Used for risk free rate in T-Bills.
    Dim lGSig As Integer                'Meta signal - not currently in use
    Dim fGSigCount As Single            'Meta signal - not currently in use
    Dim Fulcrum As Short        'This is a short value telling the testing engine whether to look for Buy/Sell or Long/Short signals

    'Writes the backtest part of a StrategyStat instance to a binary stream.
    Public Sub ToBinaryBTOnly(ByVal oBin As System.IO.BinaryWriter)

        ' Writes 38 bytes in this order: one Int32, four Singles, seven Int16 values, then
        ' BarsPerYear as an Int32. btzs, the forward-test fields, the signal fields and
        ' sStrategy are not written.
        oBin.Write(bthr)
        oBin.Write(btsr)
        oBin.Write(btapr)
        oBin.Write(btnp)
        oBin.Write(fBTAvgPerTrade)
        oBin.Write(btnl)
        oBin.Write(btns)
        oBin.Write(btnt)
        oBin.Write(btpl)
        oBin.Write(btps)
        oBin.Write(btpt)
        oBin.Write(bttdays)
        oBin.Write(BarsPerYear)
    End Sub

    'Reads the backtest part of a StrategyStat instance from a binary stream.
    Public Sub FromBinaryBTOnly(ByVal oBin As System.IO.BinaryReader)

        ' Must read in exactly the order ToBinaryBTOnly writes. Fields it leaves out keep the
        ' values they had before the call.
        bthr = oBin.ReadInt32
        btsr = oBin.ReadSingle
        btapr = oBin.ReadSingle
        btnp = oBin.ReadSingle
        fBTAvgPerTrade = oBin.ReadSingle
        btnl = oBin.ReadInt16
        btns = oBin.ReadInt16
        btnt = oBin.ReadInt16
        btpl = oBin.ReadInt16
        btps = oBin.ReadInt16
        btpt = oBin.ReadInt16
        bttdays = oBin.ReadInt16
        Me.BarsPerYear = oBin.ReadInt32

    End Sub

End Structure

#End Region

#Region " Hot Strategy Finder "

<Guid("CD93A8F1-098F-4B8F-B405-A74155FABFD8")> _
Public Structure TypeHotStrategyFinderSettings
    Public nTestPeriod As enuSimulationPeriod
    Public nTradeType As enuTradeTypes
    Public nList As enuListRunOptions
    Public nNumBins As Integer
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sRankBy As String
    Public nPlotTop As Integer
    Public nStrategyExitType As OTBase2010.enuStrategyExitType
    Public nStrategyOptimizationType As OTBase2010.enuStrategyOptimizationType    ' No longer just a boolean. It now has 3 different values
    Public nNumStrategiesToTest As Integer
    Public asStrategiesToTest() As String


    ' ---------------------------------------------------------------------------------------------------
    ' NAME: TypeHotStrategyFinderSettings.CompareTo
    '
    ' Analog of CObject.CompareTo
    '
    ' PURPOSE: 
    ' Does comparison of multiple parameters between two TypeHotStrategyFinderSettings structures.
    ' If parameter values are the same, then returns 0, different - returns (-1), (+1).
    ' 
    ' ---------------------------------------------------------------------------------------------------

    Public Function CompareTo(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        ' The first field that differs decides, so the order of the checks below is the sort
        ' precedence. Enums are boxed to System.Enum so that its CompareTo applies, and both
        ' sides share the same enum type.
        Dim acsSymbolsFromThis As New StringCollection()
        Dim acsSymbolsFromThat As New StringCollection()
        Dim nComp As Integer
        Dim nIdx As Integer

        ' Test Period
        nComp = CType(nTestPeriod, System.Enum).CompareTo(tSettings.nTestPeriod)
        If nComp <> 0 Then Return nComp

        ' Trade Type
        nComp = CType(nTradeType, System.Enum).CompareTo(tSettings.nTradeType)
        If nComp <> 0 Then Return nComp

        ' List
        nComp = CType(nList, System.Enum).CompareTo(tSettings.nList)
        If nComp <> 0 Then Return nComp

        ' Number of bins
        nComp = nNumBins.CompareTo(tSettings.nNumBins)
        If nComp <> 0 Then Return nComp

        ' Periodicity
        nComp = CType(nPeriodicity, System.Enum).CompareTo(tSettings.nPeriodicity)
        If nComp <> 0 Then Return nComp

        ' Compression
        nComp = nCompression.CompareTo(tSettings.nCompression)
        If nComp <> 0 Then Return nComp

        ' Rank By
        Select Case True
            Case Not sRankBy Is Nothing And Not tSettings.sRankBy Is Nothing
                ' String.CompareTo uses the current culture, so the result can depend on the
                ' machine's culture settings.
                nComp = sRankBy.CompareTo(tSettings.sRankBy)
            Case sRankBy Is Nothing And tSettings.sRankBy Is Nothing
                nComp = 0
            Case sRankBy Is Nothing And Not tSettings.sRankBy Is Nothing
                nComp = -1
            Case Not sRankBy Is Nothing And tSettings.sRankBy Is Nothing
                nComp = 1
        End Select
        If nComp <> 0 Then Return nComp

        'Plot Top
        nComp = nPlotTop.CompareTo(tSettings.nPlotTop)
        If nComp <> 0 Then Return nComp

        ' Exit type
        nComp = CType(nStrategyExitType, System.Enum).CompareTo(tSettings.nStrategyExitType)
        If nComp <> 0 Then Return nComp

        ' Optimization type
        nComp = CType(nStrategyOptimizationType, System.Enum).CompareTo(tSettings.nStrategyOptimizationType)
        If nComp <> 0 Then Return nComp

        ' Number of strategies
        nComp = nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If nComp <> 0 Then Return nComp

        ' Strategies (we need to make sure that each strategy from one structure has a counterpart in another structure, and vice versa)
        ' Other conditions, namely nTestPeriod, nTradeType, nNumBins, nList, etc. are checked above.
        ' Therefore, since structures constructed for being used as input for Confirmation Screen are equal, other structures are conisdered equal too.

        If nNumStrategiesToTest > 0 Then

            ' When nNumStrategiesToTest is above 0, both arrays must be non-Nothing and this
            ' one must hold at least that many names. AddRange throws on Nothing, and the loop
            ' indexes past a short array.
            acsSymbolsFromThis.AddRange(asStrategiesToTest)
            acsSymbolsFromThat.AddRange(tSettings.asStrategiesToTest)

            ' The counts are already equal here. Each of this structure's first
            ' nNumStrategiesToTest names must appear somewhere in the other array, and
            ' StringCollection.Contains matches case-sensitively. Order does not matter, so
            ' {"A","B"} and {"B","A"} compare equal.
            For nIdx = 0 To nNumStrategiesToTest - 1
                If Not acsSymbolsFromThat.Contains(acsSymbolsFromThis(nIdx)) Then Return -1
            Next nIdx

        End If

        ' nComp is 0 at this point, so equal settings return 0.
        Return nComp

    End Function
End Structure


'Holds various statistics
<Guid("38911680-1D7B-4B70-9522-654E61059C1D")> _
Public Structure TypeHotStrategyFinderStats
    Public fPPTNT As Single             ' Not sure what this stands for?
    Public nNT As Integer               ' Number of Trades
    Public nNL As Integer               ' Number of long positions
    Public nNS As Integer               ' NUmber or short positions
    Public fHR As Single                ' Hit Ratio
    Public fAPR As Single               ' Annualized Percentage Return
    Public fPPT As Single               ' Profit Points Per Trade
    Public fPPercent As Single          ' Profit Percent

    ''' <summary>
    ''' Writes 32 bytes: a Single, three Int32 values, then four Singles. FromBinary reads the
    ''' same order, and changing either one breaks stored results.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(fPPTNT) : oBin.Write(nNT) : oBin.Write(nNL) : oBin.Write(nNS) : oBin.Write(fHR) : oBin.Write(fAPR) : oBin.Write(fPPT) : oBin.Write(fPPercent)
    End Sub

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        fPPTNT = oBin.ReadSingle : nNT = oBin.ReadInt32 : nNL = oBin.ReadInt32 : nNS = oBin.ReadInt32 : fHR = oBin.ReadSingle
        fAPR = oBin.ReadSingle : fPPT = oBin.ReadSingle : fPPercent = oBin.ReadSingle
    End Sub
End Structure

'Describes a bin group
<Guid("74296DF6-43CA-4E23-8F22-5069734A839F")> _
Public Structure TypeHotStrategyFinderBin
    Public dDateBegin As DateTime        'Bin begin
    Public dDateEnd As DateTime          'Bin end

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        ' Dates are stored as OLE Automation doubles. An unset date (DateTime.MinValue) writes
        ' 0, which FromOADate reads back as the OLE Automation base date rather than MinValue.
        ' DateTime.Kind is not kept.
        oBin.Write(dDateBegin.ToOADate)
        oBin.Write(dDateEnd.ToOADate)
    End Sub

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        dDateBegin = DateTime.FromOADate(oBin.ReadDouble)
        dDateEnd = DateTime.FromOADate(oBin.ReadDouble)
    End Sub
End Structure

'Describes a results line
<Guid("9B1FD732-6252-41C2-9B6F-631D5712E7A0")> _
Public Structure TypeHotStrategyFinderResults
    Public sStrategy As String
    Public nRank As Integer
    Public tCumulativeStats As TypeHotStrategyFinderStats
    Public atBinStats() As TypeHotStrategyFinderStats
    Public afBinStatValues() As Single

    ''' <summary>
    ''' Layout is the strategy string, the rank, the cumulative stats, then two length-prefixed
    ''' arrays. Nothing and an empty array both write a count of 0.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        Dim nIdx As Integer

        ' BinaryWriter.Write throws ArgumentNullException for a Nothing string, so sStrategy
        ' must be set before saving.
        oBin.Write(sStrategy)
        oBin.Write(nRank)
        tCumulativeStats.ToBinary(oBin)
        If Not atBinStats Is Nothing Then
            oBin.Write(atBinStats.Length)
            For nIdx = 0 To atBinStats.Length - 1
                atBinStats(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(0)
        End If

        If Not afBinStatValues Is Nothing Then
            oBin.Write(afBinStatValues.Length)
            For nIdx = 0 To afBinStatValues.Length - 1
                oBin.Write(afBinStatValues(nIdx))
            Next
        Else
            oBin.Write(0)
        End If
    End Sub

    ''' <summary>
    ''' Reads in the order ToBinary writes.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        Dim nIdx, nLen As Integer

        sStrategy = oBin.ReadString
        nRank = oBin.ReadInt32
        tCumulativeStats.FromBinary(oBin)

        nLen = oBin.ReadInt32
        ' With a count of 0 the array is left as it was, not cleared, so reading into a reused
        ' structure keeps the previous bins. On a new structure it stays Nothing.
        If nLen > 0 Then
            ReDim atBinStats(nLen - 1)
            For nIdx = 0 To nLen - 1
                atBinStats(nIdx).FromBinary(oBin)
            Next
        End If

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim afBinStatValues(nLen - 1)
            For nIdx = 0 To nLen - 1
                afBinStatValues(nIdx) = oBin.ReadSingle
            Next
        End If

    End Sub
End Structure

'Run Sims results.
'This is used internally, then by the interface, which passes it to Excel.
<Guid("6CB3EB05-51C9-4027-B599-5C26BD2F9232")> _
Public Structure TypeHotStrategyFinderRunResults
    Public adDate() As DateTime
    Public dBTStartDate As DateTime
    Public dBTEndDate As DateTime
    Public dFTStartDate As DateTime
    Public dFTEndDate As DateTime
    Public atBins() As TypeHotStrategyFinderBin
    Public afBinMaxValues() As Single
    Public afBinMinValues() As Single
    Public atResults() As TypeHotStrategyFinderResults
    Public abPlot() As Boolean

    ''' <summary>
    ''' Layout is the length-prefixed dates, the four period dates, then length-prefixed bins,
    ''' max values, min values, results and plot flags. Each date is an OLE Automation double.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        Dim nIdx As Integer

        If Not adDate Is Nothing Then
            oBin.Write(adDate.Length)
            For nIdx = 0 To adDate.Length - 1
                oBin.Write(adDate(nIdx).ToOADate)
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
            For nIdx = 0 To atBins.Length - 1
                atBins(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(0)
        End If

        If Not afBinMaxValues Is Nothing Then
            oBin.Write(afBinMaxValues.Length)
            For nIdx = 0 To afBinMaxValues.Length - 1
                oBin.Write(afBinMaxValues(nIdx))
            Next nIdx
        Else
            oBin.Write(0)
        End If

        If Not afBinMinValues Is Nothing Then
            oBin.Write(afBinMinValues.Length)
            For nIdx = 0 To afBinMinValues.Length - 1
                oBin.Write(afBinMinValues(nIdx))
            Next nIdx
        Else
            oBin.Write(0)
        End If


        If Not atResults Is Nothing Then
            oBin.Write(atResults.Length)
            For nIdx = 0 To atResults.Length - 1
                atResults(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(0)
        End If

        If Not abPlot Is Nothing Then
            oBin.Write(abPlot.Length)
            For nIdx = 0 To abPlot.Length - 1
                oBin.Write(abPlot(nIdx))
            Next
        Else
            oBin.Write(0)
        End If

    End Sub

    ''' <summary>
    ''' Must mirror ToBinary field for field. A count of 0 or less leaves the matching array
    ''' unchanged, as in TypeHotStrategyFinderResults.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        Dim nIdx, nLen As Integer

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim adDate(nLen - 1)
            For nIdx = 0 To nLen - 1
                adDate(nIdx) = DateTime.FromOADate(oBin.ReadDouble)
            Next
        End If

        dBTStartDate = DateTime.FromOADate(oBin.ReadDouble)
        dBTEndDate = DateTime.FromOADate(oBin.ReadDouble)
        dFTStartDate = DateTime.FromOADate(oBin.ReadDouble)
        dFTEndDate = DateTime.FromOADate(oBin.ReadDouble)

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim atBins(nLen - 1)
            For nIdx = 0 To nLen - 1
                atBins(nIdx).FromBinary(oBin)
            Next
        End If

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim afBinMaxValues(nLen - 1)
            For nIdx = 0 To nLen - 1
                afBinMaxValues(nIdx) = oBin.ReadSingle
            Next
        End If

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim afBinMinValues(nLen - 1)
            For nIdx = 0 To nLen - 1
                afBinMinValues(nIdx) = oBin.ReadSingle
            Next
        End If

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim atResults(nLen - 1)
            For nIdx = 0 To nLen - 1
                atResults(nIdx).FromBinary(oBin)
            Next
        End If

        nLen = oBin.ReadInt32
        If nLen > 0 Then
            ReDim abPlot(nLen - 1)
            For nIdx = 0 To nLen - 1
                abPlot(nIdx) = oBin.ReadBoolean
            Next
        End If

    End Sub
End Structure

#End Region

#Region " List Structures "
''' <summary>
''' Parallel arrays in which asNames(i) names the value afValues(i). nNumParams says how many
''' pairs are in use.
''' </summary>
<Guid("610842F2-C5B4-4EAE-AF6D-39426CE72920")> _
Public Structure TypeSimulationParams
    'simulated execution parameters for:backtest
    Public nNumParams As Integer
    Public asNames() As String
    Public afValues() As Single

    Public Sub CopyFrom(ByVal tFromParams As TypeSimulationParams)
        'copy cfg parameters from one structure to another
        If Not tFromParams.asNames Is Nothing Then
            ' Copies the arrays, so later edits to the source's elements do not reach this
            ' structure. A Nothing source array leaves this structure's own array in place,
            ' while nNumParams is still copied.
            ReDim asNames(tFromParams.asNames.Length - 1)
            Array.Copy(tFromParams.asNames, asNames, tFromParams.asNames.Length)
        End If

        If Not tFromParams.afValues Is Nothing Then
            ReDim afValues(tFromParams.afValues.Length - 1)
            Array.Copy(tFromParams.afValues, afValues, tFromParams.afValues.Length)
        End If

        nNumParams = tFromParams.nNumParams
    End Sub

    'Writes the strategy parameters
    Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        Dim nIdx As Integer
        ' Layout is an Int32 count followed by name and value pairs. Both arrays need at least
        ' nNumParams entries and every name must be non-Nothing, or the write throws.
        oWriter.Write(nNumParams)
        For nIdx = 0 To nNumParams - 1
            oWriter.Write(asNames(nIdx))
            oWriter.Write(afValues(nIdx))
        Next nIdx
    End Sub

    'Reads the strategy parameters
    Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        Dim nIdx As Integer
        nNumParams = oReader.ReadInt32
        ' A count of 0 gives empty arrays, not Nothing. Unlike the other readers, both arrays
        ' are always replaced and sized exactly to the count.
        ReDim asNames(nNumParams - 1)
        ReDim afValues(nNumParams - 1)
        For nIdx = 0 To nNumParams - 1
            asNames(nIdx) = oReader.ReadString
            afValues(nIdx) = oReader.ReadSingle
        Next nIdx
    End Sub
End Structure

#End Region
