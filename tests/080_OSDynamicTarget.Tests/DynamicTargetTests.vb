<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Dynamic Profit library run as the host runs it (stubs/Host), on swings made here: closes
''' from 100 up 2 a bar to 140 (rec 19), down 2 a bar to 100 (rec 39), five times over (peaks on
''' recs 19, 59 ... 179, troughs on recs 39, 79 ... 159); each bar opens at its close and spans
''' half a point either side, so the true range (the ATR) is 2.5.
''' </summary>
Public Class DynamicTargetTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSDynamicTargetTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single = 100
        For nRec As Integer = 0 To 199
            fClose += If((nRec \ 20) Mod 2 = 0, 2, -2)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(nRec), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return Host({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub ListShowsTheLibraryItsIndicatorsAndStops()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSDynamicTarget.CSystemsLib\s+ID 234, ""Dynamic Profit""", sOut)
        For Each sName As String In {"""Pivot Direction Indicator"" (PD)", """Pivot Target Indicator"" (PT)", """Predicted Target""",
                                     """Custom Target""", """Dynamic Eights Stop""", """Ratio Loss Stop"""}
            Assert.Contains(sName, sOut)
        Next
    End Sub

    ''' <summary>
    ''' A pivot is confirmed when the close moves 1 ATR (2.5) back from the extreme: the peak of rec
    ''' 99 (140) on rec 101 (136 under 137.5; rec 100's 138 is not), the trough of rec 119 on rec
    ''' 121. The line reads 0 until the pivot history holds two pivots of each kind.
    ''' </summary>
    <Fact>
    Public Sub PivotDirectionTurnsOnTheBarAPivotIsConfirmed()
        Dim sOut As String = Run("CPivotDirection")
        Assert.Contains("2020-01-20  0" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-04-10  0" & vbLf & "  2020-04-11  -1" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-04-30  -1" & vbLf & "  2020-05-01  1" & vbLf, sOut.Replace(vbCrLf, vbLf))
    End Sub

End Class
