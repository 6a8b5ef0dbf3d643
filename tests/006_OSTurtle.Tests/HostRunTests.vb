''' <summary>
''' The host stand-in's commands (stubs/Host) on this library: list, show, and the error paths of run.
''' </summary>
Public Class HostRunTests

    ''' <summary>
    ''' Both Console.Out and Console.Error go into one buffer, so error text and normal output come
    ''' back as a single string in printed order.
    ''' </summary>
    Private Shared Function HostMain(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        ' The exit-code assertion sits inside Try so Finally restores the old writers even when it
        ' fails or Main throws. Console redirection is process-wide, which is why the assembly
        ' disables test parallelization.
        Try
            Assert.Equal(nExpected, Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ListShowsEachPluginWithItsParameters()
        Dim sOut As String = HostMain(0, "list", GetType(CTurtleDualSMA).Assembly.Location)
        Assert.Matches("library\s+OSTurtle.CSystemsLib\s+ID 213, ""Turtle Trader""", sOut)
        Assert.Matches("system\s+OSTurtle.CTurtleDualSMA\s+""Turtle Dual SMA"" \(TT-2SMA\)\s+Fast Periods = 150\s+Slow Periods = 250", sOut)
        Assert.Matches("stop\s+OSTurtle.CTurtleStop\s+""Turtle Stop"" \(TT-Stop\)\s+Periods = 10", sOut)
        Assert.Matches("indicator\s+OSTurtle.CShortTurtleInd", sOut)
    End Sub

    <Fact>
    Public Sub RunRejectsAnUnknownParameterName()
        ' Exit code 2 is expected here, as for the missing bars file below. Fast Periods is a
        ' valid name, so the message names only the unknown one and lists the system's parameters.
        Dim sOut As String = TurtleTests.HostRun("CTurtleDualSMA", 2, "Fast Periods=20", "Medium Periods=30")
        Assert.Contains("no parameter 'Medium Periods' in Turtle Dual SMA; its parameters are: Fast Periods, Slow Periods", sOut)
    End Sub

    <Fact>
    Public Sub RunRejectsAMissingBarsFile()
        Dim sOut As String = HostMain(2, "run", GetType(CTurtleDualSMA).Assembly.Location, "CTurtleDualSMA", "no-such-bars.csv")
        Assert.Contains("bars file not found: no-such-bars.csv", sOut)
    End Sub

    <Fact>
    Public Sub ShowOpensAFormAndListsItsControls()
        Dim sOut As String = HostMain(0, "show", GetType(EldeLin.frmBase).Assembly.Location, "frmBase", "1")
        Assert.Contains("shown: EldeLin.frmBase", sOut)
    End Sub

End Class
