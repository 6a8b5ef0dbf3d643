' Runs stop-based exits over a price series, shows parameter and probe dialogs, caches computed
' exits per entry bar, tests whether a bar fills market, limit, stop and stop-limit orders, and
' upgrades stored parameter tables through a chain of conversions. GetStops runs PrepareStops
' before ApplyStops, so the stops are set up before they are applied. The exit cache is the
' matExits array of tCachedExits slots, keyed by symbol, periodicity, compression, record count,
' end record and the last bar's prices. GetCachedExits finds or builds a slot, InitializeCache
' sizes it, and Cache_CalculateExit fills it one entry bar at a time. Errors in the public entry
' points are logged through modOTError when its native-exception filter accepts them.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports EldeLin
Imports OSUtility

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, ISerializable

    ''' <summary>
    ''' Works out whether optimization is due from the settings date, fetches the optimization and
    ''' test intervals, prepares the stops for the analyze pass, then applies them from nRec through
    ''' the last record, writing the resulting orders into aoOrders.
    ''' </summary>
    Public Sub GetStops(ByVal oDP As CNSDPBase, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nRec As Integer, ByVal oSymbol As INSSymbol, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByRef aoOrders() As COrderStrategy, ByVal oSignals As CVotingSignalsBase)
        Dim sNativeInfo As String = String.Empty
        Dim oOTDP As COTDPBase
        Dim bCancel As Boolean, bOptimize As Boolean
        Dim nOptStart As Integer, nOptEnd As Integer, nTestStart As Integer, nTestEnd As Integer
        Try
            ' An empty series has nothing to evaluate, and this also keeps the NumRec - 1 end
            ' index below from going negative.
            If oDP.NumRec = 0 Then
                Return
            End If
            bOptimize = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
            CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nOptStart, nOptEnd, nTestStart, nTestEnd)
            PrepareStops(oDP, oSymbol, oResult, tSettings, bOptimize, enuNeuralNetworkPass.enuAnalyze, anSig, anLongScore, anShortScore, 1, nOptStart, nOptEnd, nTestStart, nTestEnd, bCancel, oSignals)
            ' The cast throws if oDP is not actually a COTDPBase, and the exception reaches the
            ' handler below.
            oOTDP = CType(oDP, COTDPBase)
            ApplyStops(oDP, oOTDP.ArrTBO, CType(oOTDP, CNSDPBase).ArrClose(), oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, 1, aoOrders, nRec, oDP.NumRec - 1, True, False, mbMechanicalExits, False, False)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a plain-text report of the current entry, stop and re-entry parameters and shows it
    ''' in a modal assistant form. For each section it first tries the stored result for this
    ''' periodicity, compression, backtest end date, category ("Entry", "Stops" or "ReEntry") and
    ''' name. It falls back to the defaults when LoadResult finds nothing.
    ''' </summary>
    Public Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal tSettings As TypeAnalyzeSettings)
        Dim sNativeInfo As String = String.Empty
        Dim tStop As TypeStopInfo
        Dim afParam() As Single
        Dim sName As String, sTitle As String, sParameters As String
        Dim nPad As Integer, i As Integer
        Try
            sParameters = ""
            ' Labels are padded to nPad + 10 = 30 characters, so every value starts in the same
            ' column.
            nPad = 20
            sTitle = "Assistant for " & msUniqueID
            sName = msUniqueID
            ' Entry parameters are listed only for the two range executions, and the default array
            ' must hold at least two values (bars and time limit).
            If mtEntryExecution.mnExecution = enumEntryExecution.enuMarketRange Or mtEntryExecution.mnExecution = enumEntryExecution.enuLimitRange Then
                If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, afParam) Then
                    afParam = mtEntryExecution.afDefParam
                End If
                sParameters = "Parameters (entry):" & vbCrLf & "Bars".PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(0)) & vbCrLf & "Time Limit".PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(1)) & vbCrLf
            End If
            ' Adds a blank line between the entry section and the first stop section.
            If Len(sParameters) > 0 Then
                sParameters &= vbCrLf
            End If
            For Each tStop In mcolStops.Values
                sParameters = sParameters & "Parameters (" & tStop.oStop.Name & "):" & vbCrLf
                If tStop.oStop.NumParameters > 0 Then
                    ' A stop not flagged for optimization always shows its defaults, even when a
                    ' stored result exists for it.
                    If tStop.bOptimize Then
                        If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tStop.oStop.Name, tSettings, afParam) Then
                            afParam = tStop.afDefParam
                        End If
                    Else
                        afParam = tStop.afDefParam
                    End If
                    ' afParam must hold at least NumParameters values, otherwise GetValue throws.
                    For i = 0 To tStop.oStop.NumParameters - 1
                        sParameters = sParameters & tStop.oStop.ParameterName(i).PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(i)) & vbCrLf
                    Next
                Else
                    sParameters = sParameters & modLocalize.TL("This stop does not have any parameters.") & vbCrLf
                End If
                sParameters &= vbCrLf
            Next
            If Len(sParameters) > 0 Then
                sParameters &= vbCrLf
            End If
            ' Re-entry parameters need three values: max re-entry, max loss and time limit.
            If mtReEntryExecution.mnExecution <> enumReEntryExecution.enuNone Then
                If Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", mtReEntryExecution.msName, tSettings, afParam) Then
                    afParam = mtReEntryExecution.afDefParam
                End If
                sParameters = sParameters & "Parameters (re-entry):" & vbCrLf & "Max Reentry".PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(0)) & vbCrLf & "Max Loss".PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(1)) & vbCrLf & "Time Limit".PadRight(nPad + 10, " "c) & CStr(afParam.GetValue(2)) & vbCrLf
            End If
            ' The form is disposed right after its modal dialog closes.
            Dim frm As New FrmSystemAssistant(sTitle, Nothing, sName, "", "", sParameters, "", False, enuSystemClass.enuSystemClassPattern)
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the probe dialog for a single record, passing it the current entry, exit and re-entry
    ''' settings along with their parameter tables.
    ''' </summary>
    Public Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Out-of-range records return silently; with NumRec = 100 only 0 to 99 are accepted.
            If nRec > oDP.NumRec - 1 Or nRec < 0 Then
                Return
            End If
            Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)
            Dim frm As New frmBlockStopsProbe(oDP, oSignals, oPeriod, nRec, mtEntryExecution, mdtEntryParameters, mtExitExecution, mdtStops, mtReEntryExecution, mdtReEntryParameters)
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns -1 when exit caching is off. Otherwise it returns the index of an active slot that
    ''' matches this series and end record. On a miss it first expires stale slots. It then reuses
    ''' the first inactive slot or grows the array by one, and initializes the chosen slot.
    ''' </summary>
    Private Function GetCachedExits(ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Integer
        If Not mbCacheExits Then
            Return -1
        End If
        Dim nFree As Integer, i As Integer
        For i = 0 To mnNumCachedExits - 1
            With matExits(i)
                ' The last bar's open, high, low, close and volume act as a fingerprint. Any
                ' update to that bar fails the match and leads to a fresh slot.
                If (.bModelCached And .sSymbol = oDP.Symbol) AndAlso (.lNumRec = oDP.NumRec And .nEndRec = nEndRec And .nPeriodicity = oDP.Periodicity And .nCompression = oDP.Compression) AndAlso (.fOpenPrice = oDP.Open(oDP.NumRec - 1) And .fHighPrice = oDP.High(oDP.NumRec - 1) And .fLowPrice = oDP.Low(oDP.NumRec - 1) And .fClosePrice = oDP.Close(oDP.NumRec - 1) And .fVolume = oDP.Volume(oDP.NumRec - 1)) Then
                    Return i
                End If
            End With
        Next
        ' Expiry runs only on a miss, so a matching slot older than 15 seconds can still be
        ' returned above.
        ResetCachedStops(15)
        nFree = -1
        For i = 0 To mnNumCachedExits - 1
            If Not matExits(i).bModelCached Then
                nFree = i
                Exit For
            End If
        Next
        ' No inactive slot is free; ReDim Preserve keeps the existing slots and adds one at the
        ' end.
        If nFree = -1 Then
            mnNumCachedExits = mnNumCachedExits + 1
            ReDim Preserve matExits(mnNumCachedExits - 1)
            nFree = mnNumCachedExits - 1
        End If
        InitializeCache(nFree, oDP, nEndRec)
        Return nFree
    End Function

    ''' <summary>
    ''' Allocates per-record arrays of NumRec elements, all False or default, so no entry bar counts
    ''' as calculated yet. It also stores the key fields and the creation time used for expiry.
    ''' NumRec must be above zero because the last bar is read.
    ''' </summary>
    Private Sub InitializeCache(ByVal nCache As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer)
        Dim nNumRec As Integer = oDP.NumRec
        With matExits(nCache)
            ReDim .abLongFilterPass(nNumRec - 1)
            ReDim .abShortFilterPass(nNumRec - 1)
            ReDim .atLongs(nNumRec - 1)
            ReDim .atShorts(nNumRec - 1)
            ReDim .abCalculatedLong(nNumRec - 1)
            ReDim .abCalculatedShort(nNumRec - 1)
            ' Any filter results held by a reused slot are marked as not yet computed.
            .bCachedFilter = False
            .bModelCached = True
            .sSymbol = oDP.Symbol
            .nPeriodicity = oDP.Periodicity
            .nCompression = oDP.Compression
            .lNumRec = oDP.NumRec
            .nEndRec = nEndRec
            .fOpenPrice = oDP.Open(oDP.NumRec - 1)
            .fHighPrice = oDP.High(oDP.NumRec - 1)
            .fLowPrice = oDP.Low(oDP.NumRec - 1)
            .fClosePrice = oDP.Close(oDP.NumRec - 1)
            .fVolume = oDP.Volume(oDP.NumRec - 1)
            .dCreation = Now
        End With
    End Sub

    ''' <summary>
    ''' Drops every slot and replaces the array with an empty one, so the next lookup always misses.
    ''' </summary>
    Private Sub ResetCachedStops()
        Dim i As Integer
        For i = 0 To mnNumCachedExits - 1
            matExits(i).Dispose()
        Next
        mnNumCachedExits = 0
        matExits = New tCachedExits() {}
    End Sub

    ''' <summary>
    ''' Expires slots older than nNumSec seconds. A tick is 100 ns, so 15 seconds is 150,000,000
    ''' ticks. Math.Abs also expires slots when the clock moves backward. Expired slots stay in the
    ''' array with bModelCached False, so GetCachedExits can reuse them.
    ''' </summary>
    Private Sub ResetCachedStops(ByVal nNumSec As Integer)
        Dim i As Integer
        For i = 0 To mnNumCachedExits - 1
            If Math.Abs(Now.Ticks - matExits(i).dCreation.Ticks) > nNumSec * 10000000L Then
                matExits(i).bModelCached = False
                matExits(i).Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' With caching on, each entry record's exit is computed once per direction and stored in the
    ''' slot's atLongs or atShorts. Later calls copy the stored tPSTD, whatever nEnd and fEntryValue
    ''' they pass. nCache must be a valid slot index and nEntryRec must lie within that slot's
    ''' record count.
    ''' </summary>
    Private Sub Cache_CalculateExit(ByVal nCache As Integer, ByRef tPSTD As tPSTD, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEnd As Integer, ByVal fEntryValue As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
        If mbCacheExits Then
            If bLong Then
                If Not matExits(nCache).abCalculatedLong(nEntryRec) Then
                    ' The slot's own array element is the target, so the stored result and the
                    ' flag set next stay in step.
                    CalculateExit(nCache, matExits(nCache).atLongs(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedLong(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atLongs(nEntryRec)
            Else
                If Not matExits(nCache).abCalculatedShort(nEntryRec) Then
                    CalculateExit(nCache, matExits(nCache).atShorts(nEntryRec), oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
                    matExits(nCache).abCalculatedShort(nEntryRec) = True
                End If
                tPSTD = matExits(nCache).atShorts(nEntryRec)
            End If
        Else
            ' Without caching, every call recomputes straight into the caller's tPSTD.
            CalculateExit(nCache, tPSTD, oDP, bLong, nEntryRec, nEnd, fEntryValue, anLongScore, anShortScore)
        End If
    End Sub

    ''' <summary>
    ''' A market order always fills at the bar's open.
    ''' </summary>
    Private Function CheckMarketOrder(ByVal fOpen As Single, ByRef fExecutedPrice As Single) As Boolean
        fExecutedPrice = fOpen
        CheckMarketOrder = True
    End Function

    ''' <summary>
    ''' A bar with a zero open, high or low counts as having no data, so the function returns False.
    ''' A buy limit fills at the open when the open is already at or below the limit, or else at the
    ''' limit when the low reaches it; a sell limit mirrors this. Example: buy limit 10 with open
    ''' 9.5 fills at 9.5; with open 10.4 and low 9.8 it fills at 10.
    ''' </summary>
    Private Function CheckLimitOrder(ByVal bBuy As Boolean, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fPriceExecuted As Single) As Boolean
        If Not (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then
            ' VB gives And higher precedence than Or, so this reads as (buy and condition) Or
            ' (sell and condition).
            If bBuy And fOpen <= fLimit Or Not bBuy And fOpen >= fLimit Then
                fPriceExecuted = fOpen
                CheckLimitOrder = True
            ElseIf bBuy And fLow <= fLimit Or Not bBuy And fHigh >= fLimit Then
                fPriceExecuted = fLimit
                CheckLimitOrder = True
            End If
        End If
    End Function

    ''' <summary>
    ''' A buy stop fills at the open when the bar gaps to or past the stop, or else at the stop when
    ''' the high reaches it; a sell stop mirrors this using the low. Example: buy stop 20 with open
    ''' 20.5 fills at 20.5; with open 19 and high 20.2 it fills at 20. Zero-price bars return False.
    ''' </summary>
    Private Function CheckStopMarketOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean
        If Not (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then
            If bBuy And fOpen >= fStop Or Not bBuy And fOpen <= fStop Then
                fExecutedPrice = fOpen
                CheckStopMarketOrder = True
            ElseIf bBuy And fHigh >= fStop Or Not bBuy And fLow <= fStop Then
                fExecutedPrice = fStop
                CheckStopMarketOrder = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Once the stop is reached, at the open or within the bar, the fill and its price come from
    ''' CheckLimitOrder with fLimit. If the stop is not reached, the function returns False and
    ''' leaves the price untouched.
    ''' </summary>
    Private Function CheckStopLimitOrder(ByVal bBuy As Boolean, ByVal fStop As Single, ByVal fLimit As Single, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByRef fExecutedPrice As Single) As Boolean
        If Not (fOpen = 0 Or fLow = 0 Or fHigh = 0) Then
            If bBuy And fOpen >= fStop Or Not bBuy And fOpen <= fStop Then
                CheckStopLimitOrder = CheckLimitOrder(bBuy, fLimit, fOpen, fHigh, fLow, fExecutedPrice)
            ElseIf bBuy And fHigh >= fStop Or Not bBuy And fLow <= fStop Then
                CheckStopLimitOrder = CheckLimitOrder(bBuy, fLimit, fOpen, fHigh, fLow, fExecutedPrice)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first order whose entry record equals nEntryRec. It returns Nothing when the
    ''' array is Nothing or nothing matches.
    ''' </summary>
    Private Function FindOrder(ByVal aoOrders() As COrderStrategy, ByVal nEntryRec As Integer) As COrderStrategy
        If aoOrders Is Nothing Then
            Return Nothing
        End If
        Dim oOrder As COrderStrategy
        For Each oOrder In aoOrders
            If oOrder.nEntryRec = nEntryRec Then
                Return oOrder
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Upgrades the stored tables step by step. Each check reads the label left by the step before,
    ''' so a store at the oldest label runs all five conversions in one call. The label is saved
    ''' after every step, so an interrupted upgrade resumes where it stopped. A label that matches
    ''' none of the checks runs nothing.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection, ByVal sResultsPath As String)
        modSDK.UpdateVersion(oIni)
        Dim sVersion As String = oIni.LoadData("General", "StrategyVersion", "")
        ' The label comparison ignores case.
        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ConvertFrom2004R2to2005R1(oConn, sResultsPath)
            sVersion = "2005 R1"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ConvertFrom2004R2to2005PR4C(oConn)
            sVersion = "2005 PR4C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2005 PR4C", True) = 0 Then
            ConvertFrom2005PR4cTo2006PR2C(oConn)
            sVersion = "2006 PR2C"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
        If String.Compare(sVersion, "2006 PR2C", True) = 0 Then
            ConvertFrom2006PR2Cto2007PR3I(oConn)
            sVersion = "2007 PR3I"
            oIni.SaveData("General", "StrategyVersion", sVersion)
        End If
    End Sub

    ''' <summary>
    ''' Adds the ClosePrices BIT column to this block's stops table. If the column already exists it
    ''' only logs and returns, so repeating the step leaves the table unchanged.
    ''' </summary>
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        Dim sTable As String = msUniqueID & "_Stops"
        If oConn.FieldExists(sTable, "ClosePrices") Then
            modOTError.Log("ConvertFrom2004R1to2004R2: field ClosePrices already exists in " & sTable)
            Return
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [ClosePrices] BIT")
    End Sub

    ''' <summary>
    ''' Shifts every existing entry parameter index up by two to free indexes 0 and 1. It then
    ''' inserts the two TimeBoundary parameters: 0 to 90 in steps of 10, default 0, not optimized.
    ''' The shift must come first, or the new rows would be moved as well.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2005R1(ByVal oConn As CADOConnection, ByVal sResultsPath As String)
        Dim sSQL As String = "UPDATE [" & msUniqueID & "_EntryParameters] SET Parameter = Parameter + 2"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & CStr(0) & ", '" & modDBUtils.SQLFixup("Minutes After Open") & "', " & CStr(False) & ", " & modDBUtils.NumericToUS(0) & ", " & modDBUtils.NumericToUS(90) & ", " & modDBUtils.NumericToUS(10) & ", " & modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & modDBUtils.SQLFixup("TimeBoundary") & "', " & CStr(1) & ", '" & modDBUtils.SQLFixup("Minutes Before Close") & "', " & CStr(False) & ", " & modDBUtils.NumericToUS(0) & ", " & modDBUtils.NumericToUS(90) & ", " & modDBUtils.NumericToUS(10) & ", " & modDBUtils.NumericToUS(0) & ")"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    Private Sub ConvertFrom2004R2to2005PR4C(ByVal oConn As CADOConnection)
        ' Renames the Inactivity stop's Time Limit parameter to ATR Periods.
        Dim sSQL As String = "UPDATE [" & msUniqueID & "_Parameters] SET [ParameterName] = 'ATR Periods' Where [Stop] = 'Inactivity' And [ParameterName] = 'Time Limit'"
        oConn.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Adds Cushion and ATR Periods parameter rows to several stops. The Darvas and Relative
    ''' Minimum stops get them only when rows for those stops already exist. The other three stops
    ''' are always passed on, leaving the duplicate check to AddCushion and AddATR.
    ''' </summary>
    Private Sub ConvertFrom2005PR4cTo2006PR2C(ByVal oConn As CADOConnection)
        Dim sSQL As String
        Dim sTable As String = modDBUtils.SafeTableName(msUniqueID & "_Parameters")
        sSQL = "SELECT * FROM [" & sTable & "] WHERE Stop='Darvas Box Classic Stop'"
        If oConn.GetDataTable(sSQL, sTable).Rows.Count > 0 Then
            AddCushion(oConn, sTable, "Darvas Box Classic Stop", 0, 3)
            AddATR(oConn, sTable, "Darvas Box Classic Stop", 1)
        End If
        sSQL = "SELECT * FROM [" & sTable & "] WHERE Stop='Relative Minimum Stop'"
        If oConn.GetDataTable(sSQL, sTable).Rows.Count > 0 Then
            AddCushion(oConn, sTable, "Relative Minimum Stop", 1, 2)
            AddATR(oConn, sTable, "Relative Minimum Stop", 2)
        End If
        AddCushion(oConn, sTable, "Eights Stop", 3, 1)
        AddCushion(oConn, sTable, "Moving Average Crossover Stop", 2, 3)
        AddATR(oConn, sTable, "Moving Average Crossover Stop", 3)
        AddCushion(oConn, sTable, "Two Moving Average Stop", 3, 3)
        AddATR(oConn, sTable, "Two Moving Average Stop", 4)
    End Sub

    ''' <summary>
    ''' Inserts an optimizable Cushion row at index nIndex, ranging from 0 to nMaxValue in steps of
    ''' 0.5 with default 0. It does so only when no row for this stop already uses that index or the
    ''' Cushion name. Example: Eights Stop with max 1 tests 0, 0.5 and 1.
    ''' </summary>
    Private Sub AddCushion(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, ByVal sStopName As String, ByVal nIndex As Integer, ByVal nMaxValue As Integer)
        Dim sSQL As String = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & modDBUtils.SQLFixup(sStopName) & "' AND ([Parameter] = " & CStr(nIndex) & " Or [ParameterName] = 'Cushion')"
        If oConn.GetDataTable(sSQL, sOrdersTable).Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] ([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & modDBUtils.SQLFixup(sStopName) & "', " & CStr(nIndex) & ", 'Cushion', " & CStr(True) & ", " & modDBUtils.NumericToUS(0) & ", " & modDBUtils.NumericToUS(nMaxValue) & ", " & modDBUtils.NumericToUS(0.5) & ", " & modDBUtils.NumericToUS(0) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Inserts an optimizable ATR Periods row with range 6 to 22, step 4 and default 14, so
    ''' optimization tests 6, 10, 14, 18 and 22. It skips the insert when the stop already has a row
    ''' at nIndex or one named ATR Periods.
    ''' </summary>
    Private Sub AddATR(ByVal oConn As CADOConnection, ByVal sOrdersTable As String, ByVal sStopName As String, ByVal nIndex As Integer)
        Dim sSQL As String = "SELECT * FROM [" & sOrdersTable & "] WHERE [Stop]= '" & modDBUtils.SQLFixup(sStopName) & "' AND ([Parameter] = " & CStr(nIndex) & " Or [ParameterName] = 'ATR Periods')"
        If oConn.GetDataTable(sSQL, sOrdersTable).Rows.Count = 0 Then
            sSQL = "INSERT INTO [" & sOrdersTable & "] ([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & modDBUtils.SQLFixup(sStopName) & "', " & CStr(nIndex) & ", 'ATR Periods', " & CStr(True) & ", " & modDBUtils.NumericToUS(6) & ", " & modDBUtils.NumericToUS(22) & ", " & modDBUtils.NumericToUS(4) & ", " & modDBUtils.NumericToUS(14) & ")"
            oConn.ExecuteNonQuery(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Adds the EntryCalcOption INT NOT NULL column and sets it to 2 on every existing row. If the
    ''' column already exists it only logs and returns.
    ''' </summary>
    Private Sub ConvertFrom2006PR2Cto2007PR3I(ByVal oConn As CADOConnection)
        Dim sTable As String = msUniqueID & "_Stops"
        If oConn.FieldExists(sTable, "EntryCalcOption") Then
            modOTError.Log("ConvertFrom2006PR2Cto2007PR3I: field EntryCalcOption already exists in " & sTable)
            Return
        End If
        oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [EntryCalcOption] INT NOT NULL")
        oConn.ExecuteNonQuery("Update [" & sTable & "] Set [EntryCalcOption] = " & CStr(2))
    End Sub

    ''' <summary>
    ''' Releases the stop objects; any error is logged rather than rethrown.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            CleanVBAObjs()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no stop collection was ever built.
    ''' </summary>
    Private Sub CleanVBAObjs()
        If mcolStops IsNot Nothing Then
            For Each tStop As TypeStopInfo In mcolStops.Values
                tStop.oStop.Dispose()
            Next
        End If
    End Sub

    '// Stops
    Private Structure TypeStopInfo
        ''' <summary>
        ''' The stop object can be set only through the constructor; the remaining fields start at
        ''' their defaults.
        ''' </summary>
        Public ReadOnly oStop As CStopBase
        Public bEnabled As Boolean
        Public bOptimize As Boolean
        ''' <summary>
        ''' The optimize flags and the min, max, increment, optimized and default arrays are indexed
        ''' by the stop's parameter number.
        ''' </summary>
        Public abOptimize As Boolean()
        Public afMinParam As Single()
        Public afMaxParam As Single()
        Public afIncParam As Single()
        Public afOptParam As Single()
        Public afDefParam As Single()

        Public Sub New(ByVal oStop As CStopBase)
            Me.New()
            Me.oStop = oStop
        End Sub

    End Structure

    '// Cached exits
    Private Structure tCachedExits
        ''' <summary>
        ''' Symbol, periodicity, compression, record count, end record and last-bar prices together
        ''' form the lookup key checked by GetCachedExits.
        ''' </summary>
        Public sModel As String
        Public sSymbol As String
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Integer
        Public lNumRec As Long
        Public nEndRec As Long
        Public fOpenPrice As Single
        Public fHighPrice As Single
        Public fLowPrice As Single
        Public fClosePrice As Single
        Public fVolume As Single
        ''' <summary>
        ''' Compared with Now by the timed ResetCachedStops to expire the slot.
        ''' </summary>
        Public dCreation As Date

        Public abLongFilterPass() As Boolean
        Public abShortFilterPass() As Boolean
        Public bCachedFilter As Boolean

        Public bPassAll As Boolean

        ''' <summary>
        ''' Hold one exit result per entry record, valid only where the matching abCalculated flag
        ''' is True.
        ''' </summary>
        Public atLongs() As tPSTD
        Public atShorts() As tPSTD

        Public abCalculatedLong() As Boolean
        Public abCalculatedShort() As Boolean

        ''' <summary>
        ''' Marks the slot active; the timed reset clears it, and GetCachedExits reuses inactive
        ''' slots first.
        ''' </summary>
        Public bModelCached As Boolean

        ''' <summary>
        ''' Drops the arrays and zeroes lNumRec so the slot cannot match a non-empty series.
        ''' bModelCached is left for the caller to clear.
        ''' </summary>
        Public Sub Dispose()
            lNumRec = 0
            abLongFilterPass = Nothing
            abShortFilterPass = Nothing
            atLongs = Nothing
            atShorts = Nothing
            abCalculatedLong = Nothing
            abCalculatedShort = Nothing
        End Sub
    End Structure

    ' //Execution
    Friend Structure TypeEntryExecution
        ''' <summary>
        ''' Holds the entry execution mode plus its optimization ranges. The range modes read at
        ''' least two default values.
        ''' </summary>
        Public msName As String
        Public mnExecution As enumEntryExecution

        Public mnEnterTrades As enumEnterTrades
        Public mnOptimizeBy As enuCalculationType

        '// store optimization parameter
        Public bEnabled As Boolean
        Public bOptimize As Boolean

        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single

    End Structure
    Friend Structure TypeExitExecution
        Public msName As String
        Public mnExecution As enumExitExecution

        Public mnOptimizeBy As enuCalculationType
    End Structure
    ''' <summary>
    ''' Holds the re-entry mode plus its optimization ranges. Any mode other than enuNone reads
    ''' three default values.
    ''' </summary>
    Friend Structure TypeReEntryExecution
        Public msName As String
        Public mnExecution As enumReEntryExecution

        Public mnOptimizeBy As enuCalculationType

        '// store optimization parameter
        Public bEnabled As Boolean
        Public bOptimize As Boolean

        Public mnNumParam As Integer
        Public abOptimize() As Boolean
        Public afMinParam() As Single
        Public afMaxParam() As Single
        Public afIncParam() As Single
        Public afOptParam() As Single
        Public afDefParam() As Single
    End Structure

    '// signal state
    Private Enum enuSignalState
        None = 0
        InLong = 1
        PendingLong = 2
        PendingExitLong = 3
        ReEntryLong = 4
        InShort = 5
        PendingShort = 6
        PendingExitShort = 7
        ReEntryShort = 8
    End Enum

    ' //Execution
    Friend Enum enumEntryExecution
        ''' <summary>
        ''' Only enuMarketRange and enuLimitRange cause DoAssistant to list entry parameters.
        ''' </summary>
        enuStopMarketDisabled = 0
        enuMarketOnClose = 1
        enuMarketOnOpen = 2
        enuMarketRange = 3
        enuLimitRange = 4
        enuSWLevel = 5
    End Enum
    Public Enum enumExitExecution
        enuMarketOnClose = 0
        enuMarketOnOpen = 1
        enuStopMarket = 2

        enuMarketOnCloseThruStop = 3

        enuMarketReversal = 4
    End Enum
    Friend Enum enumReEntryExecution
        ''' <summary>
        ''' With enuNone, DoAssistant lists no re-entry parameters.
        ''' </summary>
        enuNone = 0
        enuReEnter = 1
        enuReverse = 2
    End Enum
    Friend Enum enumEnterTrades
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

    ''' <summary>
    ''' One trade's entry and exit bars, its entry price and its stop levels; this is what the exit
    ''' cache stores per entry record.
    ''' </summary>
    Friend Structure tPSTD
        Public nRec As Integer '// current record
        Public nBarSigEntry As Integer ' // barnumber for signal open
        Public nBarSigExit As Integer ' // barnumber for exit signal open
        Public nBarEntry As Integer ' // barnumber for entry active OtherOpens others always
        Public nBarExit As Integer ' // barnumber for exit active Other
        Public sigExit As Integer '//what signal exited the position?
        Public fPrcEntry As Single  '// actual entry Price
        Public fLossLevel As Single ' // PSTD levels
        Public sLossStop As String ' // PSTD type
        Public fProfitLevel As Single
        Public sProfitStop As String ' // PSTD type




        Public asStops As String() '//If more than one and multiples will fire on same day then this will dynamically expand to show them all
        Public afStopLevels As Single() '//The various stop levels that could be in effect.
        Public abStopActive As Boolean()

        Public nNumStops As Integer
    End Structure

End Class
