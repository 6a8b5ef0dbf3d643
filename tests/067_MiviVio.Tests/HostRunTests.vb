''' <summary>
''' The money-management methods through the host stand-in, as its portfolio run sizes each order.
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

    <Fact>
    Public Sub TheHostSizesEachOrderWithTheMethodsParameters()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "mivivio_host_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Try
            Dim sBars As String = Path.Combine(sDir, "bars.csv")
            File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume", "2024-03-01,10,11,9,10.5,1000", "2024-03-04,10.5,12,10,11.5,1200", "2024-03-05,11.5,12,11,11.75,900"})
            File.WriteAllLines(Path.Combine(sDir, "bars.orders.csv"), {"2024-03-01,Long", "2024-03-05,Short"})

            Dim sOut As String = HostMain(0, "run", GetType(CSimulationPercentOfEquity).Assembly.Location, "CSimulationPercentOfEquity", sBars, "% of Equity=5")
            Assert.Contains("position unit enuDollars", sOut)
            Assert.Contains("order 1 2024-03-01 long at 10.5: 5000", sOut)
            Assert.Contains("order 2 2024-03-05 short at 11.75: 5000", sOut)

            sOut = HostMain(0, "run", GetType(CSimulationPercentOfEquity).Assembly.Location, "CSimulationSizeToEquity", sBars, "Base Units=250")
            Assert.Contains("position unit enuShares", sOut)
            Assert.Contains("order 2 2024-03-05 short at 11.75: 250", sOut)
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

End Class
