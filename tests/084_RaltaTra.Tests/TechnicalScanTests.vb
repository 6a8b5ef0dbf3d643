Imports OSUtility

''' <summary>
''' Technical scans as the scan-list tree runs them with the vendor's data selected: the bars of the symbols stand in the
''' file database, the scan reads them from the price-history cache into a provider the host's data provider manager
''' creates, and the list's formula is compiled by the script IDE (060) and evaluated on each symbol's last bar.
''' </summary>
Public Class TechnicalScanTests

    ''' <summary>Daily bars from 1 Sep 2026 (weekdays) with the closes given; open, high and low around them.</summary>
    Private Shared Function BarsOf(ByVal afClose() As Single) As TypeBar()
        Dim atBars(afClose.Length - 1) As TypeBar
        Dim dDate As Date = #9/1/2026#
        For i As Integer = 0 To afClose.Length - 1
            Do While dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday
                dDate = dDate.AddDays(1)
            Loop
            atBars(i).dDate = dDate
            atBars(i).tQuote.SetQuote(afClose(i), afClose(i) + 1, afClose(i) - 1, afClose(i), 1000)
            dDate = dDate.AddDays(1)
        Next
        Return atBars
    End Function

    Private Shared Function Closes(ByVal nBars As Integer, ByVal fnClose As Func(Of Integer, Single)) As Single()
        Return Enumerable.Range(0, nBars).Select(fnClose).ToArray()
    End Function

    ''' <summary>
    ''' The engine with the symbols' bars in its database (the installed history), the vendor's data selected (a full
    ''' scan from the cache), the host's data provider manager and indicator library, and the IDE up.
    ''' </summary>
    Private Shared Function StartEngine(ByVal oBars As Dictionary(Of String, Single()), Optional ByVal dLastComplete As Date = Nothing) As EngineSetup
        Dim oEngine As New EngineSetup(oBars.Keys.ToArray())
        For Each oSymbol As KeyValuePair(Of String, Single()) In oBars
            goDBCD.SaveHistory(New TypeSymbol(oSymbol.Key, "US", "NYSE", enuSymbolType.enuSymbolTypeStock), BarsOf(oSymbol.Value), oSymbol.Value.Length, False)
        Next
        If dLastComplete <> Nothing Then goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock) = dLastComplete
        goGlobals.OmniDataFeedSelected = True
        modGeneral.InitializeGlobals(True, False, True)
        ' The host's indicator library serves the data engine and the script language alike.
        Dim oIndiLib As New OSIndi.CIndicatorLib
        oEngine.DataLib.Initialize(oEngine.AppFolder, oEngine.DataRoot, New Host.CHostDPMgr(oEngine.DataRoot), oIndiLib, Nothing)
        OSLanguage._modIndicators._Initialize(oIndiLib)
        ' The compiler's references, where the IDE looks for them (the host's Dlls folder).
        Directory.CreateDirectory(Path.Combine(oEngine.AppFolder, "Dlls"))
        For Each sDll As String In {"EldeLin.dll", "OSLanguage.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sDll), Path.Combine(oEngine.AppFolder, "Dlls", sDll), True)
        Next
        ' The IDE with its editor, which reads the script functions of the language library it is given.
        OSVBA.modVBA.InitializeReferences({"\Dlls\OSLanguage.dll"}, {"\Dlls\OSLanguage.dll"})
        OSVBA.modGlobals.goIDE = Nothing
        OSVBA.CIDE.GetInstance().InitializeEditorControl()
        Return oEngine
    End Function

    Private Shared Function Scan(ByVal sFormula As String) As String()
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(goSymbolListManager.Folders.Item(0), ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.AddStartList(oList, "2"))
        oList.CriteriaRules.AddRule_TechnicalFormula(sFormula)
        oList.SortCriteria = Nothing
        Dim sErrors As String = ""
        Assert.True(oLanraFen.AnalyzeList(oList, True, sErrors), sErrors)
        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        Assert.True(oList.GetSymbols(atSymbols, nNumSymbols, True))
        Dim asPassed As New List(Of String)
        For nIndex As Integer = 0 To nNumSymbols - 1
            asPassed.Add(atSymbols(nIndex).sSymbol)
        Next
        asPassed.Sort()
        Return asPassed.ToArray()
    End Function

    <Fact>
    Public Sub TechnicalScanKeepsTheStocksClosingAboveTheir20DayAverage()
        Dim oBars As New Dictionary(Of String, Single())
        ' Last close 159, average of the last 20 closes 149.5: passes.
        oBars("AAA") = Closes(60, Function(i) 100 + i)
        ' Last close 141, average 150.5: fails.
        oBars("BBB") = Closes(60, Function(i) 200 - i)
        ' Rising to 154, then five closes of 140: average (140 + ... + 154 + 5 * 140) / 20 = 145.25 above 140: fails.
        oBars("CCC") = Closes(60, Function(i) If(i < 55, 100 + i, 140))
        ' Flat at 50, last close 51: average 50.05 below 51: passes.
        oBars("DDD") = Closes(60, Function(i) If(i < 59, 50, 51))
        Try
            Dim oEngine As EngineSetup = StartEngine(oBars)
            Assert.Equal(New String() {"AAA", "DDD"}, Scan("C > MovingAverageSimple(20)"))
            ' The scan read the bars from the price-history cache it built from the database.
            Assert.True(File.Exists(Path.Combine(oEngine.DataRoot, "US", COneHistoryFile.GetCacheFileName(enuSymbolType.enuSymbolTypeStock))))
        Finally
            goGlobals.OmniDataFeedSelected = False
        End Try
    End Sub

    ''' <summary>A stock whose bars stop more calendar days before the last complete date than the filter allows is not evaluated.</summary>
    <Fact>
    Public Sub TechnicalScanLeavesOutStocksWhoseBarsStopTooLongBeforeTheLastCompleteDate()
        Dim oBars As New Dictionary(Of String, Single())
        ' Both rise, so both close above their average; AAA's 60 bars end on Mon 23 Nov 2026, BBB's 55 on Mon 16 Nov.
        oBars("AAA") = Closes(60, Function(i) 100 + i)
        oBars("BBB") = Closes(55, Function(i) 100 + i)
        Try
            StartEngine(oBars, #11/23/2026#)
            goGlobals.OmniScanFilterTradingDays = 2
            Assert.Equal(New String() {"AAA"}, Scan("C > MovingAverageSimple(20)"))
        Finally
            goGlobals.OmniDataFeedSelected = False
            goGlobals.OmniScanFilterTradingDays = 0
        End Try
    End Sub

End Class
