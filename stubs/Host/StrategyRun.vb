''' <summary>
''' Runs strategy blocks the way the host runs a strategy: through the voting engine of the blocks' library (its
''' CVotingEngineLib), which the host starts (error log, licence object, InitVotingEngine / WaitInitVotingEngine) on its
''' installation: the libraries the engine loads in Dlls (those beside the blocks' library, the indicator library as
''' OSIndicators.dll) and the plug-ins of a Plugins folder beside the bars. The blocks named (joined by "+") form one
''' strategy, each block taking the signals of the one before it; the strategy file is NAME.ots beside the bars file
''' NAME.csv (made when missing), each block keeping its settings there under its ID B1, B2... Parameters are the names of a
''' block's parameter list joined by dots ("MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=5"). Each block's tracks and
''' voted signals are printed, and the trades of an orders block.
''' </summary>
Friend Module StrategyRun

    Friend Function Run(ByVal oAssembly As Assembly, ByVal asBlocks() As String, ByVal sBars As String, ByVal asParams() As String) As Integer
        Dim tEngine As Type = oAssembly.GetTypes().FirstOrDefault(Function(t) t.Name = "CVotingEngineLib")
        If tEngine Is Nothing Then Throw New HostException(oAssembly.GetName().Name & " holds no voting engine (CVotingEngineLib) to run its strategy blocks")
        Dim oDP As CBarsDP = CBarsDP.FromCsv(sBars)
        ' One point of the bars is one unit of profit.
        oDP.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        StartEngine(oAssembly, tEngine, Path.GetDirectoryName(Path.GetFullPath(sBars)))

        Dim sStrategy As String = Path.ChangeExtension(Path.GetFullPath(sBars), ".ots")
        Dim tSettings As TypeAnalyzeSettings
        ' The back test the strategy is rated on (the Performance block's ranking) runs over all the bars, with no forward test.
        tSettings.dBTFixedStartDate = oDP.Date(0)
        tSettings.dBTFixedEndDate = oDP.Date(oDP.NumRec - 1)
        tSettings.dBTEndDate = tSettings.dBTFixedEndDate
        tSettings.dStatsDate = tSettings.dBTFixedEndDate
        tSettings.bFloatingForwadTest = True
        Dim oBefore As CVotingSignalsBase = Nothing
        Dim colUsed As New HashSet(Of String)
        Console.WriteLine("strategy {0} on {1}: {2} bars {3}..{4}", Path.GetFileName(sStrategy), Path.GetFileName(sBars), oDP.NumRec, oDP.DateText(0), oDP.DateText(oDP.NumRec - 1))
        For nBlock As Integer = 0 To asBlocks.Length - 1
            Dim sProgID As String = tEngine.Namespace & "." & asBlocks(nBlock).Trim()
            Dim oBlock As CStrategyBlockBase = CType(tEngine.InvokeMember("CreateStrategyBlock", BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {oAssembly.Location, sProgID}), CStrategyBlockBase)
            If oBlock Is Nothing Then Throw New HostException("the engine made no strategy block " & sProgID)
            oBlock.UniqueID = "B" & (nBlock + 1)
            ' A new block's settings table in the strategy, as the strategy maker adds it.
            Call New OSUtility.CIni(sStrategy, oBlock.UniqueID).Dispose()
            oBlock.LoadSettings(sStrategy, "", "", "")
            SetParameters(oBlock, asParams, colUsed)

            Dim oSignals As CVotingSignalsBase = CType(Activator.CreateInstance(oAssembly.GetType(tEngine.Namespace & ".CVotingSignals"),
                                                        New Object() {oBlock.UniqueID, oBlock.HasVote, oBlock.HasTracks, oBlock.HasFilters, If(oBefore Is Nothing, 0, 1)}), CVotingSignalsBase)
            ' As the engine runs a block (CStrategyMain.AnalyzeTree): its first child's signals seed its own.
            If oBefore IsNot Nothing Then
                oBefore.CopyTo(oSignals, True, True, True)
                oSignals.ChildSignals(0) = oBefore
            End If
            oBlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals, Nothing, Nothing)
            PrintSignals(oBlock, oSignals, oDP, tSettings.dBTEndDate)
            oBefore = oSignals
        Next
        Dim asUnused() As String = asParams.Where(Function(s) Not colUsed.Contains(s)).ToArray()
        If asUnused.Length > 0 Then Throw New HostException("no block has the parameter " & String.Join(", ", asUnused))
        Return 0
    End Function

    Private mbEngineStarted As Boolean

    Private Sub StartEngine(ByVal oAssembly As Assembly, ByVal tEngine As Type, ByVal sBarsFolder As String)
        If mbEngineStarted Then Return
        Dim sApp As String = Path.Combine(Path.GetTempPath(), "Host." & Process.GetCurrentProcess().Id)
        Dim sLibraries As String = Path.GetDirectoryName(oAssembly.Location)
        Directory.CreateDirectory(Path.Combine(sApp, "Dlls"))
        Directory.CreateDirectory(Path.Combine(sApp, "Plugins"))
        Directory.CreateDirectory(Path.Combine(sApp, "User"))
        For Each sDll As String In Directory.GetFiles(sLibraries, "*.dll")
            File.Copy(sDll, Path.Combine(sApp, "Dlls", Path.GetFileName(sDll)), True)
        Next
        If File.Exists(Path.Combine(sLibraries, "OSIndi.dll")) Then File.Copy(Path.Combine(sLibraries, "OSIndi.dll"), Path.Combine(sApp, "Dlls", "OSIndicators.dll"), True)
        If Directory.Exists(Path.Combine(sBarsFolder, "Plugins")) Then
            For Each sPlugin As String In Directory.GetFiles(Path.Combine(sBarsFolder, "Plugins"))
                File.Copy(sPlugin, Path.Combine(sApp, "Plugins", Path.GetFileName(sPlugin)), True)
            Next
        End If
        OSUtility.modAppUtils.AppPath = sApp
        OSUtility.modAppUtils.UserAppPath = Path.Combine(sApp, "User")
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
