<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the Turtle library run as the host runs it (stubs/Host "run"), on bars made here:
''' flat at 100 for 30 bars, up 1 a bar to 130 (bar 59), down 1 a bar to 90 (bar 99), up again to
''' 120; every bar spans half a point either side of its close.
''' </summary>
Public Class TurtleTests

    Friend Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTurtleTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 129
            fClose = If(i < 30, 100, If(i < 60, 100 + (i - 29), If(i < 100, 130 - (i - 59), 90 + (i - 99))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Runs Host.exe run on this library and returns what it printed; the exit code must be nExpected.
    ''' </summary>
    Friend Shared Function HostRun(ByVal sClass As String, ByVal nExpected As Integer, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Dim asArgs As New List(Of String) From {"run", GetType(CTurtleDualSMA).Assembly.Location, sClass, MakeBars()}
        asArgs.AddRange(asParams)
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Host.Program.Main(asArgs.ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

End Class
