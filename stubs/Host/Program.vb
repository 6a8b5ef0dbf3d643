'-------------------------------------------------------------------------------
' Host: stands in for the host trading program that loads the suite's plug-in libraries
' (systems, indicators, stops, strategy blocks, forms). It does the host's part and no more:
' it supplies the bars (CBarsDP, read from a CSV file, with the files beside it) and the no-op
' goMouse/goProcess, and drives each plug-in through the interface the host calls (IOTSystem,
' INSIndicator, INSStops, CPatternBase, CSimulationMethodBase) with OSIndi's CIndicatorLib,
' OSUtility's CSignals and OSGraphs' CSystemPlot, whose
' drawing calls it records in place of a chart (CPlotRecorder), on a chart that answers only
' the geometry plug-ins ask of it (CHostChart). Strategy blocks it runs as a strategy through
' their library's own voting engine (StrategyRun), and an indicator it hands the vote line of the
' chart's strategy run so ("Chart Strategy="). It authorizes no product and leaves CSecurity
' as it is.
'
'   Host.exe list <assembly>
'   Host.exe run <assembly> <class>[(constructor arguments)] <bars.csv> [name=value ...]
'   Host.exe show <assembly> <form or control class> [seconds]
'-------------------------------------------------------------------------------
Public Module Program

    Private Const USAGE As String = "usage: Host.exe list <assembly>" & vbLf &
        "       Host.exe run <assembly> <class>[(constructor arguments)] <bars.csv> [name=value ...]" & vbLf &
        "       Host.exe show <assembly> <form or control class> [seconds]"

    ''' <summary>
    ''' The first bar a stop is entered on when the host runs a stop on its own.
    ''' </summary>
    Private Const STOP_FIRST_ENTRY As Integer = 20

    ''' <summary>
    ''' Thrown for a fault in what the user asked for; Main prints its message and returns 2.
    ''' </summary>
    Public Class HostException
        Inherits Exception
        Public Sub New(ByVal sMessage As String)
            MyBase.New(sMessage)
        End Sub
    End Class

    Public Function Main(ByVal asArgs() As String) As Integer
        Try
            If asArgs.Length = 2 AndAlso asArgs(0) = "list" Then Return List(asArgs(1))
            If asArgs.Length >= 4 AndAlso asArgs(0) = "run" Then Return Run(asArgs(1), asArgs(2), asArgs(3), asArgs.Skip(4).ToArray())
            If (asArgs.Length = 3 OrElse asArgs.Length = 4) AndAlso asArgs(0) = "show" Then
                Return Show(asArgs(1), asArgs(2), If(asArgs.Length = 4, asArgs(3), Nothing))
            End If
            Console.Error.WriteLine(USAGE)
            Return 1
        Catch ex As HostException
            Console.Error.WriteLine("error: " & ex.Message)
            Return 2
        Catch ex As Exception
            ' A fault inside the plug-in or the libraries it calls.
            Console.Error.WriteLine("failed: " & ex.ToString())
            Return 3
        End Try
    End Function

#Region "list"

    Private Function List(ByVal sAssembly As String) As Integer
        Dim oAssembly As Assembly = LoadLibrary(sAssembly)
        Dim oType As Type

        For Each oType In PluginTypes(oAssembly)
            Dim sKind As String = KindOf(oType)
            Console.WriteLine("{0,-15}{1}", sKind & " ", oType.FullName)
            If sKind = "form" OrElse sKind = "control" Then Continue For

            Dim oObject As Object
            Try
                oObject = Activator.CreateInstance(oType)
            Catch ex As TargetInvocationException
                Console.WriteLine("               cannot be created: " & ex.InnerException.Message)
                Continue For
            End Try

            If TypeOf oObject Is CLibraryBase Then
                Dim oLib As CLibraryBase = CType(oObject, CLibraryBase)
                Console.WriteLine("               ID {0}, ""{1}""", oLib.LibraryID, oLib.Name)
            ElseIf TypeOf oObject Is CStrategyBlockBase Then
                Dim oBlock As CStrategyBlockBase = CType(oObject, CStrategyBlockBase)
                Console.WriteLine("               ""{0}"": {1}", oBlock.Name(), oBlock.Description())
            ElseIf TypeOf oObject Is CPlottableBase Then
                Dim oPlottable As CPlottableBase = CType(oObject, CPlottableBase)
                Dim nItem As Integer
                Console.WriteLine("               ""{0}"" ({1})", oPlottable.Name, oPlottable.ShortName)
                For nItem = 0 To oPlottable.NumParameters - 1
                    Console.WriteLine("               {0} = {1}", oPlottable.ParameterName(nItem), ParamText(oPlottable, nItem))
                Next
                For nItem = 0 To oPlottable.NumLines - 1
                    Console.WriteLine("               line {0}: {1}", nItem + 1, oPlottable.LineName(nItem))
                Next
            End If
        Next
        Return 0
    End Function

