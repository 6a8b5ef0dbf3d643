''' <summary>
''' The option indicators on option data the host reads from NAME.options.csv beside the bars file
''' (stubs/Host). The stock closes at 100 every day from 2020-01-01; on day n the calls trade
''' 1000 + 10n (open interest 20000 + 100n), the puts 500 + 10n (10000 + 100n); call volatility
''' 0.2, put volatility 0.3, interest 5%. Option values are Black-Scholes on 360-day years,
''' worked out by hand: at the money with 10 days left a call is worth 1.3994 (d1 0.0583) and a
''' put 1.9245 (d1 0.0528); the call and put contracts of Jan 1 (strike 100, the March 20
''' expiration after the roll past January's and the one month on) are worth 4.287 and 5.0427
''' with 79 days left.
''' </summary>
Public Class HostOptionDataTests

    Private Shared Function Run(ByVal sClass As String, Optional ByVal nCallVolume As Integer = -1) As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "OSOptionSupportTwoHostData")
        Directory.CreateDirectory(sFolder)
        Dim oBars As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim oOptions As New List(Of String) From {"Date,CallVolume,PutVolume,CallOI,PutOI,CallIV,PutIV,Rate"}
        For n As Integer = 0 To 29
            Dim dDay As Date = New Date(2020, 1, 1).AddDays(n)
            oBars.Add(String.Format("{0:yyyy-MM-dd},100,101,99,100,1000", dDay))
            oOptions.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{4},0.2,0.3,0.05", dDay, If(nCallVolume < 0, 1000 + 10 * n, nCallVolume), 500 + 10 * n, 20000 + 100 * n, 10000 + 100 * n))
        Next
        Dim sBars As String = Path.Combine(sFolder, "OPT.csv")
        File.WriteAllLines(sBars, oBars)
        File.WriteAllLines(Path.Combine(sFolder, "OPT.options.csv"), oOptions)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Theory>
    <InlineData("CCallVolume", "  2020-01-03  1020")>
    <InlineData("CPutVolume", "  2020-01-03  520")>
    <InlineData("CCallOI", "  2020-01-03  20200")>
    <InlineData("CPutOI", "  2020-01-03  10200")>
    <InlineData("CPutCallRatio", "  2020-01-03  0.5098")>
    <InlineData("CImpliedVolatility", "  2020-01-03  0.25")>
    <InlineData("CTheoreticalCall", "  2020-01-03  1.3994")>
    <InlineData("CTheoreticalPut", "  2020-01-03  1.9245")>
    <InlineData("CCallValue", "  2020-01-01  4.287")>
    <InlineData("CPutValue", "  2020-01-01  5.0427")>
    Public Sub IndicatorReadsTheOptionData(ByVal sClass As String, ByVal sLine As String)
        Dim sOut As String = Run(sClass)
        Assert.Contains("GetEntryFilterData: one array for long and short" & vbLf, sOut)
        Assert.Contains(sLine & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' 520 puts against 20 million calls on Jan 3: a ratio of 0.000026, which the host prints in four
    ''' significant digits rather than as 0.
    ''' </summary>
    <Fact>
    Public Sub SmallRatiosKeepTheirDigits()
        Assert.Contains("  2020-01-03  2.6E-05" & vbLf, Run("CPutCallRatio", 20000000))
    End Sub

End Class
