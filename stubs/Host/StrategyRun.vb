''' <summary>
''' Runs strategy blocks the way the host runs a strategy: through the voting engine of the blocks' library (its
''' CVotingEngineLib), which the host starts (error log, licence object, InitVotingEngine / WaitInitVotingEngine) on its
''' installation: the libraries the engine loads in Dlls (those beside the blocks' library, the indicator library as
''' OSIndicators.dll) and the plug-ins of a Plugins folder beside the bars. The blocks named (joined by "+") form one
''' strategy, each block taking the signals of the one before it, or of the blocks "ID.Inputs=" names in their order (a
''' branch of the flowchart: "B3.Inputs=B2,B1"); the strategy file is NAME.ots beside the bars file
''' NAME.csv (made when missing), each block keeping its settings there under its ID B1, B2... Parameters are the names of a
''' block's parameter list joined by dots ("MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=5"). As the strategy manager
''' loads a strategy, the host's script IDE compiles its scripts (a Filter block's conditions). Each block's tracks and
''' voted signals are printed, and the trades of an orders block. The last block's signals are the vote line the host
''' hands a chart's indicators (ChartVoteLine) and the voting signals the host application answers (VotingSignals).
''' </summary>
Public Module StrategyRun

    Friend Function Run(ByVal oAssembly As Assembly, ByVal asBlocks() As String, ByVal sBars As String, ByVal asParams() As String) As Integer
        RunOnBarsFile(oAssembly, asBlocks, sBars, asParams)
        Return 0
    End Function

    ''' <summary>The blocks run and printed on the bars of the file sBars, with the strategy NAME.ots beside it.</summary>
    Private Function RunOnBarsFile(ByVal oAssembly As Assembly, ByVal asBlocks() As String, ByVal sBars As String, ByVal asParams() As String) As CVotingSignalsBase
        Return RunStrategy(oAssembly, asBlocks, CBarsDP.FromCsv(sBars), Path.GetDirectoryName(Path.GetFullPath(sBars)), Path.ChangeExtension(Path.GetFullPath(sBars), ".ots"), asParams, True)
    End Function

    ''' <summary>
    ''' The voting signals of the strategy (the blocks joined by "+", with the settings of the strategy file sStrategy and
    ''' the parameters asParams, as Run takes them) run on the bars (the files beside them in sFolder) by the voting engine
    ''' of sEngine, as Run runs it: the last block's signals. Nothing is printed.
    ''' </summary>
    Public Function VotingSignals(ByVal sEngine As String, ByVal sBlocks As String, ByVal oDP As CBarsDP, ByVal sFolder As String, ByVal sStrategy As String, ByVal asParams() As String) As CVotingSignalsBase
        Return RunStrategy(LoadLibrary(sEngine), sBlocks.Split("+"c), oDP, sFolder, sStrategy, asParams, False)
    End Function

    ''' <summary>
    ''' The vote line of the chart's strategy, which the host hands the indicators of the chart: the strategy named by the
    ''' parameter "Chart Strategy=&lt;engine assembly&gt;:&lt;blocks&gt;" (the blocks joined by "+", as Run takes them), run on
    ''' the bars as Run runs it, is the last block's signals. The plug-in's parameters are those of asParams it has; the
    ''' others are the strategy's. Nothing where no chart strategy is named.
    ''' </summary>
    Friend Function ChartVoteLine(ByVal oPlottable As CPlottableBase, ByVal sBars As String, ByRef asParams() As String) As CVoteLineBase
        Const CHART_STRATEGY As String = "Chart Strategy="
        Dim sStrategy As String = asParams.FirstOrDefault(Function(s) s.Trim().StartsWith(CHART_STRATEGY, StringComparison.OrdinalIgnoreCase))
        If sStrategy Is Nothing Then Return Nothing
        sStrategy = sStrategy.Trim().Substring(CHART_STRATEGY.Length)
        Dim nColon As Integer = sStrategy.LastIndexOf(":"c)
        If nColon <= 0 Then Throw New HostException("expected Chart Strategy=<engine assembly>:<blocks>, not '" & sStrategy & "'")
        Dim sEngine As String = sStrategy.Substring(0, nColon).Trim()

        Dim asNames() As String = Enumerable.Range(0, oPlottable.NumParameters).Select(Function(i) oPlottable.ParameterName(i)).ToArray()
        Dim asOwn() As String = asParams.Where(Function(s) s.LastIndexOf("="c) > 0 AndAlso asNames.Contains(s.Substring(0, s.LastIndexOf("="c)).Trim(), StringComparer.OrdinalIgnoreCase)).ToArray()
        Dim asStrategy() As String = asParams.Where(Function(s) Not asOwn.Contains(s) AndAlso Not s.Trim().StartsWith(CHART_STRATEGY, StringComparison.OrdinalIgnoreCase)).ToArray()
        asParams = asOwn
        Return RunOnBarsFile(LoadLibrary(sEngine), sStrategy.Substring(nColon + 1).Split("+"c), sBars, asStrategy)
    End Function

    ''' <summary>
    ''' Runs the blocks as a strategy on the bars (the files beside them in sFolder), printing what each produced where
    ''' bPrint; the last block's signals.
    ''' </summary>
    Private Function RunStrategy(ByVal oAssembly As Assembly, ByVal asBlocks() As String, ByVal oDP As CBarsDP, ByVal sFolder As String, ByVal sStrategy As String, ByVal asParams() As String, ByVal bPrint As Boolean) As CVotingSignalsBase
        Dim tEngine As Type = oAssembly.GetTypes().FirstOrDefault(Function(t) t.Name = "CVotingEngineLib")
        If tEngine Is Nothing Then Throw New HostException(oAssembly.GetName().Name & " holds no voting engine (CVotingEngineLib) to run its strategy blocks")
        ' No one is at the screen: the blocks' message boxes are written out and answered.
        CHostMessageBoxes.Answer()
        ' One point of the bars is one unit of profit.
        oDP.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        StartEngine(oAssembly, tEngine, sFolder)
        ' The option data of the symbols, from the files beside the bars.
        OSUtility.modUtilityMain.goOptionsTelvoDexager = CHostOptionsManager.Create(sFolder)
        ' The blocks get the bars as the host's data provider for a strategy: the engine's own.
        Dim oEngineDP As COTDPBase = EngineDP(tEngine, oDP)

        ' The strategy's results (what its blocks keep per symbol, such as a system's optimised parameters), as the engine
        ' keeps them (CStrategyMain: its results manager on the host's results database).
        Dim oResults As Object = ResultsManager(tEngine, sStrategy)
        Dim tSettings As TypeAnalyzeSettings
        ' The back test the strategy is rated on (the Performance block's ranking) runs over all the bars, with no forward test.
        tSettings.dBTFixedStartDate = oDP.Date(0)
        tSettings.dBTFixedEndDate = oDP.Date(oDP.NumRec - 1)
        tSettings.dBTEndDate = tSettings.dBTFixedEndDate
        tSettings.dStatsDate = tSettings.dBTFixedEndDate
        tSettings.bFloatingForwadTest = True
        Dim oBefore As CVotingSignalsBase = Nothing
        Dim colUsed As New HashSet(Of String)
        ' The blocks' signals by ID, and the inputs of a block that takes more than the block before it, in the order the
        ' flowchart links them (the first input first): "B4.Inputs=B2,B1".
        Dim colDone As New Dictionary(Of String, CVotingSignalsBase)(StringComparer.OrdinalIgnoreCase)
        Dim colInputs As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)
        For Each sPair As String In asParams.Where(Function(s) Text.RegularExpressions.Regex.IsMatch(s, "^\s*B\d+\s*\.\s*Inputs\s*=", Text.RegularExpressions.RegexOptions.IgnoreCase))
            colInputs(sPair.Substring(0, sPair.IndexOf("."c)).Trim()) = sPair.Substring(sPair.IndexOf("="c) + 1).Split(","c).Select(Function(s) s.Trim()).ToArray()
            colUsed.Add(sPair)
        Next
        If bPrint Then Console.WriteLine("strategy {0} on {1}: {2} bars {3}..{4}", Path.GetFileName(sStrategy), oDP.Symbol & ".csv", oDP.NumRec, oDP.DateText(0), oDP.DateText(oDP.NumRec - 1))
        ' The host has the script IDE up: a block's scripts (a Filter block's conditions) are made as it loads.
        Dim oIDE As ICIDE = ScriptIDE(tEngine)
        Dim aoBlocks As New List(Of CStrategyBlockBase)
        For nBlock As Integer = 0 To asBlocks.Length - 1
            Dim sProgID As String = tEngine.Namespace & "." & asBlocks(nBlock).Trim()
            Dim oBlock As CStrategyBlockBase = CType(tEngine.InvokeMember("CreateStrategyBlock", BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {oAssembly.Location, sProgID}), CStrategyBlockBase)
            If oBlock Is Nothing Then Throw New HostException("the engine made no strategy block " & sProgID)
            oBlock.UniqueID = "B" & (nBlock + 1)
            ' A new block's settings table in the strategy, as the strategy maker adds it.
            Call New OSUtility.CIni(sStrategy, oBlock.UniqueID).Dispose()
            oBlock.LoadSettings(sStrategy, "", "", "")
            SetParameters(oBlock, asParams, colUsed)
            aoBlocks.Add(oBlock)
        Next
        CompileStrategy(oIDE, sStrategy, aoBlocks)
        For Each oBlock As CStrategyBlockBase In aoBlocks
            Dim aoInputs() As CVotingSignalsBase = If(oBefore Is Nothing, {}, {oBefore})
            If colInputs.ContainsKey(oBlock.UniqueID) Then
                aoInputs = colInputs(oBlock.UniqueID).Select(Function(s) If(colDone.ContainsKey(s), colDone(s), Nothing)).ToArray()
                If aoInputs.Contains(Nothing) Then Throw New HostException("the inputs of " & oBlock.UniqueID & " are blocks before it: " & String.Join(", ", colDone.Keys))
            End If
            Dim oSignals As CVotingSignalsBase = CType(Activator.CreateInstance(oAssembly.GetType(tEngine.Namespace & ".CVotingSignals"),
                                                        New Object() {oBlock.UniqueID, oBlock.HasVote, oBlock.HasTracks, oBlock.HasFilters, aoInputs.Length}), CVotingSignalsBase)
            ' As the engine runs a block (CStrategyMain.AnalyzeTree): its first child's signals seed its own.
            For nInput As Integer = 0 To aoInputs.Length - 1
                If nInput = 0 Then aoInputs(0).CopyTo(oSignals, True, True, True)
                oSignals.ChildSignals(nInput) = aoInputs(nInput)
            Next
            Dim oResult As CVotingResultBase = CType(oResults.GetResult(oBlock.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType), CVotingResultBase)
            oBlock.Analyze(oEngineDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, Nothing, oResult, oSignals, Nothing, Nothing)
            If bPrint Then PrintSignals(oBlock, oSignals, oDP, tSettings.dBTEndDate)
            oBefore = oSignals
            colDone(oBlock.UniqueID) = oSignals
        Next
        Dim asUnused() As String = asParams.Where(Function(s) Not colUsed.Contains(s)).ToArray()
        If asUnused.Length > 0 Then Throw New HostException("no block has the parameter " & String.Join(", ", asUnused))
        Return oBefore
    End Function

    ''' <summary>
    ''' The script IDE of the engine's library (OSVBA's CIDE.GetInstance, which compiles the user's scripts as it comes up);
    ''' Nothing where the engine uses none.
    ''' </summary>
    Private Function ScriptIDE(ByVal tEngine As Type) As ICIDE
        Dim oName As AssemblyName = tEngine.Assembly.GetReferencedAssemblies().FirstOrDefault(Function(n) n.Name = "OSVBA")
        If oName Is Nothing Then Return Nothing
        Return CType(Assembly.Load(oName).GetType("OSVBA.CIDE").InvokeMember("GetInstance", BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, Nothing), ICIDE)
    End Function

    ''' <summary>
    ''' As the strategy manager loads a strategy: its scripts' project (the strategy's name) is compiled when the IDE finds it
    ''' older than the blocks' settings (the latest, to the second), and the scripts bind to the new build. Compile errors
    ''' are the user's and stop the run.
    ''' </summary>
    Private Sub CompileStrategy(ByVal oIDE As ICIDE, ByVal sStrategy As String, ByVal aoBlocks As List(Of CStrategyBlockBase))
        If oIDE Is Nothing Then Return
        Dim sName As String = Path.GetFileNameWithoutExtension(sStrategy)
        Dim dSettings As Date = OSUtility.modDBUtils.RoundDateToSeconds(aoBlocks.Max(Function(o) o.SettingsDate))
        Dim sErrors As String = ""
        If Not CBool(CObj(oIDE).MustCompileProject(sName, enuVBACompileProject.enuCompileStrategies, True, dSettings, New List(Of String))) Then Return
        If Not oIDE.Compile(enuVBACompileProject.enuCompileStrategies, sName, False, False, False, False, dSettings, sErrors) Then
            Throw New HostException("compile errors in strategy " & sName & ": " & sErrors)
        End If
    End Sub

    ''' <summary>
    ''' The bars as the voting engine's data provider (its CDP), made as the engine clones one
    ''' (CVotingEngineLib.CloneDP): set up on the bars' symbol, timeframe, trade calendar and data
    ''' provider manager, then given copies of the bars as they are.
    ''' </summary>
    Friend Function EngineDP(ByVal tEngine As Type, ByVal oBars As CBarsDP) As COTDPBase
        Dim oDP As COTDPBase = CType(Activator.CreateInstance(tEngine.Assembly.GetType(tEngine.Namespace & ".CDP")), COTDPBase)
        oDP.Initialize(oBars.Symbol, oBars.Country, oBars.Exchange, oBars.SymbolType, oBars.TickSize, oBars.Period, oBars.TradePeriodPC, oBars.GetDPMgr(), oBars.COTCmdtyData(), oBars.SeasonalityData(), True)
        oDP.ProfitData = oBars.ProfitData
        oDP.OptionData = oBars.OptionData
        oDP.AddBarsToDP(oBars.NumRec, CType(oBars.ArrOpen().Clone(), Single()), CType(oBars.ArrHigh().Clone(), Single()), CType(oBars.ArrLow().Clone(), Single()),
                        CType(oBars.ArrClose().Clone(), Single()), CType(oBars.ArrVolume().Clone(), Single()), CType(oBars.ArrDate().Clone(), Date()),
                        CType(oBars.ArrOpenInt.Clone(), Single()), False, True)
        Return oDP
    End Function

    ''' <summary>
    ''' The bars as the host gives them to a plug-in whose library is built on the voting engine (references the
    ''' assembly of CVotingEngineLib): the engine's data provider, which such plug-ins may cast to; else the bars as read.
    ''' The host runs such a plug-in with its engine started (unless one is already), the library among the engine's
    ''' plug-ins.
    ''' </summary>
    Friend Function PluginDP(ByVal oPlugin As Object, ByVal oBars As CBarsDP) As COTDPBase
        Dim oLibrary As Assembly = oPlugin.GetType().Assembly
        For Each oName As AssemblyName In oLibrary.GetReferencedAssemblies()
            Dim tEngine As Type = Nothing
            Try
                tEngine = Assembly.Load(oName).GetType(oName.Name & ".CVotingEngineLib")
            Catch ex As FileNotFoundException
            End Try
            If tEngine IsNot Nothing Then
                If modMain.goIVotingEngineLib Is Nothing Then StartEngine(tEngine.Assembly, tEngine, Nothing, oLibrary)
                Return EngineDP(tEngine, oBars)
            End If
        Next
        Return oBars
    End Function

    ''' <summary>
    ''' The engine's results manager (OSDataStoreAPI's CResultsMgr, beside the engine's library) for the strategy, on the
    ''' results database of the host's profile (User\Results\Host.otr), which the host opens once.
    ''' </summary>
    Private Function ResultsManager(ByVal tEngine As Type, ByVal sStrategy As String) As Object
        If OSUtility.modUtility.goDBResults() Is Nothing Then Call New OSUtility.CUtility().InitializeResults("Host")
        Dim tManager As Type = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(tEngine.Assembly.Location), "OSDataStoreAPI.dll")).GetType("OSDataStoreAPI.CResultsMgr")
        Return Activator.CreateInstance(tManager, New Object() {Path.Combine(OSUtility.modAppUtils.UserAppPath, "Results"), Path.GetFileNameWithoutExtension(sStrategy), OSUtility.modUtility.goDBResults()})
    End Function

    Private mbEngineStarted As Boolean

    Private Sub StartEngine(ByVal oAssembly As Assembly, ByVal tEngine As Type, ByVal sBarsFolder As String, Optional ByVal oPlugin As Assembly = Nothing)
        If mbEngineStarted Then Return
        Dim sApp As String = Path.Combine(Path.GetTempPath(), "Host." & Process.GetCurrentProcess().Id)
        Dim sLibraries As String = Path.GetDirectoryName(oAssembly.Location)
        Directory.CreateDirectory(Path.Combine(sApp, "Dlls"))
        Directory.CreateDirectory(Path.Combine(sApp, "Plugins"))
        ' The folder is the run's: it goes when the process (or the test's application domain) that ran the engine ends.
        Dim oRemove As EventHandler = Sub() If Directory.Exists(sApp) Then Directory.Delete(sApp, True)
        AddHandler AppDomain.CurrentDomain.ProcessExit, oRemove
        AddHandler AppDomain.CurrentDomain.DomainUnload, oRemove
        ' The user folder as installed, with its scripts' folder (the script IDE, which may have come up on another user
        ' folder, compiles there).
        Directory.CreateDirectory(Path.Combine(sApp, "User", "VBA", "Temp"))
        For Each sDll As String In Directory.GetFiles(sLibraries, "*.dll")
            File.Copy(sDll, Path.Combine(sApp, "Dlls", Path.GetFileName(sDll)), True)
        Next
        If File.Exists(Path.Combine(sLibraries, "OSIndi.dll")) Then File.Copy(Path.Combine(sLibraries, "OSIndi.dll"), Path.Combine(sApp, "Dlls", "OSIndicators.dll"), True)
        If oPlugin IsNot Nothing Then File.Copy(oPlugin.Location, Path.Combine(sApp, "Plugins", oPlugin.GetName().Name & ".nsl.dll"), True)
        If sBarsFolder IsNot Nothing AndAlso Directory.Exists(Path.Combine(sBarsFolder, "Plugins")) Then
            For Each sPlugin As String In Directory.GetFiles(Path.Combine(sBarsFolder, "Plugins"))
                File.Copy(sPlugin, Path.Combine(sApp, "Plugins", Path.GetFileName(sPlugin)), True)
            Next
        End If
        OSUtility.modAppUtils.AppPath = sApp
        ' A plug-in keeps the host's user folder (where its strategies are).
        If oPlugin Is Nothing Then OSUtility.modAppUtils.UserAppPath = Path.Combine(sApp, "User") Else Directory.CreateDirectory(OSUtility.modAppUtils.UserAppPath)
        ' The profile the host has open.
        OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(Path.Combine(sApp, "User", "Host.otp"), "INI")
        ' The profile's strategy manager (which the blocks ask about their strategy), where none is open: it holds no strategy.
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = CType(Activator.CreateInstance(oAssembly.GetType(tEngine.Namespace & ".CStrategyManager")), OSUtility.IStrategyManager)

        Dim oEngine As Object = Activator.CreateInstance(tEngine)
        oEngine.InitError(Path.GetTempPath(), "Host.log")
        modOTError.SilentReport = True
        ' The licence object: the host answers none of its questions, so only what needs no licence is authorized.
        oEngine.Initialize()
        oEngine.InitVotingEngine(sApp)
        oEngine.WaitInitVotingEngine()
        ' The host's trade-plan and fulcrum managers, and its brokerage folder (the blocks make Brokerage.otd there).
        Directory.CreateDirectory(Path.Combine(OSUtility.modAppUtils.UserAppPath, "Brokerage"))
        oEngine.SetTradePlanManager(CHostTradePlanManager.Create())
        oEngine.SetFulcrumManager(CHostFulcrumManager.Create())
        mbEngineStarted = True
    End Sub

    ''' <summary>
    ''' Sets the values named in the block's parameter list, converted to the list's field types.
    ''' </summary>
    Private Sub SetParameters(ByVal oBlock As CStrategyBlockBase, ByVal asParams() As String, ByVal colUsed As HashSet(Of String))
        Dim colList As New SortedList
        Dim colValues As New SortedList
        oBlock.GetParameterList(colList)
        For Each sPair As String In asParams
            Dim nEquals As Integer = sPair.LastIndexOf("="c)
            If nEquals <= 0 Then Throw New HostException("'" & sPair & "' is not name=value")
            Dim asPath() As String = sPair.Substring(0, nEquals).Split("."c).Select(Function(s) s.Trim()).ToArray()
            Dim colTypes As SortedList = colList
            Dim colSet As SortedList = colValues
            For nLevel As Integer = 0 To asPath.Length - 1
                If colTypes Is Nothing OrElse Not colTypes.ContainsKey(asPath(nLevel)) Then Exit For
                If nLevel = asPath.Length - 1 Then
                    colSet(asPath(nLevel)) = FieldValue(sPair.Substring(nEquals + 1).Trim(), colTypes(asPath(nLevel)), sPair)
                    colUsed.Add(sPair)
                Else
                    If Not colSet.ContainsKey(asPath(nLevel)) Then colSet(asPath(nLevel)) = New SortedList
                    colSet = CType(colSet(asPath(nLevel)), SortedList)
                    colTypes = TryCast(colTypes(asPath(nLevel)), SortedList)
                End If
            Next
        Next
        If colValues.Count > 0 Then oBlock.SetParameters(colValues, False)
    End Sub

    Private Function FieldValue(ByVal sValue As String, ByVal oType As Object, ByVal sPair As String) As Object
        Try
            Select Case CType(oType, enuFieldType)
                Case enuFieldType.enuFieldTypeBoolean : Return Boolean.Parse(sValue)
                Case enuFieldType.enuFieldTypeLong : Return Integer.Parse(sValue, CultureInfo.InvariantCulture)
                Case enuFieldType.enuFieldTypeDouble, enuFieldType.enuFieldTypeSingle : Return Double.Parse(sValue, CultureInfo.InvariantCulture)
                Case Else : Return sValue
            End Select
        Catch ex As FormatException
            Throw New HostException("'" & sPair & "': the value is not a " & CType(oType, enuFieldType).ToString())
        Catch ex As InvalidCastException
            Throw New HostException("'" & sPair & "' names a group of parameters, not one")
        End Try
    End Function

    Private Sub PrintSignals(ByVal oBlock As CStrategyBlockBase, ByVal oSignals As CVotingSignalsBase, ByVal oDP As CBarsDP, ByVal dBTEndDate As Date)
        Dim anSig(), anRec() As Integer
        Dim atPattern() As TypePatternSystemInfo = Nothing
        Dim nPeriodicity As enuPeriodicity = oDP.Periodicity
        Dim nCompression As Short = oDP.Compression
        Console.WriteLine("block {0} {1} ""{2}"" ({3}):", oBlock.UniqueID, oBlock.GetType().Name, oBlock.Name(), String.Join("; ", oBlock.Description().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)))
        ' A block without tracks of its own holds those of its first child.
        For nTrack As Integer = 0 To If(oBlock.HasTracks, oSignals.NumTracks(nPeriodicity, nCompression), 0) - 1
            Dim sName As String = Nothing
            Dim bPassed, bForced As Boolean
            Dim nTrackPeriodicity As enuPeriodicity
            Dim nTrackCompression As Short
            Dim nColor As Integer
            anSig = Nothing : anRec = Nothing
            Dim nNum As Integer = oSignals.TrackSignals(nPeriodicity, nCompression, nTrack, sName, bPassed, bForced, nTrackPeriodicity, nTrackCompression, anSig, anRec, atPattern, nColor)
            Dim tStats As TypeSysStats
            oSignals.TrackStatistics(nPeriodicity, nCompression, nTrack, dBTEndDate, tStats)
            Console.WriteLine("  track {0}: {1} signals{2}", sName, nNum, If(tStats.resParm Is Nothing OrElse tStats.resParm.Length = 0, "", ", parameters " & String.Join(", ", tStats.resParm.Select(Function(f) f.ToString(CultureInfo.InvariantCulture)))))
            For nItem As Integer = 0 To nNum - 1
                Console.WriteLine("    {0}  rec {1,4}  {2}", oDP.DateText(anRec(nItem)), anRec(nItem), SignalText(anSig(nItem)))
            Next
        Next
        If oBlock.HasVote Then
            Dim anLongScore(), anShortScore() As Short
            anSig = Nothing : anRec = Nothing
            Dim nNum As Integer = CType(oSignals, CVoteLineBase).VotedSignals(nPeriodicity, nCompression, anSig, anRec, atPattern, anLongScore, anShortScore)
            Console.WriteLine("  voted: {0} signals", Math.Max(nNum, 0))
            For nItem As Integer = 0 To nNum - 1
                Console.WriteLine("    {0}  rec {1,4}  {2}", oDP.DateText(anRec(nItem)), anRec(nItem), SignalText(anSig(nItem)))
            Next
            ' The trades of an orders block: each entry and exit bar with its price.
            Dim aoOrders() As COrderStrategy = Nothing
            Dim nOrders As Integer = CType(oSignals, CVoteLineBase).GetOrders(nPeriodicity, nCompression, aoOrders)
            If nOrders > 0 Then Console.WriteLine("  trades: {0}", nOrders)
            For nItem As Integer = 0 To nOrders - 1
                With aoOrders(nItem)
                    Console.WriteLine("    {0,-5}  entry {1}  rec {2,4}  {3}  exit {4}  rec {5,4}  {6}", If(.bLong, "Long", "Short"), oDP.DateText(.nEntryRec), .nEntryRec,
                                      .fEntryValue.ToString(CultureInfo.InvariantCulture), oDP.DateText(.nExitRec), .nExitRec, .fExitValue.ToString(CultureInfo.InvariantCulture))
                End With
            Next
            ' The orders that made the trades (a trade plan's): each fill with its trade, step, quantity, price and what filled it.
            Dim nFills As Integer = If(aoOrders, {}).Take(Math.Max(nOrders, 0)).Sum(Function(o) If(o.aoOrderTradePlan Is Nothing, 0, o.aoOrderTradePlan.Length))
            If nFills > 0 Then Console.WriteLine("  orders: {0}", nFills)
            For nItem As Integer = 0 To nOrders - 1
                For Each oFill As COrderTradePlan In If(aoOrders(nItem).aoOrderTradePlan, {})
                    Console.WriteLine("    trade {0}  step {1}  {2}  {3,3}  {4}  {5}", nItem + 1, oFill.nStep + 1, oFill.dDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
                                      oFill.fQuantity.ToString(CultureInfo.InvariantCulture), oFill.fPrice.ToString(CultureInfo.InvariantCulture), oFill.sCondition)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The signal's direction (its enuSignals bits) and its whole code; an exit the stops mark in other bits by its code.
    ''' </summary>
    Private Function SignalText(ByVal nSignal As Integer) As String
        If (nSignal And 7) = 0 Then Return "(" & nSignal & ")"
        Return CType(nSignal And 7, enuSignals).ToString() & " (" & nSignal & ")"
    End Function

End Module