#End Region

#Region "run"

    Private Function Run(ByVal sAssembly As String, ByVal sClass As String, ByVal sBars As String, ByVal asParams() As String) As Integer
        Dim oAssembly As Assembly = LoadLibrary(sAssembly)
        ' A plug-in the host makes for a file (a script-backed indicator or system) is named with its
        ' constructor's arguments: "CVBAIndicator(/path/MyScript.txt,False,False)".
        Dim asArgs() As String = Nothing
        If sClass.EndsWith(")") AndAlso sClass.IndexOf("("c) > 0 Then
            asArgs = sClass.Substring(sClass.IndexOf("("c) + 1, sClass.Length - sClass.IndexOf("("c) - 2).Split(","c)
            sClass = sClass.Substring(0, sClass.IndexOf("("c))
        End If
        ' Strategy blocks (one, or several joined by "+") run as a strategy through their library's voting engine.
        If asArgs Is Nothing AndAlso sClass.Split("+"c).All(Function(s) KindOf(FindClass(oAssembly, s.Trim())) = "strategy block") Then
            Return StrategyRun.Run(oAssembly, sClass.Split("+"c), sBars, asParams)
        End If
        Dim oType As Type = If(asArgs Is Nothing, FindClass(oAssembly, sClass), FindClassWith(oAssembly, sClass, asArgs.Length))
        Dim sKind As String = KindOf(oType)
        If sKind = "form" OrElse sKind = "control" Then Throw New HostException(oType.Name & " is a " & sKind & "; use show")
        If sKind = "library" Then Throw New HostException(oType.Name & " is the library; list shows its classes")

        Dim oDP As CBarsDP = CBarsDP.FromCsv(sBars)
        InitLibraries(oAssembly)
        Dim oObject As Object = If(asArgs Is Nothing, Activator.CreateInstance(oType), CreateWith(oType, asArgs))

        Dim oPlottable As CPlottableBase = CType(oObject, CPlottableBase)
        ' No symbol of its own: the plug-in works on the chart's bars.
        oPlottable.SetSymbol("", "", "", enuSymbolType.enuSymbolTypeNotSet)
        ' An indicator is handed the vote line of the chart's strategy ("Chart Strategy=<engine assembly>:<blocks>").
        Dim oVoteLine As CVoteLineBase = If(sKind = "indicator", StrategyRun.ChartVoteLine(oPlottable, sBars, asParams), Nothing)
        SetParameters(oPlottable, asParams)

        Console.WriteLine("{0} ""{1}"" ({2}) on {3}: {4} bars {5}..{6}", sKind, oPlottable.Name, oType.FullName,
                          Path.GetFileName(sBars), oDP.NumRec, oDP.DateText(0), oDP.DateText(oDP.NumRec - 1))
        Console.WriteLine("parameters: " & String.Join(", ", Enumerable.Range(0, oPlottable.NumParameters).Select(
                          Function(i) oPlottable.ParameterName(i) & "=" & ParamText(oPlottable, i))))

        Dim oIndicators As CIndicatorLibBase = New OSIndi.CIndicatorLib()
        Dim oPlot As New CPlotRecorder(oDP)
        Select Case sKind
            Case "system"
                RunSystem(CType(oObject, IOTSystem), oDP, oIndicators, oPlot)
            Case "indicator"
                RunIndicator(CType(oObject, INSIndicator), oDP, oIndicators, oPlot, oVoteLine)
            Case "stop"
                RunStop(CType(oObject, INSStops), oDP, oIndicators, oPlot)
            Case "pattern"
                RunPattern(CType(oObject, CPatternBase), oDP, oIndicators, oPlot)
            Case "simulation method"
                CHostEquityRun.Run(CType(oObject, CSimulationMethodBase), oDP, sBars)
        End Select
        oPlot.Print(oDP)
        Return 0
    End Function

    ''' <summary>
    ''' The system gets all bars, those before the test as its warm-up; the host takes its signals
    ''' from the bar after the warm-up on.
    ''' </summary>
    Private Sub RunSystem(ByVal oSystem As IOTSystem, ByVal oDP As CBarsDP, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim oSignals As New OSUtility.CSignals()
        Dim nWarmup As Integer = Warmup(CType(oSystem, CPlottableBase))

        oSystem.CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
        Dim anRecs() As Integer = oSignals.ArrRecordNumbers
        Dim nInWarmup As Integer = Enumerable.Range(0, oSignals.NumberOfSignals).Count(Function(i) anRecs(i) < nWarmup)
        If nWarmup > 0 Then Console.WriteLine("warm-up: {0} bars, signals from rec {0} on", nWarmup)
        Console.WriteLine("CreateSignals: {0} signals", oSignals.NumberOfSignals - nInWarmup)
        PrintSignals(oSignals, oDP, nWarmup)

        oSystem.CreatePlot(oDP, New OSUtility.CSignals(), oIndicators, oPlot)
        Console.WriteLine("CreatePlot:")
    End Sub

    Private Sub RunIndicator(ByVal oIndicator As INSIndicator, ByVal oDP As CBarsDP, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oVoteLine As CVoteLineBase)
        Dim afLong() As Single = Nothing
        Dim afShort() As Single = Nothing
        Dim bSeparate As Boolean

        Dim oData As COTDPBase = StrategyRun.PluginDP(oIndicator, oDP)

        If oIndicator.GetEntryFilterData(oData, oIndicators, afLong, afShort, bSeparate) Then
            Console.WriteLine("GetEntryFilterData: " & If(bSeparate, "long, short", "one array for long and short"))
            ' An indicator's data may end before the last bar (COT data ends with its last report).
            For nRec As Integer = 0 To Math.Min(oDP.NumRec, afLong.Length) - 1
                Console.WriteLine("  {0}  {1}{2}", oDP.DateText(nRec), Num(afLong(nRec)), If(bSeparate, "  " & Num(afShort(nRec)), ""))
            Next
        Else
            Console.WriteLine("GetEntryFilterData: returned False")
        End If

        oIndicator.Plot(oData, oIndicators, oPlot, oVoteLine)
        Console.WriteLine("Plot:")
    End Sub

    ''' <summary>
    ''' The stop is run on a chain of trades: long from bar STOP_FIRST_ENTRY or the end of the
    ''' stop's warm-up, whichever is later, then each trade opens the next one the other way on the
    ''' bar after its exit, or after its entry where the stop finds no exit. Each entry gets one
    ''' CalculateExit that may run to the last bar; the trades with an exit and the first open one
    ''' of the last run without exit then go to CSignals for the stop's Plot. A run of trades
    ''' without exit prints its first and the range of entries it spans.
    ''' </summary>
    Private Sub RunStop(ByVal oStop As INSStops, ByVal oDP As CBarsDP, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim anLongAdvisor(oDP.NumRec - 1) As Short
        Dim anShortAdvisor(oDP.NumRec - 1) As Short
        Dim oSignals As New OSUtility.CSignals()
        Dim nEntry As Integer = Math.Max(STOP_FIRST_ENTRY, Warmup(CType(oStop, CPlottableBase)))
        Dim bLong As Boolean = True
        Dim nOpenEntry As Integer = -1
        Dim bOpenLong As Boolean

        Console.WriteLine("CalculateExit (close through stop: {0}):", oStop.UseClosePrice)
        Do While nEntry < oDP.NumRec
            Dim tExit As New INSStops.TypeExitInfo
            tExit.nExitBar = oDP.NumRec - 1
            oStop.CalculateExit(bLong, oDP, oIndicators, nEntry, oDP.Close(nEntry), oStop.UseClosePrice, anLongAdvisor, anShortAdvisor, tExit)

            Dim sTarget As String = If(tExit.fCurrentProfitLevel <> 0, ", target " & Num(tExit.fCurrentProfitLevel), "")
            If tExit.nSigExit = 0 Then
                If nOpenEntry < 0 Then
                    Console.WriteLine("  {0,-5} entry {1} (rec {2}) at {3}: no exit up to the last bar, level {4}{5}", If(bLong, "long", "short"), oDP.DateText(nEntry), nEntry, Num(oDP.Close(nEntry)), Num(tExit.fCurrentLossLevel), sTarget)
                    nOpenEntry = nEntry
                    bOpenLong = bLong
                End If
                nEntry += 1
                bLong = Not bLong
                Continue Do
            End If
            PrintNoExitRun(nOpenEntry, nEntry - 1)
            nOpenEntry = -1
            oSignals.AddSignal(If(bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), oDP.Close(nEntry), nEntry)
            Console.WriteLine("  {0,-5} entry {1} (rec {2}) at {3}: exit {4} (rec {5}) at level {6} [{7}]{8}", If(bLong, "long", "short"), oDP.DateText(nEntry), nEntry, Num(oDP.Close(nEntry)),
                              oDP.DateText(tExit.nExitBar), tExit.nExitBar, Num(tExit.fCurrentLossLevel), tExit.nSigExit, sTarget)
            oSignals.AddSignal(enuSignals.enuSignalsExit, tExit.nExitBar)
            nEntry = tExit.nExitBar + 1
            bLong = Not bLong
        Loop
        PrintNoExitRun(nOpenEntry, oDP.NumRec - 1)
        If nOpenEntry >= 0 Then oSignals.AddSignal(If(bOpenLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), oDP.Close(nOpenEntry), nOpenEntry)

        oStop.Plot(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor)
        Console.WriteLine("Plot:")
    End Sub

    ''' <summary>
    ''' As the host's pattern scan: the patterns found over all bars, then all of them drawn.
    ''' </summary>
    Private Sub RunPattern(ByVal oPattern As CPatternBase, ByVal oDP As CBarsDP, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
        Dim atResults() As CPatternBase.TypePatternResult = oPattern.FindPatterns(oDP, oIndicators, Nothing, 0, oDP.NumRec - 1)
        Console.WriteLine("FindPatterns: {0} patterns", If(atResults Is Nothing, 0, atResults.Length))
        If atResults IsNot Nothing Then
            For Each tResult As CPatternBase.TypePatternResult In atResults
                Console.WriteLine("  {0} {1} {2}..{3} (formed {4}): {5} [{6}]", tResult.nType, tResult.nDirection, DateText(oDP, tResult.dStartDate), DateText(oDP, tResult.dEndDate),
                                  DateText(oDP, tResult.dFormDate), tResult.sDescription, tResult.sPatternKey)
            Next
        End If
        oPattern.PlotAllPatterns(oDP, oIndicators, oPlot)
        Console.WriteLine("PlotAllPatterns:")
    End Sub

    Friend Function DateText(ByVal oDP As CBarsDP, ByVal dDate As Date) As String
        Return dDate.ToString(If(oDP.Periodicity = enuPeriodicity.enuPeriodMinutes, "yyyy-MM-dd HH:mm", "yyyy-MM-dd"), CultureInfo.InvariantCulture)
    End Function

    Private Sub PrintNoExitRun(ByVal nFirstEntry As Integer, ByVal nLastEntry As Integer)
        If nFirstEntry >= 0 AndAlso nLastEntry > nFirstEntry Then
            Console.WriteLine("  no exit either for the {0}, each the other way", If(nLastEntry = nFirstEntry + 1, "entry of rec " & nLastEntry, "entries of recs " & (nFirstEntry + 1) & ".." & nLastEntry))
        End If
    End Sub

    Private Sub PrintSignals(ByVal oSignals As CSignalsExBase, ByVal oDP As CBarsDP, ByVal nFirstRec As Integer)
        Dim anSignals() As enuSignals = oSignals.ArrSignals
        Dim anRecs() As Integer = oSignals.ArrRecordNumbers
        For nItem As Integer = 0 To oSignals.NumberOfSignals - 1
            If anRecs(nItem) < nFirstRec Then Continue For
            Console.WriteLine("  {0}  rec {1,4}  {2}", oDP.DateText(anRecs(nItem)), anRecs(nItem), anSignals(nItem))
        Next
    End Sub

    ''' <summary>
    ''' The plug-in's warm-up at its parameters' values, as the host asks for it.
    ''' </summary>
    Private Function Warmup(ByVal oPlottable As CPlottableBase) As Integer
        Return oPlottable.WarmupPeriod(Enumerable.Range(0, oPlottable.NumParameters).Select(Function(i) oPlottable.ParameterValue(i)).ToArray())
    End Function

    ''' <summary>
    ''' Sets parameters by display name (any letter case; a name may hold "=", so the value follows the last one) and asks the plug-in whether they are valid.
    ''' </summary>
    Private Sub SetParameters(ByVal oPlottable As CPlottableBase, ByVal asParams() As String)
        Dim asNames() As String = Enumerable.Range(0, oPlottable.NumParameters).Select(Function(i) oPlottable.ParameterName(i)).ToArray()

        For Each sPair As String In asParams
            Dim nEquals As Integer = sPair.LastIndexOf("="c)
            If nEquals <= 0 Then Throw New HostException("'" & sPair & "' is not name=value")
            Dim sName As String = sPair.Substring(0, nEquals).Trim()
            Dim sValue As String = sPair.Substring(nEquals + 1).Trim()
            Dim nIndex As Integer = Array.FindIndex(asNames, Function(s) String.Compare(s, sName, True) = 0)
            If nIndex < 0 Then
                Throw New HostException("no parameter '" & sName & "' in " & oPlottable.Name & "; its parameters are: " & String.Join(", ", asNames))
            End If
            If oPlottable.ParameterType(nIndex) = enuParamType.enuParamTypeString Then
                oPlottable.ParameterValueString(nIndex) = sValue
                Continue For
            End If
            Dim fValue As Single
            If Not Single.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, fValue) Then
                Throw New HostException("'" & sValue & "' is not a number (parameter " & asNames(nIndex) & ")")
            End If
            oPlottable.ParameterValue(nIndex) = fValue
        Next

        Dim sError As String = ""
        If Not oPlottable.ValidParameters(sError) Then Throw New HostException("parameters not valid: " & sError)
    End Sub

#End Region

#Region "show"

    Private Function Show(ByVal sAssembly As String, ByVal sClass As String, ByVal sSeconds As String) As Integer
        Dim oType As Type = FindClass(LoadLibrary(sAssembly), sClass)
        Dim sKind As String = KindOf(oType)
        Dim nSeconds As Integer
        If sKind <> "form" AndAlso sKind <> "control" Then Throw New HostException(oType.Name & " is a " & sKind & "; use run")
        If sSeconds IsNot Nothing AndAlso Not Integer.TryParse(sSeconds, nSeconds) Then Throw New HostException("'" & sSeconds & "' is not a number of seconds")

        Dim oForm As Form
        If sKind = "form" Then
            oForm = CType(Activator.CreateInstance(oType), Form)
        Else
            Dim oControl As Control = CType(Activator.CreateInstance(oType), Control)
            oForm = New Form() With {.Text = oType.Name, .ClientSize = oControl.Size}
            oControl.Dock = DockStyle.Fill
            oForm.Controls.Add(oControl)
        End If

        AddHandler oForm.Shown, Sub()
                                    Console.WriteLine("shown: {0} ""{1}"" {2}x{3}", oType.FullName, oForm.Text, oForm.Width, oForm.Height)
                                    PrintControls(oForm, "  ")
                                End Sub
        If sSeconds IsNot Nothing Then
            Dim oTimer As New Timer() With {.Interval = Math.Max(1, nSeconds * 1000)}
            AddHandler oTimer.Tick, Sub() oForm.Close()
            oTimer.Start()
        End If
        Application.Run(oForm)
        Return 0
    End Function

    Private Sub PrintControls(ByVal oParent As Control, ByVal sIndent As String)
        For Each oControl As Control In oParent.Controls
            Console.WriteLine("{0}{1} {2} ""{3}""", sIndent, oControl.GetType().Name, oControl.Name, oControl.Text)
            PrintControls(oControl, sIndent & "  ")
        Next
    End Sub

#End Region

#Region "Loading"

    Private mbHostReady As Boolean

    ''' <summary>
    ''' Loads a plug-in library after setting up what the host owns.
    ''' </summary>
    Friend Function LoadLibrary(ByVal sPath As String) As Assembly
        If Not File.Exists(sPath) Then Throw New HostException("assembly not found: " & sPath)
        If Not mbHostReady Then
            modMain.goMouse = New CHostMouse()
            modMain.goProcess = New CHostProcess()
            ' The host's own error log (OSUtility's, with the form run-time errors of scripts reach the IDE through); a console host shows no error dialogs.
            OSUtility.modUtility.InitError(Path.GetTempPath(), "Host.log")
            modOTError.SilentReport = True
            ' The user's folder of the host: scripts and settings a plug-in keeps there.
            If String.IsNullOrEmpty(OSUtility.modAppUtils.UserAppPath) Then OSUtility.modAppUtils.UserAppPath = Path.Combine(OSUtility.modAppUtils.AppPath, "User")
            ' The host's data engine, which settings files (CIni) are kept through.
            Call New OSUtility.CUtility().SetDBEngine(New DAO.DBEngine())
            ' The host's globals, whose utility caches the strategy blocks indicators load.
            If OSUtility.modUtilityMain.goGlobals Is Nothing Then
                OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
                OSUtility.modUtilityMain.goGlobals.Utility = New OSUtility.CUtility()
            End If
            mbHostReady = True
        End If
        Try
            Return Assembly.LoadFrom(Path.GetFullPath(sPath))
        Catch ex As BadImageFormatException
            Throw New HostException(sPath & " is not a .NET assembly")
        End Try
    End Function

    ''' <summary>
    ''' As the host does when it loads a library: each CLibraryBase gets the error log set up.
    ''' </summary>
    Private Sub InitLibraries(ByVal oAssembly As Assembly)
        For Each oType As Type In PluginTypes(oAssembly).Where(Function(t) KindOf(t) = "library")
            CType(Activator.CreateInstance(oType), CLibraryBase).InitError(Path.GetTempPath(), "Host.log")
        Next
    End Sub

    Private Function PluginTypes(ByVal oAssembly As Assembly) As IEnumerable(Of Type)
        Dim aoTypes() As Type
        Try
            aoTypes = oAssembly.GetTypes()
        Catch ex As ReflectionTypeLoadException
            aoTypes = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        ' The host creates plug-ins with New(): a class with no parameterless constructor is no plug-in of its own.
        Return aoTypes.Where(Function(t) t.IsPublic AndAlso Not t.IsAbstract AndAlso KindOf(t) IsNot Nothing AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).OrderBy(Function(t) KindOrder(KindOf(t))).ThenBy(Function(t) t.FullName)
    End Function

    Private ReadOnly masKinds() As String = {"library", "system", "indicator", "stop", "pattern", "simulation method", "strategy block", "form", "control"}

    Private Function KindOrder(ByVal sKind As String) As Integer
        Return Array.IndexOf(masKinds, sKind)
    End Function

    Private Function KindOf(ByVal oType As Type) As String
        If GetType(CLibraryBase).IsAssignableFrom(oType) Then Return "library"
        If GetType(CSystemBase).IsAssignableFrom(oType) Then Return "system"
        If GetType(CIndicatorBase).IsAssignableFrom(oType) Then Return "indicator"
        If GetType(CStopBase).IsAssignableFrom(oType) Then Return "stop"
        If GetType(CPatternBase).IsAssignableFrom(oType) Then Return "pattern"
        If GetType(CSimulationMethodBase).IsAssignableFrom(oType) Then Return "simulation method"
        If GetType(CStrategyBlockBase).IsAssignableFrom(oType) Then Return "strategy block"
        If GetType(Form).IsAssignableFrom(oType) Then Return "form"
        If GetType(UserControl).IsAssignableFrom(oType) Then Return "control"
        Return Nothing
    End Function

    ''' <summary>
    ''' A plug-in class with a public constructor of nArgs parameters.
    ''' </summary>
    Private Function FindClassWith(ByVal oAssembly As Assembly, ByVal sClass As String, ByVal nArgs As Integer) As Type
        Dim oType As Type = oAssembly.GetTypes().FirstOrDefault(Function(t) t.IsPublic AndAlso Not t.IsAbstract AndAlso KindOf(t) IsNot Nothing AndAlso
                                                                    (String.Compare(t.FullName, sClass, True) = 0 OrElse String.Compare(t.Name, sClass, True) = 0))
        If oType Is Nothing OrElse Not oType.GetConstructors().Any(Function(c) c.GetParameters().Length = nArgs) Then
            Throw New HostException("no plug-in class '" & sClass & "' with a constructor of " & nArgs & " arguments in " & oAssembly.GetName().Name)
        End If
        Return oType
    End Function

    ''' <summary>
    ''' Makes the plug-in with the constructor that takes as many arguments, each converted to its parameter's type.
    ''' </summary>
    Private Function CreateWith(ByVal oType As Type, ByVal asArgs() As String) As Object
        Dim oCtor As ConstructorInfo = oType.GetConstructors().First(Function(c) c.GetParameters().Length = asArgs.Length)
        Dim aoParams() As ParameterInfo = oCtor.GetParameters()
        Dim aoValues(asArgs.Length - 1) As Object
        For nIndex As Integer = 0 To asArgs.Length - 1
            Try
                aoValues(nIndex) = Convert.ChangeType(asArgs(nIndex).Trim(), aoParams(nIndex).ParameterType, CultureInfo.InvariantCulture)
            Catch ex As FormatException
                Throw New HostException("'" & asArgs(nIndex).Trim() & "' is not a " & aoParams(nIndex).ParameterType.Name & " for " & aoParams(nIndex).Name)
            End Try
        Next
        Return oCtor.Invoke(aoValues)
    End Function

    Private Function FindClass(ByVal oAssembly As Assembly, ByVal sClass As String) As Type
        Dim aoTypes() As Type = PluginTypes(oAssembly).ToArray()
        Dim oType As Type = aoTypes.FirstOrDefault(Function(t) String.Compare(t.FullName, sClass, True) = 0 OrElse String.Compare(t.Name, sClass, True) = 0)
        If oType Is Nothing Then
            Throw New HostException("no plug-in class '" & sClass & "' in " & oAssembly.GetName().Name & "; its classes are: " & String.Join(", ", aoTypes.Select(Function(t) t.Name)))
        End If
        Return oType
    End Function

#End Region

    Private Function ParamText(ByVal oPlottable As CPlottableBase, ByVal nIndex As Integer) As String
        If oPlottable.ParameterType(nIndex) = enuParamType.enuParamTypeString Then Return oPlottable.ParameterValueString(nIndex)
        Return Num(oPlottable.ParameterValue(nIndex))
    End Function

    ''' <summary>
    ''' Four decimals; a value too small for them keeps four significant digits instead of showing as 0.
    ''' </summary>
    Friend Function Num(ByVal fValue As Single) As String
        If fValue <> 0 AndAlso Math.Abs(fValue) < 0.00005F Then Return fValue.ToString("G4", CultureInfo.InvariantCulture)
        Return fValue.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

End Module
