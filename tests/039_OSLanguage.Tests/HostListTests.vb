' The script functions share one run context, so the test classes of this assembly run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Symbol lists and the library listing as the host stand-in gives them (stubs/Host): InList asks
' the data provider manager, which reads LIST.txt beside the bars file.
Public Class HostListTests

    <Fact>
    Public Sub InListMarksEveryBarOfASymbolInTheList()
        LanguageTests.Start(Nothing)
        Dim oDP As CBarsDP = LanguageTests.MakeBars()
        File.WriteAllLines(Path.Combine(Path.GetTempPath(), "WATCH39.txt"), {"AAA", "tst39"})
        _modMain._PushObjects(enumVBAScriptType.enuIndicator, oDP)
        Dim afIn() As Single = _modMain.InList("WATCH39", "TST39")
        Dim afOut() As Single = _modMain.InList("WATCH39", "BBB")
        _modMain._PopObjects()
        Assert.Equal(30, afIn.Length)
        Assert.All(afIn, Sub(f) Assert.Equal(-1.0F, f))
        Assert.All(afOut, Sub(f) Assert.Equal(0.0F, f))
    End Sub

    ''' <summary>
    ''' The library's only plug-in class, the indicator wrapper, needs the script it wraps: the host
    ''' cannot create it, so the listing leaves it out and ends without an error.
    ''' </summary>
    <Fact>
    Public Sub ListSkipsTheWrapperItCannotCreate()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"list", GetType(CIndicatorWrapper).Assembly.Location}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.DoesNotContain("CIndicatorWrapper", oOut.ToString())
    End Sub

End Class
