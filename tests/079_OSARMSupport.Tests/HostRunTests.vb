''' <summary>
''' The host stand-in's list command on this library, and the parameter checks run rests on.
''' </summary>
Public Class HostRunTests

    <Fact>
    Public Sub ListShowsEachPluginWithItsParameters()
        ' The leading number is the outcome the tests expect from the host: 0 for a normal run
        ' here, 2 for the rejected parameters below.
        Dim sOut As String = ARMSupportTests.Host(0, "list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSARMSupport.CSystemsLib\s+ID 214, ""ARM Support Systems and Indicators""", sOut)
        ' The parentheses are escaped because this is a regex, and \s+ lets each parameter with
        ' its default sit on its own line or column.
        Assert.Matches("system\s+OSARMSupport.CSystemGAPB\s+""Gap Breakout \(ARM3R5\)"" \(GAP-A\)\s+Min Gap Size = 1.5\s+Max Gap Size = 8\s+ATR Periods = 8", sOut)
        Assert.Matches("system\s+OSARMSupport.CSystemMarketTiming\s+""Market Timing System"" \(MTS\)\s+Periods = 100\s+Bandwidth = 1.5", sOut)
        Assert.Matches("indicator\s+OSARMSupport.CMarketIndicator\s+""Market Timing Indicator"" \(MTI\)", sOut)
        Assert.Matches("stop\s+OSARMSupport.CStopsNSP_NNTrailingProfit\s+""NN NSP Trailing Profit Stop"" \(NN NSP Trailing Profit Stop\)\s+Threshold = 4\s+Mid Cushion \(NN = 50\) = 2", sOut)
        ' (?m)^ counts only lines that begin with the kind, so the totals of 5 systems and 8
        ' indicators also cover plug-ins not matched one by one above.
        Assert.Equal(5, Text.RegularExpressions.Regex.Matches(sOut, "(?m)^system ").Count)
        Assert.Equal(8, Text.RegularExpressions.Regex.Matches(sOut, "(?m)^indicator ").Count)
    End Sub

    <Fact>
    Public Sub MarketTimingRejectsANegativeBandwidth()
        ' Bars are from ARMSupportTests.TrendBars; the check fails before any bar is used.
        Dim sOut As String = ARMSupportTests.HostRun(2, "CSystemMarketTiming", ARMSupportTests.TrendBars(), "Bandwidth=-1")
        Assert.Contains("parameters not valid: Bandwidth cannot be less than zero.", sOut)
    End Sub

    <Fact>
    Public Sub BadBarRejectsAMultiplierBelowOne()
        Dim sOut As String = ARMSupportTests.HostRun(2, "CBadBar", ARMSupportTests.TrendBars(), "Multiplier=0.5")
        Assert.Contains("parameters not valid: Parameter value cannot be less than one.", sOut)
    End Sub

End Class
