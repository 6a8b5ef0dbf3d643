''' <summary>
''' RS1 Smooth Strength against its reference symbol, which the host reads from $SPX.csv beside the
''' bars file (stubs/Host).
''' </summary>
Public Class HostSymbolTests

    ''' <summary>
    ''' $SPX is flat at 100; the stock closes at 100 to rec 39 and at 110 from rec 40, one a day from
    ''' 2020-01-01. In return units the strength is the stock's 10-bar average over its average 20
    ''' bars before, divided by the same for $SPX (1): 105 / 100 on rec 44, 110 / 100 on rec 49.
    ''' </summary>
    <Fact>
    Public Sub SmoothStrengthComparesWithTheReferenceFile()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "OSRS1HostSymbol")
        Directory.CreateDirectory(sFolder)
        Dim oIndex As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim oStock As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For n As Integer = 0 To 69
            Dim dDay As Date = New Date(2020, 1, 1).AddDays(n)
            oIndex.Add(String.Format("{0:yyyy-MM-dd},100,101,99,100,1000", dDay))
            oStock.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, If(n < 40, 100, 110), If(n < 40, 101, 111), If(n < 40, 99, 109)))
        Next
        File.WriteAllLines(Path.Combine(sFolder, "$SPX.csv"), oIndex)
        Dim sBars As String = Path.Combine(sFolder, "STOCK.csv")
        File.WriteAllLines(sBars, oStock)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CRS1SmoothStrength).Assembly.Location, "CRS1SmoothStrength", sBars}))
        Finally
            Console.SetOut(oOld)
        End Try
        Dim sOut As String = oOut.ToString().Replace(vbCr, "")
        Assert.Contains("Reference Symbol=$SPX", sOut)
        Assert.Contains("  2020-02-14  1.05" & vbLf, sOut)
        Assert.Contains("  2020-02-19  1.1" & vbLf, sOut)
    End Sub

End Class
