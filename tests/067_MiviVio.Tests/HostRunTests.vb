''' <summary>
''' The money-management methods through the host stand-in, as its equity run sizes each order: each
''' order closes the position of the order before it at its own price, and the run keeps the figures
''' the methods read (equity, closed trades, winners and losers, their average and largest loss, optimal f).
''' </summary>
Public Class HostRunTests

    Private Shared Function HostMain(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(nExpected, Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' Closes 10, 20, 25, 20; orders long (rating 300000), short (rating 500000), long, short: the
    ''' trades move +10, -5 and -5 a share. The optimal f of +10 and -5 maximises (1 + 2f)(1 - f): 0.25.
    ''' </summary>
    <Fact>
    Public Sub TheHostSizesEachOrderFromTheRunSoFar()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "mivivio_host_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Try
            Dim sBars As String = Path.Combine(sDir, "bars.csv")
            File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume", "2024-03-01,10,10,10,10,1000", "2024-03-04,20,20,20,20,1000", "2024-03-05,25,25,25,25,1000", "2024-03-06,20,20,20,20,1000"})
            File.WriteAllLines(Path.Combine(sDir, "bars.orders.csv"), {"2024-03-01,Long,300000", "2024-03-04,Short,500000", "2024-03-05,Long", "2024-03-06,Short"})
            Dim sLibrary As String = GetType(CSimulationPercentOfEquity).Assembly.Location

            ' 5000 buys 500 shares at 10, sold at 20: 5 % of 105000.
            Dim sOut As String = HostMain(0, "run", sLibrary, "CSimulationPercentOfEquity", sBars, "% of Equity=5")
            Assert.Contains("position unit enuDollars", sOut)
            Assert.Contains("order 1 2024-03-01 long at 10: 5000", sOut)
            Assert.Contains("order 2 2024-03-04 short at 20: 5250", sOut)
            ' f is 0 (nothing invested) until a loss has closed; then 100000 x 0.25.
            sOut = HostMain(0, "run", sLibrary, "CSimulationOptimalF", sBars)
            Assert.Contains("order 2 2024-03-04 short at 20: 0", sOut)
            Assert.Contains("order 3 2024-03-05 long at 25: 25000", sOut)
            ' 8000 until 2 trades have closed: 800 shares +8000, 400 shares -2000; equity 106000, so
            ' (1/2 - (1/2) / (8000 / 2000)) x 0.5 x 106000 / 2000 = 9.9375.
            sOut = HostMain(0, "run", sLibrary, "CSimulationKelly", sBars, "Average Equity=8000", "Number of Periods Average=2")
            Assert.Contains("order 2 2024-03-04 short at 20: 8000", sOut)
            Assert.Contains("order 3 2024-03-05 long at 25: 9.9375", sOut)
            ' 100 shares first; 101000 is 2 steps of 500 up (200 shares), 200 x -5 brings it back to
            ' 100000 (100), 100 x -5 one step down (50).
            sOut = HostMain(0, "run", sLibrary, "CSimulationSizeToEquity", sBars, "Equity Step=500")
            Assert.Contains("position unit enuShares", sOut)
            Assert.Contains("order 2 2024-03-04 short at 20: 200", sOut)
            Assert.Contains("order 4 2024-03-06 short at 20: 50", sOut)
            ' The line through (100000, 100) and (500000, 500): 300 at 300000, 0 without a rating.
            sOut = HostMain(0, "run", sLibrary, "CSimulationNNTradeSize", sBars)
            Assert.Contains("order 1 2024-03-01 long at 10: 300", sOut)
            Assert.Contains("order 3 2024-03-05 long at 25: 0", sOut)
            ' 4 % at 300000 (4000 buys 400 shares, +4000), 6 % of 104000 at 500000.
            sOut = HostMain(0, "run", sLibrary, "CSimulationNNPercentOfEquity", sBars)
            Assert.Contains("order 2 2024-03-04 short at 20: 6240", sOut)
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

End Class
