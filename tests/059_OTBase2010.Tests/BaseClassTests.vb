' Checks base-class behaviour through concrete classes of the suite. It covers how a dual-SMA
' plug-in names its parameters and orders by them, and how the settings control restores a string
' parameter's fixed value. It also covers how stop levels round to a tick, how exceptions keep
' codes and find their innermost cause, and how simulation statistics fill an owner-drawn list.
' Every test builds its own objects and checks the visible result.
Imports System.Globalization
Imports OSTurtle

''' <summary>
''' The SDK base classes of 059 with code of their own (built once, in EldeLin), through
''' the plug-ins and controls of the suite that use them.
''' </summary>
Public Class BaseClassTests

    <Fact>
    Public Sub PlugInsNameTheirParametersAndSortByThem()
        Dim oFast As New CTurtleDualSMA()
        oFast.ParameterValue(0) = 20
        oFast.ParameterValue(1) = 50
        Dim oSlow As New CTurtleDualSMA()
        oSlow.ParameterValue(0) = 30
        oSlow.ParameterValue(1) = 50

        ' ShortNameParam is the short name followed by the bracketed values. ParametersDescription
        ' is the bracketed part alone, leading space included.
        Assert.Equal("TT-2SMA (20, 50)", oFast.ShortNameParam)
        Assert.Equal(" (30, 50)", oSlow.ParametersDescription())
        Dim aoList As New List(Of CPlottableBase) From {oSlow, oFast}
        ' The list starts slow-first, so the sort has to move (20, 50) ahead of (30, 50). Equal
        ' values compare as 0.
        aoList.Sort(AddressOf oFast.Compare)
        Assert.Same(oFast, aoList(0))
        Dim oSame As New CTurtleDualSMA()
        oSame.ParameterValue(0) = 20
        oSame.ParameterValue(1) = 50
        Assert.Equal(0, oFast.Compare(oFast, oSame))
    End Sub

    <Fact>
    Public Sub RestoringDefaultsGivesAStringParameterItsFixedValueBack()
        Dim oIndicator As New OSIndi.CRelativeStrength()
        oIndicator.ParameterValueString(1) = "QQQ"
        Assert.Equal("QQQ", oIndicator.ParameterValueString(1))
        Assert.Equal("SPY", oIndicator.ParameterFixedValueString(1))

        Dim oSettings As New OSUtility.ctlPlottableSettings()
        oSettings.Initialize(oIndicator, enuPeriodicity.enuPeriodDaily, 1)
        ' Restoring defaults undoes the "QQQ" set above and brings back the fixed value "SPY".
        oSettings.RestoreDefaultValues(Nothing)
        Assert.Equal("SPY", oIndicator.ParameterValueString(1))
    End Sub

    <Fact>
    Public Sub StopLevelsRoundToTheTickSize()
        ' 101.37 / 0.25 is 405.48 ticks, which rounds to 405, and 405 × 0.25 gives 101.25.
        Assert.Equal(101.25F, CStopBase.RoundLevel(101.37F, 0.25))
        ' A half tick goes to the even tick count.
        Assert.Equal(0.5F, CStopBase.RoundLevel(0.375F, 0.25))
        ' 0.125 is half a tick, so it goes to the even count 0, while 0.375 (1.5 ticks) goes to 2
        ' ticks, which is 0.5.
        Assert.Equal(0.0F, CStopBase.RoundLevel(0.125F, 0.25))
        ' A tick size of 0 leaves the level as it is.
        Assert.Equal(101.37F, CStopBase.RoundLevel(101.37F, 0))
    End Sub

    <Fact>
    Public Sub AnErrorCodeIsKeptAndTheInnermostCauseFound()
        Dim oRoot As New IOException("disk full")
        ' The chain is two deep, so GetInnerException has to pass the InvalidOperationException to
        ' reach the IOException.
        Dim oError As New OSUtility.CException(7, "Bad bar", New InvalidOperationException("write failed", oRoot))
        Assert.Equal(7, oError.ErrorCode)
        Assert.Same(oRoot, CExceptionBase.GetInnerException(oError))
        Assert.Equal("Bad bar (7)", New OSUtility.CException(7, "Bad bar").Message)
        ' Without a code, the exception takes ERROR_CODE_BASE.
        Assert.Equal(CExceptionBase.ERROR_CODE_BASE, New OSUtility.CException("plain").ErrorCode)
    End Sub

    <Fact>
    Public Sub SimulationStatisticsAreListedInTheOwnerDrawnList()
        Dim oStats As New CEquityStatistics()
        oStats.sMethodName = "Fixed Dollar"
        oStats.dblStartingEquity = 100000
        oStats.dblEndingEquity = 112345.6
        oStats.dblNetProfit = 12345.6
        oStats.fROI = 0.1234F
        oStats.nNumberOfTrades = 40
        oStats.dblHR = 0.555
        oStats.tOptimizedParams.nNumParams = 2
        oStats.tOptimizedParams.asNames = {"Risk", "Mode"}
        oStats.tOptimizedParams.abStringType = {False, True}
        ' Risk is numeric and shown with one decimal (14.37 becomes 14.4). Mode is a string, so
        ' its text comes from asValues.
        oStats.tOptimizedParams.afValues = {14.37F, 0}
        oStats.tOptimizedParams.asValues = {"", "Equal"}

        Dim oList As New OSUtility.ctlListBoxOwnerDrawn()
        CSimulationMethodBase.DisplayStatistics(oList, oStats)
        ' ToString("|") joins each row's two columns with the separator and the rows with
        ' newlines, so each row can be matched as a whole.
        Dim asRows() As String = oList.ToString("|").Split({vbNewLine}, StringSplitOptions.None)
        Dim sCurrency As String = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol

        Assert.Contains("Fixed Dollar|", asRows)
        Assert.Contains(CSimulationMethodBase.GetStatName(CSimulationMethodBase.enuSimulationStat.enuStartingEquity) & "|" & sCurrency & "100000", asRows)
        ' Currency is shown without decimals, so 12345.6 becomes 12346. The expected texts use the
        ' current culture's symbol and number format, so they match under any culture.
        Assert.Contains(CSimulationMethodBase.GetStatName(CSimulationMethodBase.enuSimulationStat.enuNetProfit) & "|" & sCurrency & "12346", asRows)
        Assert.Contains(CSimulationMethodBase.GetStatName(CSimulationMethodBase.enuSimulationStat.enuNumberOfTrades) & "|40", asRows)
        Assert.Contains(CSimulationMethodBase.GetStatName(CSimulationMethodBase.enuSimulationStat.enuHR) & "|" & (55.5).ToString("0.0") & "%", asRows)
        Assert.Contains("Risk|" & (14.4).ToString("0.0"), asRows)
        Assert.Contains("Mode|Equal", asRows)
    End Sub

    <Fact>
    Public Sub WithoutStatisticsTheListSaysSo()
        Dim oList As New OSUtility.ctlListBoxOwnerDrawn()
        oList.Add("left over", "")
        CSimulationMethodBase.DisplayStatistics(oList, Nothing)
        ' Nothing clears the earlier row and leaves only the message, between blank lines.
        Assert.Equal(vbNewLine & "No stats to display!|" & vbNewLine, oList.ToString("|"))
    End Sub

End Class
