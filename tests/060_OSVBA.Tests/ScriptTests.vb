''' <summary>
''' Scripts written by the user, translated and compiled by the IDE and run by the host (stubs/Host) as an indicator and
''' as a system; the IDE's windows; the compile's error path. The host's folders are made here: its application folder
''' with the suite's libraries in Dlls (the compiler's references) and its user folder with the scripts.
''' </summary>
Public Class ScriptTests

    ''' <summary>
    ''' The process id in the folder name keeps test runs in different processes out of each other's
    ''' folders.
    ''' </summary>
    Private Shared ReadOnly msRoot As String = Path.Combine(Path.GetTempPath(), "OSVBA.Tests." & Process.GetCurrentProcess().Id)
    Private Shared ReadOnly msBars As String = Path.Combine(msRoot, "bars.csv")
    ''' <summary>
    ''' The scripts live under User\VBA\Indicators and User\VBA\Systems.
    ''' </summary>
    Private Shared ReadOnly msIndicator As String = Path.Combine(msRoot, "User", "VBA", "Indicators", "MyAvg.txt")
    Private Shared ReadOnly msSystem As String = Path.Combine(msRoot, "User", "VBA", "Systems", "MyRise.txt")

    ''' <summary>
    ''' Runs once, before the first test. It copies the libraries into Dlls, where the compiler
    ''' takes its references, and points AppPath and UserAppPath at the test folders.
    ''' </summary>
    Shared Sub New()
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(msRoot, "Dlls"))
        For Each sDll As String In {"EldeLin.dll", "OSLanguage.dll"}
            File.Copy(Path.Combine(sBin, sDll), Path.Combine(msRoot, "Dlls", sDll), True)
        Next
        modAppUtils.AppPath = msRoot
        modAppUtils.UserAppPath = Path.Combine(msRoot, "User")
        ' The host's data engine, which the forms keep their settings through.
        Call New CUtility().SetDBEngine(New DAO.DBEngine())
        Directory.CreateDirectory(Path.GetDirectoryName(msIndicator))
        Directory.CreateDirectory(Path.GetDirectoryName(msSystem))

        ' The weighted mean of this bar's close and the last one.
        File.WriteAllText(msIndicator, "#Indicator" & vbCrLf & "#Param ""Weight"", 2" & vbCrLf & "Return (C * Weight + C[1]) / (Weight + 1)" & vbCrLf)
        ' Long after two rising closes, out on a falling one.
        File.WriteAllText(msSystem, "#System" & vbCrLf & "If C > C[1] AndAlso C[1] > C[2] Then" & vbCrLf & "    Signal = LongSignal" & vbCrLf &
                          "ElseIf C < C[1] Then" & vbCrLf & "    Signal = ExitSignal" & vbCrLf & "End If" & vbCrLf)
        ' Open, high, low and close are equal on each bar, with closes 10 11 13 12 14 15 15 13.
        ' The dates skip a weekend, so the bars are recs 0 to 7.
        File.WriteAllLines(msBars, {"Date,Open,High,Low,Close,Volume",
                                    "2024-01-01,10,10,10,10,100", "2024-01-02,11,11,11,11,100", "2024-01-03,13,13,13,13,100",
                                    "2024-01-04,12,12,12,12,100", "2024-01-05,14,14,14,14,100", "2024-01-08,15,15,15,15,100",
                                    "2024-01-09,15,15,15,15,100", "2024-01-10,13,13,13,13,100"})
    End Sub

    ''' <summary>
    ''' Out and Error go to one writer, so the returned text holds both. The Finally puts the
    ''' console writers back even when Main throws or the exit code assertion fails.
    ''' </summary>
    Private Shared Function HostMain(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared ReadOnly Property Library As String
        Get
            ' The library passed to the host is the assembly that holds CIDE.
            Return GetType(CIDE).Assembly.Location
        End Get
    End Property

    <Fact>
    Public Sub IndicatorScriptRunsThroughTheHost()
        ' The class argument carries the script's path and two flags; with no parameter given,
        ' Weight keeps its #Param default of 2.
        Dim sOut As String = HostMain(0, "run", Library, "CVBAIndicator(" & msIndicator & ",False,False)", msBars)

        Assert.Contains("indicator ""MyAvg"" (OSVBA.CVBAIndicator)", sOut)
        Assert.Contains("parameters: Weight=2", sOut)
        ' (2 * 11 + 10) / 3, (2 * 13 + 11) / 3 ... ; the first bar has no bar before it.
        Assert.Matches("2024-01-01\s+0\r?\n\s+2024-01-02\s+10\.6667\r?\n\s+2024-01-03\s+12\.3333\r?\n\s+2024-01-04\s+12\.3333\r?\n\s+2024-01-05\s+13\.3333\r?\n\s+2024-01-08\s+14\.6667\r?\n\s+2024-01-09\s+15\r?\n\s+2024-01-10\s+13\.6667", sOut)
    End Sub

    <Fact>
    Public Sub IndicatorScriptTakesItsParameterFromTheHost()
        ' The trailing "Weight=1" replaces the default 2: (11 + 10) / 2 = 10.5 and (13 + 11) / 2 =
        ' 12.
        Dim sOut As String = HostMain(0, "run", Library, "CVBAIndicator(" & msIndicator & ",False,False)", msBars, "Weight=1")

        Assert.Contains("parameters: Weight=1", sOut)
        Assert.Matches("2024-01-02\s+10\.5\r?\n\s+2024-01-03\s+12\r?\n", sOut)
    End Sub

    <Fact>
    Public Sub SystemScriptSignalsThroughTheHost()
        ' Tracing the script: rec 2 (13 > 11 > 10) goes long and rec 3 (12 < 13) exits. Rec 4 (14
        ' > 12, but 12 < 13) does nothing. Rec 5 (15 > 14 > 12) goes long, rec 6 (15 = 15) does
        ' nothing and rec 7 (13 < 15) exits, which makes four signals.
        Dim sOut As String = HostMain(0, "run", Library, "CVBASystem(" & msSystem & ")", msBars)

        Assert.Contains("system ""MyRise"" (OSVBA.CVBASystem)", sOut)
        Assert.Matches("CreateSignals: 4 signals\r?\n\s+2024-01-03\s+rec\s+2\s+enuSignalsLong\r?\n\s+2024-01-04\s+rec\s+3\s+enuSignalsExit\r?\n\s+2024-01-08\s+rec\s+5\s+enuSignalsLong\r?\n\s+2024-01-10\s+rec\s+7\s+enuSignalsExit", sOut)
    End Sub

    <Fact>
    Public Sub ScriptWithASyntaxErrorFailsToCompileAndNamesItsLine()
        Dim sBad As String = Path.Combine(Path.GetDirectoryName(msIndicator), "Broken.txt")
        Dim sErrors As String = Nothing
        Dim oIDE As CIDE = CIDE.GetInstance()
        File.WriteAllText(sBad, "#Indicator" & vbCrLf & "Dim f As Single" & vbCrLf & "f = C *" & vbCrLf & "Return f" & vbCrLf)
        Try
            Assert.False(oIDE.Compile(enuVBACompileProject.enuCompileGlobal, "", False, False, False, True, Date.MinValue, sErrors))
            Assert.Contains("Broken", sErrors)
            Assert.Contains("Line: 3;", sErrors)
        Finally
            File.Delete(sBad)
        End Try
        ' With the broken script gone the same compile succeeds; sErrors is passed as the message
        ' so a failure shows the log.
        Assert.True(oIDE.Compile(enuVBACompileProject.enuCompileGlobal, "", False, False, False, True, Date.MinValue, sErrors), sErrors)
    End Sub

    <Fact>
    Public Sub TheCompileErrorsNameTheFailedScriptAndItsLine()
        Dim sBad As String = Path.Combine(Path.GetDirectoryName(msIndicator), "Broken.txt")
        Dim sErrors As String = Nothing
        File.WriteAllText(sBad, "#Indicator" & vbCrLf & "Dim f As Single" & vbCrLf & "f = C *" & vbCrLf & "Return f" & vbCrLf)
        Try
            Assert.False(CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileGlobal, "", False, False, False, True, Date.MinValue, sErrors))
        Finally
            File.Delete(sBad)
        End Try
        ' The same log ending in a blank line.
        Dim aoErrors() As CIDE.VBAErrorMsg = CIDE.GetFailedFileVBAErrorMsg(sErrors & vbNewLine)
        ' The trailing blank line adds no error entry: exactly one is parsed.
        Assert.Equal(1, aoErrors.Length)
        Assert.Equal("Broken.txt", aoErrors(0).sName)
        Assert.Equal(3, aoErrors(0).nLine)
    End Sub

    ' Without notice, and with it for a kind of script no subscriber knows by name (a quick indicator, as a failed build
    ' deletes it).
    <Fact>
    Public Sub DeletingAScriptReportsThatItWasDeleted()
        EldeLin.modMain.goMouse = New Host.CHostMouse()
        EldeLin.modMain.goProcess = New Host.CHostProcess()
        Dim oIDE As CIDE = CIDE.GetInstance()
        ' The QuickIndicators folder is made here, since the shared constructor creates only
        ' Indicators and Systems.
        Dim sScript As String = Path.Combine(msRoot, "User", "VBA", "QuickIndicators", "Quick1.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(sScript))
        Try
            File.WriteAllText(sScript, "Return C" & vbCrLf)
            Assert.True(oIDE.DeleteScript("Quick1", enumVBAScriptType.enuQuickIndicator, "", False))
            Assert.False(File.Exists(sScript))

            ' The file is written again so that the second deletion has something to remove.
            File.WriteAllText(sScript, "Return C" & vbCrLf)
            Assert.True(oIDE.DeleteScript("Quick1", enumVBAScriptType.enuQuickIndicator, "", True))
            Assert.False(File.Exists(sScript))
        Finally
            File.Delete(sScript)
        End Try
    End Sub

    <Fact>
    Public Sub FormulaBuilderAndIdeOpen()
        ' "show" opens a form by its class name. The output lists its type, caption and controls.
        Dim sOut As String = HostMain(0, "show", Library, "frmFormulaBuilder", "1")
        Assert.Contains("shown: OSVBA.frmFormulaBuilder ""Formula Builder""", sOut)
        Assert.Contains("TextEditorControl", sOut)
        Assert.Contains("ComboBox cmbTimeframe", sOut)

        sOut = HostMain(0, "show", Library, "frmIDE", "1")
        Assert.Contains("shown: OSVBA.frmIDE ""OmniLanguage IDE""", sOut)
    End Sub

    <Fact>
    Public Sub ChoosingATimeframeMakesItTheFormulasTimeframe()
        Dim oDaily As New CPeriod(enuPeriodicity.enuPeriodDaily, 1)
        Dim oWeekly As New CPeriod(enuPeriodicity.enuPeriodWeekly, 1)
        Using oForm As New frmFormulaBuilder()
            ' Daily is given as the current timeframe, so the combo starts at index 0.
            oForm.InitializeWithTimeframes("Formula Builder", "C > O", False, New List(Of CPeriod) From {oDaily, oWeekly}, oDaily, False,
                                           enuTradingSession.enuRTH, Editor.Enums.UserType.EndUser)
            Dim cmbTimeframe As ComboBox = CType(oForm.Controls.Find("cmbTimeframe", True)(0), ComboBox)
            Assert.Equal(0, cmbTimeframe.SelectedIndex)
            Assert.Same(oDaily, oForm.Timeframe)

            ' Changing the selection makes the form's Timeframe the weekly object itself, not an
            ' equal copy.
            cmbTimeframe.SelectedIndex = 1

            Assert.Same(oWeekly, oForm.Timeframe)
        End Using
    End Sub

End Class
