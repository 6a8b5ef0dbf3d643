' Training, parameter and analysis members of the stops strategy block, all working on the stop
' rows in mdtStops and the loaded stop entries in mcolStops. GetParameterList publishes a nested
' SortedList schema that SetParameters later consumes in the same shape, updating both the loaded
' stops and their data rows. SetBlocks reloads stops and settings from another strategy's .ots
' file by temporarily swapping msUniqueID. Plot and GetCurrentStops give each enabled stop either
' its trained values from LoadResults or its defaults, then plot it or hand it to oStopInfo. Every
' member logs exceptions accepted by FilterNativeException and returns instead of rethrowing.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports EldeLin.Delegates
Imports OSUtility
Imports C1.C1Excel
Imports System.IO
Imports OSStops

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable
    Implements System.Runtime.Serialization.ISerializable

#Region " Members "

#End Region

#Region " Methods Used For Training "
    ''' <summary>
    ''' Rebuilds mcolTimeframes from scratch using the first nNumPCs entries of the two parallel
    ''' arrays. Each CPeriod is both key and value, and a new CPeriod acts as the list's comparer.
    ''' Both arrays must hold at least nNumPCs items, and two equal periods make SortedList.Add
    ''' throw.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sError As String = String.Empty
        Try

            Dim nPNum As Integer
            Dim p As CPeriod
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
            For nPNum = 0 To nNumPCs - 1
                p = New CPeriod(CType(anPeriodicity.GetValue(nPNum), enuPeriodicity), CShort(anCompression.GetValue(nPNum)))
                mcolTimeframes.Add(p, p)
            Next

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            ' Only exceptions for which FilterNativeException returns True reach this handler,
            ' which also receives the native details through sError; any other exception
            ' propagates to the caller.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Fills colList with one schema per usable stop, mapping the stop ID to a SortedList of field
    ''' name to field type. The keys Enabled, Optimize, UseClosePrice and Unit sit at the top level.
    ''' Each parameter name maps to a nested list of Default, Min, Max, Increment and Optimized.
    ''' SetParameters reads values back using exactly these keys.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim sError As String = String.Empty
        Try

            Dim adrStops() As DataRow
            Dim sStopID As String
            Dim i, j As Integer
            Dim colStopParam, colStopParamValues As SortedList
            For i = 0 To mdtStops.Rows.Count - 1
                sStopID = CStr(mdtStops.Rows(i).Item("Stop"))
                ' Rows whose stop name is unknown to gcolAllStops are left out of the schema
                ' entirely.
                If gcolAllStops.Contains(sStopID) Then
                    colStopParam = New SortedList
                    colStopParam.Add("Enabled", enuFieldType.enuFieldTypeBoolean)
                    colStopParam.Add("Optimize", enuFieldType.enuFieldTypeBoolean)
                    colStopParam.Add("UseClosePrice", enuFieldType.enuFieldTypeBoolean)
                    colStopParam.Add("Unit", enuFieldType.enuFieldTypeLong)
                    ' One nested schema is added per distinct parameter name. A repeated name, or
                    ' one equal to a top-level key such as "Unit", is dropped by the Contains
                    ' check.
                    adrStops = mdtStops.Rows(i).GetChildRows("Parameters")
                    For j = 0 To adrStops.Length - 1
                        colStopParamValues = New SortedList
                        colStopParamValues.Add("Default", enuFieldType.enuFieldTypeSingle)
                        colStopParamValues.Add("Min", enuFieldType.enuFieldTypeSingle)
                        colStopParamValues.Add("Max", enuFieldType.enuFieldTypeSingle)
                        colStopParamValues.Add("Increment", enuFieldType.enuFieldTypeSingle)
                        colStopParamValues.Add("Optimized", enuFieldType.enuFieldTypeBoolean)
                        If Not colStopParam.Contains(CStr(adrStops(j).Item("ParameterName"))) Then
                            colStopParam.Add(CStr(adrStops(j).Item("ParameterName")), colStopParamValues)
                        End If
                    Next
                    ' colList must not already hold this stop ID, because SortedList.Add throws on
                    ' a duplicate key.
                    colList.Add(sStopID, colStopParam)
                End If
            Next

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Applies a colList shaped like the GetParameterList schema, with values in place of types.
    ''' Each value is written both to the live TypeStopInfo in mcolStops and to the matching row or
    ''' child row of mdtStops. Any key may be missing, and a missing key leaves that setting as it
    ''' was.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim sError As String = String.Empty
        Try

            Dim i, j As Integer
            Dim sName As String
            Dim colStopParam As SortedList
            Dim oStopType As TypeStopInfo
            Dim oStop As CStopBase
            Dim adrStops() As DataRow
            Dim bChecked As Boolean

            For i = 0 To mdtStops.Rows.Count - 1
                sName = CStr(mdtStops.Rows(i).Item("Stop"))
                ' Stops absent from either gcolAllStops or colList are not touched.
                If gcolAllStops.Contains(sName) And colList.Contains(sName) Then
                    colStopParam = CType(colList.Item(sName), SortedList)
                    'Is the stop enabled
                    If colStopParam.Contains("Enabled") Then
                        bChecked = CType(colStopParam.Item("Enabled"), Boolean)
                        mdtStops.Rows(i).Item("Enabled") = bChecked
                        If bChecked And Not mcolStops.Contains(sName) Then
                            Dim sStop As String = CStr(gcolAllStops.Item(sName))
                            ' InitStop builds the stop from its row and its gcolAllStops entry;
                            ' the resulting oStopType is then flagged enabled before being stored.
                            InitStop(mdtStops.Rows(i), sStop, oStop, oStopType)
                            oStopType.bEnabled = True
                            mcolStops.Add(sName, oStopType)
                        ElseIf Not bChecked And mcolStops.Contains(sName) Then
                            mcolStops.Remove(sName)
                        End If
                    End If
                    ' Parameter values are applied to any loaded stop, whether it was just enabled
                    ' or already present.
                    If mcolStops.Contains(sName) Then
                        oStopType = CType(mcolStops.Item(sName), TypeStopInfo)
                        oStop = oStopType.oStop
                        ' adrStops(j) is paired with the stop's parameter j by position, so the
                        ' child rows must have the same order and count as the stop's parameters.
                        adrStops = mdtStops.Rows(i).GetChildRows("Parameters")

                        'loop thru all the stop's parameters
                        For j = 0 To oStop.NumParameters - 1
                            ' Boolean and enum parameters carry no numeric range, so only the
                            ' remaining types take Default, Min, Max, Increment and Optimized.
                            If oStop.ParameterType(j) <> enuParamType.enuParamTypeBoolean And oStop.ParameterType(j) <> enuParamType.enuParamTypeEnum Then
                                If colStopParam.Contains(oStop.ParameterName(j)) Then
                                    Dim colParam As SortedList = CType(colStopParam.Item(oStop.ParameterName(j)), SortedList)
                                    If colParam.Contains("Default") Then
                                        oStopType.afDefParam(j) = CType(colParam.Item("Default"), Single)
                                        adrStops(j).Item("DefaultValue") = oStopType.afDefParam(j)
                                    End If
                                    If colParam.Contains("Min") Then
                                        oStopType.afMinParam(j) = CType(colParam.Item("Min"), Single)
                                        adrStops(j).Item("MinValue") = oStopType.afMinParam(j)
                                    End If
                                    If colParam.Contains("Max") Then
                                        oStopType.afMaxParam(j) = CType(colParam.Item("Max"), Single)
                                        adrStops(j).Item("MaxValue") = oStopType.afMaxParam(j)
                                    End If
                                    If colParam.Contains("Increment") Then
                                        oStopType.afIncParam(j) = CType(colParam.Item("Increment"), Single)
                                        adrStops(j).Item("Increment") = oStopType.afIncParam(j)
                                    End If
                                    If colParam.Contains("Optimized") Then
                                        oStopType.abOptimize(j) = CType(colParam.Item("Optimized"), Boolean)
                                        adrStops(j).Item("Optimize") = oStopType.abOptimize(j)
                                    End If
                                End If
                            End If
                        Next
                        If colStopParam.Contains("Optimize") Then
                            oStopType.bOptimize = CType(colStopParam.Item("Optimize"), Boolean)
                            mdtStops.Rows(i).Item("Optimize") = CType(colStopParam.Item("Optimize"), Boolean)
                            ' Removing and re-adding stores the updated oStopType back under the
                            ' same key, so the bOptimize change is kept in mcolStops.
                            mcolStops.Remove(sName)
                            mcolStops.Add(sName, oStopType)
                        End If
                        If colStopParam.Contains("UseClosePrice") Then
                            oStopType.oStop.UseClosePrice = CType(colStopParam.Item("UseClosePrice"), Boolean)
                            mdtStops.Rows(i).Item("ClosePrices") = CType(colStopParam.Item("UseClosePrice"), Boolean)
                        End If
                        If colStopParam.Contains("Unit") Then
                            oStopType.oStop.Unit = CType(colStopParam.Item("Unit"), enuPriceUnit)
                            mdtStops.Rows(i).Item("Unit") = CType(colStopParam.Item("Unit"), enuPriceUnit)
                        End If
                    End If
                End If
            Next

            ' These two calls run once after all rows are processed, even when colList matched no
            ' stop.
            mdSettingsDate = Now
            ResetCachedStops()

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Loads stops and their settings from the strategy chosen by nIndex into this block. With
    ''' bSaveSettings, the result is then written into the base strategy's file.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sError As String = String.Empty
        Try

            Dim sStrategy, sStrategyID, sPath As String
            ' When no strategy list is given, the base strategy's own file is used with the ID at
            ' nIndex in asBaseUniqueID. Otherwise both the name and the ID come from the nIndex
            ' entries of asStrategy and asUniqueID.
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sStrategyID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sStrategyID = asUniqueID(nIndex)
            End If
            sPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
            'get the trading stops
            Dim oConnection As CADOConnection
            ' The .ots file is opened as a Jet 4.0 database in Share Deny None mode.
            oConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")

            'open as the base strategy
            Dim sTempID As String = msUniqueID
            ' LoadStops and the CIni section both key on msUniqueID, so it holds the source
            ' strategy's ID while they run. The outer Finally restores the base ID even if loading
            ' throws.
            msUniqueID = sStrategyID
            Try

                'stops
                Try
                    LoadStops(oConnection)
                Finally
                    ' Closing in Finally releases the database file even when LoadStops fails.
                    oConnection.Close()
                    oConnection.Dispose()
                End Try

                Dim oIni As CIni
                'get the stop parameters for the current strategy and system
                oIni = New CIni(sPath, msUniqueID, "", Nothing)
                ' CIni reads the same .ots file under the swapped ID's section, so ApplySettings
                ' takes the source strategy's stop settings.
                ApplySettings(oIni)
                oIni.Dispose()

            Finally
                'switch back to the base strategy
                msUniqueID = sTempID
            End Try

            ' Runs after msUniqueID is restored, so the settings are saved under the base ID. The
            ' file's existing settings are deleted before the current ones are written.
            If bSaveSettings Then
                sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Wraps periodicity and compression in a CPeriod and delegates the whole analysis to
    ''' AnalyzePC, passing oDP.ProfitData as the profit series.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sError As String = String.Empty
        Try

            Dim oPC As New CPeriod(nPeriodicity, nCompression)
            Call AnalyzePC(oPC, oDP, lStartRec, lNumRec, oSymbol, oResult, oDP.ProfitData, bOptimize, tSettings, oSignals)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Draws every enabled stop for the voted entries and exits inside the requested record range,
    ''' using trained parameters where available.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sError As String = String.Empty
        Try

            ' Plots of any other type belong to other blocks and are ignored here.
            If oPlot.PlotType <> enuPlotType.enuPlotTypeStops Then
                Exit Sub
            End If

            Dim nStopInfo As CBlockStops.TypeStopInfo
            Dim anSignalInfo() As Integer
            Dim anSignalBarNums() As Integer
            Dim lNumSignals As Integer
            Dim oSignalsEx As CSignalsExBase
            Dim aOrderStrategies() As COrderStrategy
            Dim oOrder As COrderStrategy
            Dim aClosePrices(), aOpenPrices() As Short
            Dim lSignalIndex, lBarNum, lORderEntryRec, lNumOrders As Integer
            Dim pSignal As enuSignals
            Dim nOI As Integer

            ' oSignals must actually be a CVoteLineBase for this cast to succeed. anSignalInfo
            ' holds a flag word per signal, and anSignalBarNums holds that signal's record number.
            lNumSignals = CType(oSignals, CVoteLineBase).VotedSignals(nPeriodicity, _
              nCompression, anSignalInfo, anSignalBarNums, Nothing, aClosePrices, aOpenPrices)
            If lNumSignals = 0 Then Exit Sub

            oSignalsEx = New CSignals
            If oSignals.GetOrders(nPeriodicity, nCompression, aOrderStrategies) = 0 Then
                Exit Sub
            End If

            ' The visible records nStartRec to nStartRec + nNumRec - 1 are mapped to signal
            ' indexes. A negative search result widens the range to the first signal at the start
            ' or the last signal at the end. For example, a window ending after the last signal
            ' plots up to signal lNumSignals - 1.
            Dim lTempStartRec As Integer = BinarySearchShort(anSignalBarNums, nStartRec, 0, anSignalBarNums.Length - 1, False)
            If lTempStartRec < 0 Then
                lTempStartRec = 0
            End If
            Dim lTempEndRec As Integer = BinarySearchShort(anSignalBarNums, nStartRec + nNumRec - 1, 0, anSignalBarNums.Length - 1, False)
            If lTempEndRec < 0 Then
                lTempEndRec = lNumSignals - 1
            End If
            For lSignalIndex = lTempStartRec To lTempEndRec
                lBarNum = CType(anSignalInfo.GetValue(lSignalIndex), Integer)
                lORderEntryRec = CType(anSignalBarNums.GetValue(lSignalIndex), Integer)
                ' When bit 1048576 of the flag word is clear, OrderSignal extracts a direction
                ' from it. Only a real direction with a matching order adds an entry, priced at
                ' that order's entry value.
                If (lBarNum And 1048576) = 0 Then
                    pSignal = CType(OrderSignal(lBarNum), enuSignals)
                    If Not pSignal = enuSignals.enuSignalsNone Then
                        oOrder = FindOrder(aOrderStrategies, lORderEntryRec)
                        If Not oOrder Is Nothing Then
                            oSignalsEx.AddSignal(pSignal, oOrder.fEntryValue, lORderEntryRec)
                            lNumOrders += 1
                        End If
                    End If
                End If
                ' This check runs independently of the entry check, so one signal can add both an
                ' entry and an exit at the same record.
                If (lBarNum And 496) <> 0 Then
                    oSignalsEx.AddSignal(enuSignals.enuSignalsExit, lORderEntryRec)
                End If
            Next lSignalIndex
            If oSignalsEx.NumberOfSignals = 0 Then Exit Sub

            Dim afDefaultParams() As Single
            Dim oTraining As SortedList
            ' Training results are loaded at most once, at the first stop that is both enabled and
            ' optimized. The back-test end date is derived from the date of the first collected
            ' signal's record.
            For Each nStopInfo In mcolStops.Values
                If nStopInfo.bEnabled And nStopInfo.bOptimize Then
                    Dim dBTEndDate As Date = goProfile.CalculateBTEndDate(oDP.TradePeriod(goProfile.MinPeriodicity, goProfile.MinCompression), oDP.Date(oSignalsEx.ArrRecordNumbers(0)), tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, 0)
                    CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, dBTEndDate, "Stops", tSettings, oTraining)
                    Exit For
                End If
            Next
            ' oTraining is read only for enabled, optimized stops, which is exactly the case in
            ' which the loop above called LoadResults.
            For Each nStopInfo In mcolStops.Values
                If nStopInfo.bEnabled Then
                    If nStopInfo.oStop.NumParameters > 0 Then
                        afDefaultParams = nStopInfo.afDefParam
                        If nStopInfo.bOptimize Then
                            If oTraining.Contains(nStopInfo.oStop.Name) Then
                                afDefaultParams = CType(oTraining.Item(nStopInfo.oStop.Name), Single())
                            End If
                        End If

                        SetStopParams(nStopInfo.oStop, afDefaultParams)
                    End If


                    ' Display settings are looked up in the section "Stop_<name>_0" with keys
                    ' LineColor_n, LineStyle_n and LineWidth_n. They fall back to the stop's own
                    ' default color and style, and to a width of 1.
                    For nOI = 0 To nStopInfo.oStop.NumLines - 1
                        nStopInfo.oStop.LineColor(nOI) = ColorTranslator.FromWin32(oDisplaySettings.LineColor("Stop_" & nStopInfo.oStop.Name & "_" & 0, "LineColor_" & nOI, ColorTranslator.ToWin32(nStopInfo.oStop.LineColorDefault(nOI))))
                        nStopInfo.oStop.LineStyle(nOI) = oDisplaySettings.LineStyle("Stop_" & nStopInfo.oStop.Name & "_" & 0, "LineStyle_" & nOI, nStopInfo.oStop.LineStyleDefault(nOI))
                        nStopInfo.oStop.LineWidth(nOI) = oDisplaySettings.LineWidth("Stop_" & nStopInfo.oStop.Name & "_" & 0, "LineWidth_" & nOI, CShort(1))
                    Next
                    ' All stops draw into the same oPlot, so its name ends up as the last plotted
                    ' stop's name and parameter list.
                    oPlot.Name = nStopInfo.oStop.Name & "(" & Parameters2String(nStopInfo.oStop) & ")"
                    nStopInfo.oStop.Plot(oDP, oSignalsEx, goIndiLib, oPlot, aClosePrices, aOpenPrices)
                End If
            Next

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Adds each enabled stop, with its parameters set, to oStopInfo for the strategy sUniqueId.
    ''' This happens only when that strategy has orders and its last order's exit record is the
    ''' final bar of oDP.
    ''' </summary>
    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim sError As String = String.Empty
        Try

            Dim nStopInfo As CBlockStops.TypeStopInfo
            Dim oOptReturned As SortedList
            Dim afDefaultParams() As Single
            Dim oSignalValue As CVotingSignalsBase
            Dim aOrderStrategies() As COrderStrategy

            oSignalValue = oSignals.GetSignals(sUniqueId)
            If oSignalValue Is Nothing Then Exit Sub
            If oSignalValue.GetOrders(oDP.Periodicity, oDP.Compression, aOrderStrategies) <= 0 Then Exit Sub
            If aOrderStrategies(aOrderStrategies.Length - 1).nExitRec <> oDP.NumRec - 1 Then Exit Sub

            ' Trained results are loaded at most once, at the first enabled optimized stop, for
            ' tSettings.dBTEndDate. oOptReturned is then read only for such stops.
            For Each nStopInfo In mcolStops.Values
                If nStopInfo.bEnabled And nStopInfo.bOptimize Then
                    CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, oOptReturned)
                    Exit For
                End If
            Next
            For Each nStopInfo In mcolStops.Values
                If nStopInfo.bEnabled Then
                    If nStopInfo.oStop.NumParameters > 0 Then
                        afDefaultParams = nStopInfo.afDefParam
                        If nStopInfo.bOptimize Then
                            If oOptReturned.Contains(nStopInfo.oStop.Name) Then
                                afDefaultParams = CType(oOptReturned.Item(nStopInfo.oStop.Name), Single())
                            End If
                        End If

                        SetStopParams(nStopInfo.oStop, afDefaultParams)
                    End If
                    ' oStopInfo receives the same stop objects whose parameters were just set, not
                    ' copies made here.
                    oStopInfo.AddStop(nStopInfo.oStop)
                End If
            Next

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sError As String = String.Empty
        Try

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub


    ''' <summary>
    ''' Button 1 with no shift opens the assistant. Button 1 with shift 1 probes the vote at lRec.
    ''' Any other combination does nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sError As String = String.Empty
        Try

            If nButton = 1 And nShift = 0 Then

                Call DoAssistant(oDP, oResult, tSettings)

            ElseIf nButton = 1 And nShift = 1 Then

                Call DoVoteProbe(oDP, oSignals, lRec)

            End If

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Returns True unless there is no stops table, exits execute on market reversal, or an enabled
    ''' stop is a CStops_NextPivotPoint. With no enabled rows the loop finds nothing and the result
    ''' is True.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean
        Dim sError As String = String.Empty
        Try

            If mdtStops Is Nothing Then
                Return False
            End If

            'check if execution is on market reversal
            If mtExitExecution.mnExecution = enumExitExecution.enuMarketReversal Then
                Return False
            End If

            'loop thru the selected stops if there is none it will fail
            Dim sName As String
            For Each adrRow As DataRow In mdtStops.Rows
                ' Reading a field of a deleted DataRow throws, so deleted rows are skipped before
                ' their values are read.
                If adrRow.RowState = DataRowState.Deleted Then Continue For
                If CBool(adrRow.Item("Enabled")) = True Then
                    sName = CStr(adrRow.Item("Stop"))
                    'if any of the stops is next pivot point then this block is not a mechanical exit
                    If TypeOf gcolAllStopObjects.Item(sName) Is CStops_NextPivotPoint Then
                        Return False
                    End If
                End If
            Next

            'All stops passed so this block is a mechanical exit
            Return True

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            ' Exit Function leaves the Boolean at its default, so a caught exception yields False.
            Exit Function

        End Try
    End Function

    ''' <summary>
    ''' Returns False as soon as an enabled stop flagged Optimize has at least one parameter row in
    ''' mdtParameters flagged Optimize. Otherwise it returns True, including when mdtParameters has
    ''' no matching rows.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        Dim sError As String = String.Empty
        Try

            If mdtStops Is Nothing Then
                Return False
            End If
            'loop thru the selected stops if there is none it will fail
            Dim sName As String
            Dim drRow, drParam As DataRow
            For Each drRow In mdtStops.Rows
                If drRow.RowState = DataRowState.Deleted Then Continue For
                If CBool(drRow.Item("Enabled")) = True Then
                    If CBool(drRow.Item("Optimize")) = True Then
                        sName = CStr(drRow.Item("Stop"))
                        ' Every parameter row is scanned for each qualifying stop, matched by a
                        ' case-sensitive comparison of stop names.
                        For Each drParam In mdtParameters.Rows
                            If String.Compare(sName, drParam.Item("Stop").ToString()) = 0 Then
                                If CBool(drParam.Item("Optimize")) Then
                                    'the stop has at least one optimizeable parameters
                                    Return False
                                End If
                            End If
                        Next

                    End If
                End If
            Next

            'All are not optimizeable
            Return True

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            ' As in MechanicalExits, a caught exception returns the default False.
            Exit Function

        End Try
    End Function

End Class
