' Puts EldeLin's SDK rules through the calls a plug-in or the host makes: TL's %n substitution,
' modOTError's log file and how LogError stops or passes on an exception, parameter and display
' setup and timeframe comparison on plain CPlottableBase objects, option sorting, async
' completion, and the signal list contract. CRecordingSignals keeps only the record numbers it is
' given, so the AddSignal and GetNextTrade paths through both interfaces can be checked by index.
' The log tests call InitError with a fresh folder before logging, because Log, WLog and LogError
' write to the file it names and ReadLog opens it by the same path rule.
Imports System.IO

''' <summary>
''' EldeLin's own rules that the plug-in jobs rest on: the error log, TL's markers, a plottable's
''' parameters and the signal list adapters, each through the path a plug-in or the host uses.
''' </summary>
Public Class SdkTests

    ''' <summary>
    ''' A signal list that records what reaches it, as the host's list does.
    ''' </summary>
    Private Class CRecordingSignals
        Inherits CSignalsExBase

        ''' <summary>
        ''' Record numbers in the order they arrive; GetNextTradeEx uses a position in this list as
        ''' its trade index.
        ''' </summary>
        Public Added As New List(Of Integer)
        ''' <summary>
        ''' Every AddSignal overload funnels into the two-argument one, so this always holds the
        ''' kind of the most recent signal; Reset leaves it as it is.
        ''' </summary>
        Private mnLast As enuSignals

        Public Overrides Property AcceptableSignals() As enumAcceptableSignals

        ''' <summary>
        ''' nStartRec indexes Added rather than naming a record. With Added {4, 9} and start 1,
        ''' entry is 9, exit 10 and the next start 2; start 2 returns False. nLastExitRec and
        ''' fEntryValue are left as the caller passed them.
        ''' </summary>
        Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
            If nStartRec >= Added.Count Then Return False
            nEntryRec = Added(nStartRec)
            nExitRec = nEntryRec + 1
            nNextEntryRec = nStartRec + 1
            bLong = True
            Return True
        End Function

        Public Overrides Sub Reset()
            Added.Clear()
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
            Added.Add(nRec)
            mnLast = nSignal
        End Sub

        ''' <summary>
        ''' The value and position overloads drop their extra data and record only the signal and
        ''' record.
        ''' </summary>
        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
            AddSignal(nSignal, nRec)
        End Sub

        Public Overrides Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
            AddSignal(nSignal, nRec)
        End Sub

        ''' <summary>
        ''' Plot requests are accepted and ignored, so they never show up in Added.
        ''' </summary>
        Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        End Sub

        Public Overrides Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
        End Sub

        Public Overrides ReadOnly Property NumberOfSignals() As Integer
            Get
                Return Added.Count
            End Get
        End Property

        Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
            Get
                ' ToArray copies the list, so a caller changing this array leaves Added as it was.
                Return Added.ToArray()
            End Get
        End Property

        Public Overrides ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo()
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ArrSignals() As enuSignals()
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property ArrZone() As enuPCDChartZone()
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property LastSignal() As enuSignals
            Get
                Return mnLast
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds nothing, so the tests below exercise CPlottableBase's own behaviour.
    ''' </summary>
    Private Class CPlottable
        Inherits CPlottableBase
    End Class

    Private Shared Function NewLogFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "eldelin_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    ' The log file is named as modOTError builds it, path & "\" & name.
    Private Shared Function ReadLog(ByVal sDir As String, ByVal sName As String) As String
        Return File.ReadAllText(sDir & "\" & sName)
    End Function

    <Fact>
    Public Sub TLPutsEachArgumentInPlaceOfItsMarker()
        ' Each %n takes the nth argument, whatever its position in the text: %2 takes 100 and %1
        ' takes IBM.
        Assert.Equal("Buy 100 of IBM", TL("Buy %2 of %1", "IBM", 100))
        Assert.Equal("N-Bar stop after 5 period(s).", TL("N-Bar stop after %1 period(s).", New Object() {5}))
        ' %10 is replaced before %1, so its first digit is not taken for %1.
        Assert.Equal("a j", TL("%1 %10", "a", "b", "c", "d", "e", "f", "g", "h", "i", "j"))
        ' With no arguments there is nothing to put in place of %1, so the marker stays in the
        ' text.
        Assert.Equal("%1 stays", TL("%1 stays"))
    End Sub

    <Fact>
    Public Sub LogWritesTimestampedEntriesToTheFileNamedByInitError()
        Dim sDir As String = NewLogFolder()
        InitError(sDir, "run.log")
        modOTError.Log("Loaded {0} systems", 3)
        ' WLog writes its text as given and ends it with a line break; Log fills in the {0} marker
        ' first.
        modOTError.WLog("raw line")
        Dim sLog As String = ReadLog(sDir, "run.log")
        Assert.Contains("Loaded 3 systems", sLog)
        Assert.Contains("raw line" & Environment.NewLine, sLog)
    End Sub

    <Fact>
    Public Sub LogErrorWritesTheErrorAndPassesItOnUnlessTopRoutine()
        Dim sDir As String = NewLogFolder()
        InitError(sDir, "errors.log")
        Dim oWalk As New InvalidOperationException("walk failed")
        Try
            Throw oWalk
        Catch ex As Exception
            ' A top routine logs and stops the error (silently here: no message box).
            LogError(ex, 91, "walk failed", True, True)
        End Try
        Assert.Contains("Error 91: walk failed.", ReadLog(sDir, "errors.log"))

        ' Any other routine logs it and hands the same exception on to its caller; the form with
        ' the stack text last, as the indicator library calls it, is such a routine.
        Dim oPassed As Exception = Assert.Throws(Of InvalidOperationException)(
            Sub() LogError(oWalk, 92, "walk failed again", oWalk.StackTrace & vbCrLf & "NATIVE EXCEPTION INFO/STACK:"))
        ' Same, not just equal: LogError hands on the very exception object, not a wrapped copy.
        Assert.Same(oWalk, oPassed)
        Assert.Contains("Error 92: walk failed again.", ReadLog(sDir, "errors.log"))
    End Sub

    <Fact>
    Public Sub SignalsReachTheListThroughBothInterfacesAndBothGetNextTradeForms()
        Dim oSignals As New CRecordingSignals
        ' Both interface calls reach the same override, so Added becomes {4, 9} and the last kind
        ' is short.
        CType(oSignals, IOTSignalsEx).AddSignal(enuSignals.enuSignalsLong, 4)
        CType(oSignals, IOTSignals).AddSignal(enuSignals.enuSignalsShort, 9)
        Assert.Equal(enuSignals.enuSignalsShort, CType(oSignals, IOTSignalsEx).LastSignal)

        Dim nEntry, nExit, nNext, nLast As Integer
        Dim fEntry As Single
        Dim bLong As Boolean
        ' The seven-argument form plug-ins call, then the host's form with the positions list.
        Assert.True(oSignals.GetNextTrade(1, nEntry, nExit, nNext, nLast, fEntry, bLong))
        Assert.Equal(9, nEntry)
        Dim aoPositions() As CPositionInfo = Nothing
        Assert.True(CType(oSignals, IOTSignals).GetNextTrade(0, nEntry, nExit, nNext, nLast, fEntry, bLong, aoPositions))
        Assert.Equal(4, nEntry)
        ' Index 2 equals the count of two signals, so there is no further trade.
        Assert.False(CType(oSignals, IOTSignalsEx).GetNextTradeEx(2, nEntry, nExit, nNext, nLast, fEntry, bLong))

        CType(oSignals, IOTSignalsEx).Reset()
        Assert.Equal(0, oSignals.NumberOfSignals)
    End Sub

    <Fact>
    Public Sub AddingAParameterResetsValuesAndDerivesRangesFromTheFixedValues()
        Dim oPlottable As New CPlottable
        oPlottable.InitializeParameters(2, New String() {"Fast Periods", "Slow Periods"},
                                        New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger},
                                        New Single() {14, 250})
        Dim oPlot As INSPlottable = oPlottable
        ' A value set through INSPlottable reads back as is, until parameters are initialized
        ' again.
        oPlot.ParameterValue(0) = 20
        Assert.Equal(20.0F, oPlot.ParameterValue(0))

        ' A fixed value of 14 gives 1 to 100 step 25; 250 gives 1 to 500 step 125.
        Assert.Equal(100.0F, oPlot.ParameterMaxValue(0))
        Assert.Equal(25.0F, oPlot.ParameterIncrementValue(0))
        Assert.Equal(500.0F, oPlot.ParameterMaxValue(1))
        Assert.Equal(125.0F, oPlot.ParameterIncrementValue(1))

        ' Adding one parameter by index grows the set and returns every value to its fixed value.
        oPlottable.InitializeParameters(3, "Bandwidth", enuParamType.enuParamTypeFloat, 0.5F)
        ' Initializing index 3 of a two-parameter set grows it to 3 + 1 = 4, creating slot 2 as
        ' well.
        Assert.Equal(4, oPlot.NumParameters)
        ' The 20 set earlier is gone: every value is back to its fixed value, 14.
        Assert.Equal(14.0F, oPlot.ParameterValue(0))
        Assert.Equal(0.5F, oPlot.ParameterValue(3))
        Assert.Equal(enuParamType.enuParamTypeFloat, oPlot.ParameterType(3))
        ' By the same rule, a fixed value of 0.5 gives a maximum of 1.
        Assert.Equal(1.0F, oPlot.ParameterMaxValue(3))
    End Sub

    <Fact>
    Public Sub APlottableWithoutItsOwnSymbolKeepsTheChartData()
        ' With no symbol of its own, AdjustDP reports success and leaves the data it was given.
        Dim oDP As CNSDPBase = Nothing
        Assert.True(New CPlottable().AdjustDP(oDP))
        Assert.Null(oDP)
    End Sub

    <Fact>
    Public Sub ALineReportsTheDefaultWidthItWasInitialisedWith()
        Dim oPlottable As New CPlottable
        ' The two Nothing arguments leave the other display settings unset; only the names and the
        ' Short line widths, one per line, are given.
        oPlottable.InitializeDisplaySettings(2, New String() {"Pivot", "Band"}, Nothing, Nothing, New Short() {2, 3})
        Assert.Equal(2S, oPlottable.LineWidthDefault(0))
        Assert.Equal(3S, oPlottable.LineWidthDefault(1))
    End Sub

    <Fact>
    Public Sub PlotsThatDifferOnlyInTimeframeCompareInOppositeOrders()
        Dim oDaily As New CPlottable, oWeekly As New CPlottable
        oDaily.SetTimeframe(1)
        oWeekly.SetTimeframe(2)
        ' With everything else equal, timeframe 1 sorts before 2, and swapping the arguments flips
        ' the sign.
        Assert.Equal(-1, Math.Sign(oDaily.Compare(oDaily, oWeekly)))
        Assert.Equal(1, Math.Sign(oDaily.Compare(oWeekly, oDaily)))
    End Sub

    <Fact>
    Public Sub OptionsSortInAscendingOrderOfTheirKeys()
        Dim aoOptions() As COption = {New COption, New COption}
        aoOptions(0).StrikePrice = 50
        aoOptions(1).StrikePrice = 45
        ' Array.Sort without a comparer uses the elements' own IComparable, so COption must
        ' compare by strike for 45 to come first.
        Array.Sort(aoOptions)
        Assert.Equal(45.0F, aoOptions(0).StrikePrice)
    End Sub

    <Fact>
    Public Sub ACompletedOptionUpdateReleasesEveryWaiter()
        Dim oResult As New CUpdateOptionableAsyncResult("IBM", "US", "", enuSymbolType.enuSymbolTypeStock, Nothing, Nothing)
        oResult.SignalCompletion()
        ' The second wait also succeeds within the timeout, so the handle stays signalled after it
        ' releases one waiter.
        Assert.True(oResult.AsyncWaitHandle.WaitOne(1000))
        Assert.True(oResult.AsyncWaitHandle.WaitOne(1000))
    End Sub

End Class
