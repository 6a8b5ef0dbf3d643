' Applies a downloaded batch to the local history store: symbol renames, SQL command files,
' fundamental field refreshes, per-symbol history update files, daily quote files and price
' corrections. Each step gets its pending files from goDBUpdates.GetFileInfo, processes them in
' order, and deletes each file once it has been handled. Each step also records
' moFrm.ProgressOverall on entry and adds its own dOverallPercent share, finally setting the full
' share. Cancellation is checked inside the loops, and the loops yield through Sleep and DoEvents.
' When gbOmniScanEntitled is set and the database is not in partial batch mode, the rename and
' history steps also write to goOneHistoryFile through a writer opened with BeginWrite and closed
' with EndWrite in a Finally block.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSVendorUtils
''' <exclude />
Partial Public Class CBatchDownload
    Implements EldeLin.IOmniDataBatchDownload

#Region "Symbol Changes"
    ''' <summary>
    ''' Moves each old symbol's bars to its new symbol with RenameSymbol and mirrors the rename in
    ''' the one-history file when that file is in use. After all records it renames the cached data
    ''' once. Returns True only when nNumRenRecs is above zero, so the caller can tell whether any
    ''' rename work was done.
    ''' </summary>
    Private Function RenameSymbols(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer) As Boolean
        Dim nRenRec As Integer
        Dim nProgressOverallCur As Integer
        Dim sTime As Long
        Dim sMessage As String
        Dim oFile As BinaryWriter = Nothing

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Processing symbol's identifiers changes...", sMessage))
        EldeLin.modOTError.Log("{0}: Processing symbol's identifiers changes...", sMessage)

        moFrm.SetProgressFile(0)
        sTime = Date.Now.Ticks
        nProgressOverallCur = moFrm.ProgressOverall
        Dim dLastDownloadDate As Date
        ' With no records, no writer is opened and no cached data is renamed, but the timing, the
        ' final progress and the completion message still run.
        If nNumRenRecs > 0 Then
            If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                oFile = goOneHistoryFile.BeginWrite
                ' dLastDownloadDate is set only in this branch, and it is read only under the same
                ' entitlement and partial-download test.
                dLastDownloadDate = goDBCD.LastUpdatedDate("US", Me.moUpdateHistState.SymbolType)
            End If
            Try
                For nRenRec = 0 To nNumRenRecs - 1
                    CheckHistUpdateCanceled()
                    EldeLin.modOTError.TraceInfo("{0}: Processing symbol change: {1} => {2}...", sMessage, atRenRecs(nRenRec).tOldSym.sSymbol, atRenRecs(nRenRec).tNewSym.sSymbol)
                    atRenRecs(nRenRec).dRenameDate.AddDays(-1) ' date - 1, any data in date - need to be merged with the symbol change.
                    'update your symbol
                    'update symbol history
                    RenameSymbol(atRenRecs(nRenRec).tOldSym, atRenRecs(nRenRec).tNewSym)

                    If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                        goOneHistoryFile.RenameSymbol(dLastDownloadDate, atRenRecs(nRenRec).tOldSym, atRenRecs(nRenRec).tNewSym, oFile)
                    End If
                    ' Progress uses the index before it is incremented. For example, with 4
                    ' records and dOverallPercent 20, record index 2 reports file 50% and overall
                    ' +10. The full +20 is set after the loop.
                    moFrm.SetProgressFile(CInt(100 * nRenRec / nNumRenRecs))
                    moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * nRenRec / nNumRenRecs))

                    ' The short sleep and DoEvents keep the form responsive between records, and
                    ' the sleep runs only when an update thread object exists.
                    If Not IsNothing(moUpdateHistThread) Then
                        moUpdateHistThread.Sleep(1)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Next
                ' Sits inside the Try, so the Finally still closes the one-history writer if this
                ' call or any rename throws.
                RenameCachedData("US", nSymbolType, atRenRecs, nNumRenRecs)
            Finally
                ' The entitlement and partial-download test is evaluated again here, matching the
                ' test that opened oFile.
                If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                    goOneHistoryFile.EndWrite(oFile)
                End If
            End Try
        End If
        TraceTiming(sTime, $"Symbol changes for {nNumRenRecs} symbols took ")

        ' Sets the overall bar to the start value plus this step's whole share, even when there
        ' were no records.
        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Symbol changes completed.", sMessage))
        Return nNumRenRecs > 0
    End Function

    ''' <summary>
    ''' Merges the full history of tOldSymbol into tNewSymbol and saves the result under the new
    ''' symbol.
    ''' </summary>
    Public Sub RenameSymbol(ByVal tOldSymbol As TypeSymbol, ByVal tNewSymbol As TypeSymbol)
        Dim atTmpHist() As TypeBar
        Dim nTmpNumHist As Integer
        Dim atHist() As TypeBar
        Dim nNumHist As Integer
        Dim atNewHist() As TypeBar
        Dim nNumNewHist As Integer
        Dim sError As String = String.Empty

        Try

            ' If the old symbol's history cannot be loaded, nothing is moved and the new symbol is
            ' left untouched.
            If Not LoadHistory(tOldSymbol, Date.MaxValue, Integer.MaxValue, atTmpHist, nTmpNumHist) Then
                Return
            End If

            If LoadHistory(tNewSymbol, Date.MaxValue, Integer.MaxValue, atHist, nNumHist) Then
                ' If the new symbol already has bars, both series are combined. If CombineBars
                ' fails, the old symbol's bars alone are saved, replacing what the new symbol
                ' held.
                If Not CombineBars(atHist, nNumHist, atTmpHist, nTmpNumHist, atNewHist, nNumNewHist) Then
                    atNewHist = atTmpHist
                    nNumNewHist = nTmpNumHist
                End If
            Else
                atNewHist = atTmpHist
                nNumNewHist = nTmpNumHist
            End If

            ' The True flag is passed to SaveNewHistory here and in the other history steps, after
            ' the bars are fully assembled.
            SaveNewHistory(tNewSymbol, atNewHist, nNumNewHist, True)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' Only exceptions for which FilterNativeException returns True are logged here, with
            ' the native details it wrote into sError. Any other exception propagates to the
            ' caller.
            EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Sub

#End Region

#Region "Fundamental Fields, SQL Commands"
    ''' <summary>
    ''' Runs each pending SQL command file for the country and symbol type against goDBCD and
    ''' returns True if at least one file was found. dOverallPercent is accepted but progress is not
    ''' advanced here.
    ''' </summary>
    Private Function ProcessSQLCommands(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dOverallPercent As Double) As Boolean
        Dim atFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim sTime As Long

        sTime = Date.Now.Ticks
        Dim sMessage As String = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        ' The 1/1/1970 start date asks for pending files from that date on, the same cutoff every
        ' step in this class uses.
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuSQLCommands,
                                sCountry, nSymbolType,
                                #1/1/1970#, False,
                                atFileInfo, nNumFiles)

        For nFile = 0 To nNumFiles - 1
            EldeLin.modOTError.Log("{0}: Processing SQL Commands ({1})...", sMessage, atFileInfo(nFile).sFileName)
            moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("Processing Database Commands %1...", atFileInfo(nFile).dFileDate.ToShortDateString))
            goDBCD.ProcessSQLCommands(sCountry, nSymbolType, atFileInfo(nFile).sFileName)
            ' The delete comes after the commands run, so an exception from
            ' goDBCD.ProcessSQLCommands leaves that file on disk.
            File.Delete(atFileInfo(nFile).sFileName)

            System.Threading.Thread.Sleep(5)
            System.Windows.Forms.Application.DoEvents()
        Next

        TraceTiming(sTime, String.Format(EldeLin.modLocalize.TL("Processing SQL Commands for %1 files took ", nNumFiles)))
        Return nNumFiles > 0
    End Function

    ''' <summary>
    ''' Refreshes the data points of every field returned by goFundamentalScans, then raises one
    ''' fields-updated event after the last field rather than one event per field.
    ''' </summary>
    Private Sub UpdateFundamentalFields(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dOverallPercent As Double)
        Dim nField As Integer
        Dim sTime As Long
        Dim atFields() As TypeOmniField
        Dim nProgressOverallCur As Integer
        Dim sMessage As String

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Updating fundamental fields...", sMessage))
        EldeLin.modOTError.Log("{0}: Updating fundamental fields...", sMessage)

        moFrm.SetProgressFile(0)
        sTime = Date.Now.Ticks

        nProgressOverallCur = moFrm.ProgressOverall
        goFundamentalScans.GetFields(atFields)
        For nField = 0 To atFields.Length - 1
            CheckHistUpdateCanceled()
            EldeLin.modOTError.TraceInfo("{0}: Updating field {1}...", sMessage, atFields(nField).sName)
            moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("Updating field %1...", atFields(nField).sName))
            goFundamentalScans.UpdateFieldDataPoints(atFields(nField))

            ' For example, with 8 fields, field index 4 reports file progress 50% and overall
            ' progress of the start value plus half of dOverallPercent.
            moFrm.SetProgressFile(CInt(100 * nField / atFields.Length))
            moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * nField / atFields.Length))

            If Not IsNothing(moUpdateHistThread) Then
                moUpdateHistThread.Sleep(1)
            End If

            System.Windows.Forms.Application.DoEvents()
        Next
        ' Raised only after the loop completes, so listeners see all fields refreshed together.
        goFundamentalScans.RaiseFieldsUpdatedEvent()

        TraceTiming(sTime, $"Updating {atFields.Length} fields took ")
        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Updating fields completed.", sMessage))
    End Sub
#End Region

#Region "History Update"
    ''' <summary>
    ''' Reads each pending history update file, recovers the symbol and date from the file, and
    ''' saves the file's bars as that symbol's new history. It also refreshes the symbol in the
    ''' one-history file when that file is in use.
    ''' </summary>
    Private Sub ApplyHistoryUpdates(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dOverallPercent As Double)
        Dim atFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim tSymbol As TypeSymbol
        Dim atTmpHist() As TypeBar
        Dim nTmpNumHist As Integer
        Dim sTime As Long
        Dim sSymbol As String
        Dim sMessage As String
        Dim nProgressOverallCur As Integer
        Dim oFile As BinaryWriter = Nothing
        Dim dDate As Date

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Applying history updates...", sMessage))
        EldeLin.modOTError.Log("{0}: Applying history updates...", sMessage)

        moFrm.SetProgressFile(0)
        sTime = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuHistory,
                                "US", nSymbolType,
                                #1/1/1970#, True,
                                atFileInfo, nNumFiles)

        nProgressOverallCur = moFrm.ProgressOverall
        If nNumFiles > 0 Then
            If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                oFile = goOneHistoryFile.BeginWrite
            End If
            Try
                For nFile = 0 To nNumFiles - 1
                    CheckHistUpdateCanceled()
                    EldeLin.modOTError.TraceInfo("{0}: Processing history updates ({1})...", sMessage, atFileInfo(nFile).sFileName)
                    ' Commodity files are parsed by a separate routine, and their symbol text then
                    ' goes through ConvertASCIINameToString. Other types use the symbol as parsed.
                    If nSymbolType = EldeLin.enuSymbolType.enuSymbolTypeCommodity Then
                        'for futures, we will check for the encoded names before throwing it into the database
                        dDate = Nothing
                        CFileDatabase.ParseHistoryUpdateFileFutures(atFileInfo(nFile).sFileName,
                                      dDate, sSymbol)

                        sSymbol = CBatchDownload.ConvertASCIINameToString(sSymbol)
                    Else
                        dDate = Nothing
                        CFileDatabase.ParseHistoryUpdateFile(atFileInfo(nFile).sFileName,
                                          dDate, sSymbol)
                    End If
                    moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("%1: Processing history updates for  %2...", sMessage, sSymbol))

                    'Future history update is differnt
                    tSymbol = New TypeSymbol(sSymbol, "US", String.Empty, nSymbolType)
                    ' An empty msDebugSymbol processes every symbol; otherwise only the matching
                    ' symbol is saved and updated.
                    If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tSymbol.sSymbol Then
                        If goDBUpdates.LoadHistory(tSymbol, atFileInfo(nFile).sFileName, atTmpHist, nTmpNumHist) Then
                            If nTmpNumHist > 0 Then
                                ' Bars are sorted before saving so the stored history is in the
                                ' order defined by TypeBar's comparison. An empty result skips the
                                ' sort.
                                Array.Sort(atTmpHist)
                            End If
                            SaveNewHistory(tSymbol, atTmpHist, nTmpNumHist, True)
                        End If

                        If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                            ' This runs whether or not LoadHistory succeeded, as long as the debug
                            ' filter passed.
                            goOneHistoryFile.UpdateSymbolData(tSymbol, True, True, True, oFile)
                        End If
                    End If
                    ' Each file is deleted even when the debug filter skipped its symbol, so
                    ' skipped updates are not retried.
                    File.Delete(atFileInfo(nFile).sFileName)
                    moFrm.SetProgressFile(CInt(100 * nFile / nNumFiles))
                    moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * nFile / nNumFiles))

                    If Not IsNothing(moUpdateHistThread) Then
                        moUpdateHistThread.Sleep(1)
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Next

            Finally
                If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                    goOneHistoryFile.EndWrite(oFile)
                End If
            End Try
        End If

        TraceTiming(sTime, $"Applying history updated for {nNumFiles} symbol took ")
        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Apply history updates completed.", sMessage))
    End Sub

    ''' <summary>
    ''' Restores the characters "/" and ":" from the placeholders {47} and {58} in an encoded name.
    ''' For example, "AB{58}C{47}D" becomes "AB:C/D".
    ''' </summary>
    Public Shared Function ConvertASCIINameToString(ByVal sFileName As String) As String
        Dim sError As String = String.Empty
        Dim sString As String
        Try
            sString = sFileName

            ' Replacement happens only when "{58}" appears after the first character. A name
            ' containing only "{47}", or starting with "{58}", is returned unchanged.
            If sFileName.IndexOf("{58}") > 0 Then
                sString = sFileName.Replace("{47}", "/")
                sString = sString.Replace("{58}", ":")
            End If
            Return sString

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' When a filtered exception is logged, the function reaches its end and returns
            ' Nothing.
            EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

        End Try
    End Function

    ''' <summary>
    ''' Moves daily quote files into the history database in batches of up to 60 files, giving each
    ''' batch an equal share of the file and overall progress.
    ''' </summary>
    Private Sub SaveQuotes(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dOverallPercent As Double)
        Dim atFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nNumFilesSet As Integer
        Dim nFileCur As Integer
        Dim nProgressOverallCur As Integer
        Dim sMessage As String
        Dim dLastSplitDate As Date

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Updating the history database...", sMessage))
        EldeLin.modOTError.Log("{0}: Updating the history database...", sMessage)

        moFrm.SetProgressFile(0)
        Dim sTime As Long = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuQuote,
                                "US", nSymbolType,
                                #1/1/1970#, False,
                                atFileInfo, nNumFiles)

        ' The newest file is held back when its date is later than the last complete date. For
        ' example, if the last complete date is the 10th and the newest file is dated the 11th,
        ' that file is not processed in this run.
        dLastSplitDate = goDBCD.LastCompleteDate("US", nSymbolType)
        If nNumFiles > 0 AndAlso atFileInfo(nNumFiles - 1).dFileDate.Date > dLastSplitDate.Date Then
            nNumFiles = nNumFiles - 1
        End If
        ' For example, 120 files give 2 sets, and each 60-file batch receives 50 file percent and
        ' half of dOverallPercent.
        Dim nNumSets As Integer = Math.Max(CInt(nNumFiles / 60), 1)

        moFrm.SetProgressFile(0)
        nProgressOverallCur = moFrm.ProgressOverall
        ' A Do loop with the test at the bottom runs at least once. With no files,
        ' SaveQuotesForRange is called with a count of zero and its loops do nothing.
        Do
            If nFileCur + 60 > nNumFiles Then
                nNumFilesSet = nNumFiles - nFileCur
            Else
                nNumFilesSet = 60
            End If

            SaveQuotesForRange(nSymbolType, atFileInfo, nFileCur, nNumFilesSet, 100 / nNumSets, dOverallPercent / nNumSets)
            nFileCur += nNumFilesSet
        Loop While nFileCur < nNumFiles

        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Update history database completed.", sMessage))
    End Sub

    ''' <summary>
    ''' Covers files nStartIndex through nStartIndex + nCount - 1. The first pass groups every quote
    ''' by symbol into one CMultiBars per symbol, one bar per file date. The second pass writes each
    ''' symbol's history info and appends its bars, then trims the day quote files. The batch's
    ''' files are deleted at the end.
    ''' </summary>
    Private Sub SaveQuotesForRange(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal atFileInfo() As TypeFileInfo, ByVal nStartIndex As Integer, ByVal nCount As Integer, ByVal dFilePercent As Double, ByVal dOverallPercent As Double)
        Dim nFile As Integer
        Dim nQuote As Integer
        Dim atQuotes() As System.Collections.SortedList
        Dim tQuote As CSymbolQuote
        Dim tBar As TypeBar
        Dim sTime As Long
        Dim sMessage As String
        Dim tNewHist As TypeHistoryInfo
        Dim tMultiBars As CMultiBars
        Dim oSymbolBars As System.Collections.SortedList
        Dim nProgressFileCur As Integer
        Dim nProgressOverallCur As Integer

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        sTime = Date.Now.Ticks
        ' Keyed by TypeSymbol, so each symbol appears once however many files quote it.
        oSymbolBars = New System.Collections.SortedList(10000)
        ' atQuotes is indexed from zero for the batch, while atFileInfo is offset by nStartIndex.
        ReDim atQuotes(nCount - 1)
        'db updates Pre process code
        For nFile = 0 To nCount - 1
            CheckHistUpdateCanceled()
            EldeLin.modOTError.TraceInfo("{0}: Pre-processing quotes ({1})...", sMessage, atFileInfo(nFile + nStartIndex).sFileName)
            'goDBUpdates load quotes
            moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("%1: Pre-processing quotes for  %2...", sMessage, atFileInfo(nFile + nStartIndex).dFileDate.ToShortDateString))
            goDBUpdates.LoadQuotes("US", nSymbolType, atFileInfo(nFile + nStartIndex).dFileDate, False, atQuotes(nFile))

            For nQuote = 0 To atQuotes(nFile).Count - 1
                CheckHistUpdateCanceled()
                tQuote = CType(atQuotes(nFile).GetByIndex(nQuote), CSymbolQuote)
                If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tQuote.tSymbol.sSymbol Then
                    ' The non-generic SortedList returns Nothing for a missing key, which is how a
                    ' symbol's first quote in the batch is detected.
                    tMultiBars = CType(oSymbolBars.Item(tQuote.tSymbol), CMultiBars)
                    If tMultiBars Is Nothing Then
                        tMultiBars = New CMultiBars(tQuote.tSymbol, nCount)
                        oSymbolBars.Add(tQuote.tSymbol, tMultiBars)
                    End If
                    tBar.tQuote = tQuote.tQuote
                    ' Each bar takes its date from the quote file's date, not from the quote
                    ' itself.
                    tBar.dDate = atFileInfo(nFile + nStartIndex).dFileDate
                    tMultiBars.AddBar(tBar, False)
                End If
            Next
            If mbSilent Then
                moUpdateHistThread.Sleep(5)
            End If
        Next

        moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("%1: Adding the quotes to the history database...", sMessage))
        nProgressFileCur = moFrm.ProgressFile
        nProgressOverallCur = moFrm.ProgressOverall
        For nQuote = 0 To oSymbolBars.Count - 1
            CheckHistUpdateCanceled()
            tMultiBars = CType(oSymbolBars.GetByIndex(nQuote), CMultiBars)
            ' Start and end dates come from the first and last bars held by CMultiBars. The last
            ' bar supplies the latest quote.
            tNewHist.dStartDate = tMultiBars.Bars(0).dDate
            tNewHist.dEndDate = tMultiBars.Bars(tMultiBars.NumBars - 1).dDate
            tNewHist.tLastBar = tMultiBars.Bars(tMultiBars.NumBars - 1).tQuote
            If tMultiBars.NumBars > 1 Then
                ' With two or more bars, the previous close is the close of the next-to-last bar;
                ' a single bar stores Single.MinValue instead.
                tNewHist.fPrevClose = tMultiBars.Bars(tMultiBars.NumBars - 2).tQuote.fClose
            Else
                tNewHist.fPrevClose = Single.MinValue
            End If
            tNewHist.tSymbol.nType = nSymbolType
            goDBCD.SetHistoryInfo("US", nSymbolType, tMultiBars.Symbol.sSymbol, tNewHist, False)

            CheckHistUpdateCanceled()
            If mbSilent Then
                moUpdateHistThread.Sleep(5)
            End If
            ' Appended to goDBUpdates, while the summary above goes to goDBCD.
            goDBUpdates.AppendHistory(tMultiBars.Symbol, tMultiBars.Bars, tMultiBars.NumBars)

            For nFile = 0 To nCount - 1
                ' The applied symbol is removed from every day's quote list. On every 500th symbol
                ' (indexes 500, 1000 and so on) the trimmed lists are written back with
                ' goDBUpdates.SaveQuotes.
                atQuotes(nFile).Remove(tMultiBars.Symbol.sSymbol)
                If (nQuote > 0 AndAlso nQuote Mod 500 = 0) Then
                    goDBUpdates.SaveQuotes("US", nSymbolType, atFileInfo(nFile + nStartIndex).dFileDate, False, atQuotes(nFile))
                    If Not IsNothing(moUpdateHistThread) Then
                        moUpdateHistThread.Sleep(1)
                    End If
                End If
            Next
            If mbSilent Then
                moUpdateHistThread.Sleep(5)
            ElseIf nQuote Mod 100 = 0 Then
                ' Reported every 100 symbols. For example, with dFilePercent 50 and
                ' dOverallPercent 10, symbol 100 of 400 adds 12 to file progress (12.5 rounded)
                ' and 1 to overall progress (10 × 0.5 × 0.25 = 1.25).
                moFrm.SetProgressFile(nProgressFileCur + CInt(dFilePercent * nQuote / oSymbolBars.Count))
                moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * (dFilePercent * 0.01) * nQuote / oSymbolBars.Count))
                CheckHistUpdateCanceled()
                If Not IsNothing(moUpdateHistThread) Then
                    moUpdateHistThread.Sleep(5)
                End If
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

        ' Deletes only this batch's files, using absolute indexes into atFileInfo.
        For nFile = nStartIndex To nStartIndex + nCount - 1
            File.Delete(atFileInfo(nFile).sFileName)
        Next

        TraceTiming(sTime, $"Update history for {nCount} quote files, {oSymbolBars.Count} symbols took ")

        ' nProgressOverallCur was captured before the second pass, so this sets the batch's full
        ' share from that point.
        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))
    End Sub
#End Region

#Region "Correction Update"
    ''' <summary>
    ''' Collects correction bars from every pending corrections file into one CMultiBars per symbol,
    ''' splitting them by date. Bars dated on or before the last complete date go to the main
    ''' history through goDBCD. Later bars go to the pending update store through goDBUpdates. Files
    ''' are deleted only after both sets are applied.
    ''' </summary>
    Private Sub ApplyCorrections(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dOverallPercent As Double)
        Dim atFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim nSymbol As Integer
        Dim tSymbolCorrections As CSymbolCorrection
        Dim atCorrectionsForNewHist As System.Collections.SortedList
        Dim atCorrectionsForCorrectHist As System.Collections.SortedList
        Dim atCorrectionsForHist As System.Collections.SortedList
        Dim sTime As Long
        Dim oSymbolBars As System.Collections.SortedList
        Dim oMultiBars As CMultiBars
        Dim sMessage As String
        Dim nProgressOverallCur As Integer

        sMessage = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Applying price corrections...", sMessage))
        EldeLin.modOTError.Log("{0}: Applying price corrections...", sMessage)
        moFrm.SetProgressFile(0)
        sTime = Date.Now.Ticks

        Dim dHistLastCompleteDate As DateTime
        atCorrectionsForNewHist = New System.Collections.SortedList(100)
        atCorrectionsForCorrectHist = New System.Collections.SortedList(100)
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuCorrections,
                                "US", nSymbolType,
                                #1/1/1970#, False,
                                atFileInfo, nNumFiles)
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            EldeLin.modOTError.TraceInfo("{0}: Pre-processing corrections ({1})...", sMessage, atFileInfo(nFile).sFileName)
            moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("%1: Pre-processing corrections for  %2...", sMessage, atFileInfo(nFile).dFileDate.ToShortDateString))
            atCorrectionsForHist = Nothing
            ' The last complete date is read again for each file and truncated to the day before
            ' any comparison.
            dHistLastCompleteDate = goDBCD.LastCompleteDate("US", nSymbolType).Date
            ' atCorrectionsForHist is cleared first so each file's corrections replace the
            ' previous file's list.
            goDBUpdates.LoadCorrections("US", nSymbolType, False, atFileInfo(nFile).dFileDate, False, atCorrectionsForHist)
            For nSymbol = 0 To atCorrectionsForHist.Count - 1
                CheckHistUpdateCanceled()
                tSymbolCorrections = CType(atCorrectionsForHist.GetByIndex(nSymbol), CSymbolCorrection)
                If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tSymbolCorrections.tSymbol.sSymbol Then
                    For nCorrection As Integer = 0 To tSymbolCorrections.nNumCorrections - 1
                        ' For example, with a last complete date of the 10th, a correction for the
                        ' 10th goes to the correct-history list and one for the 11th goes to the
                        ' new-history list.
                        If tSymbolCorrections.atCorrections(nCorrection).tBar.dDate <= dHistLastCompleteDate Then
                            oSymbolBars = atCorrectionsForCorrectHist
                        Else
                            oSymbolBars = atCorrectionsForNewHist
                        End If
                        oMultiBars = CType(oSymbolBars.Item(tSymbolCorrections.tSymbol), CMultiBars)
                        If oMultiBars Is Nothing Then
                            ' A symbol can appear in both lists when its corrections span the
                            ' cutoff date.
                            oMultiBars = New CMultiBars(tSymbolCorrections.tSymbol, nNumFiles)
                            oSymbolBars.Add(tSymbolCorrections.tSymbol, oMultiBars)
                        End If
                        oMultiBars.AddBar(tSymbolCorrections.atCorrections(nCorrection).tBar, True)
                    Next
                End If
            Next
        Next

        nProgressOverallCur = moFrm.ProgressOverall
        moFrm.SetStatusMessageMinor(EldeLin.modLocalize.TL("%1: Applying corrections to the history database...", sMessage))
        For nSymbol = 0 To atCorrectionsForCorrectHist.Count - 1
            CheckHistUpdateCanceled()
            oMultiBars = CType(atCorrectionsForCorrectHist.GetByIndex(nSymbol), CMultiBars)
            ' Corrections to dates already complete are written into the main history database.
            goDBCD.UpdateHistory(oMultiBars.Symbol, oMultiBars.Bars, oMultiBars.NumBars, False)
            If mbSilent Then
                moUpdateHistThread.Sleep(1)
            ElseIf nSymbol Mod 10 = 0 Then
                ' Both loops report progress against the combined count of both lists, so the bar
                ' runs once from start to end across the two passes.
                moFrm.SetProgressFile(CInt(100 * nSymbol / (atCorrectionsForCorrectHist.Count + atCorrectionsForNewHist.Count)))
                moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * nSymbol / (atCorrectionsForCorrectHist.Count + atCorrectionsForNewHist.Count)))

                If Not IsNothing(moUpdateHistThread) Then
                    moUpdateHistThread.Sleep(5)
                End If
                System.Windows.Forms.Application.DoEvents()
            End If
        Next
        For nSymbol = 0 To atCorrectionsForNewHist.Count - 1
            CheckHistUpdateCanceled()
            oMultiBars = CType(atCorrectionsForNewHist.GetByIndex(nSymbol), CMultiBars)
            ' Corrections newer than the cutoff go to the pending updates rather than the main
            ' database.
            goDBUpdates.UpdateHistory(oMultiBars.Symbol, oMultiBars.Bars, oMultiBars.NumBars, False)
            If mbSilent Then
                moUpdateHistThread.Sleep(1)
            ElseIf nSymbol Mod 10 = 0 Then
                ' For example, with 30 symbols already corrected and 70 new, new-list index 20
                ' reports 100 × (30 + 20) / 100 = 50%.
                moFrm.SetProgressFile(CInt(100 * (atCorrectionsForCorrectHist.Count + nSymbol) / (atCorrectionsForCorrectHist.Count + atCorrectionsForNewHist.Count)))
                moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent * (atCorrectionsForCorrectHist.Count + nSymbol) / (atCorrectionsForCorrectHist.Count + atCorrectionsForNewHist.Count)))

                If Not IsNothing(moUpdateHistThread) Then
                    moUpdateHistThread.Sleep(5)
                End If
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

        ' Deletes every corrections file after both lists are applied, so a failure part way keeps
        ' all the files on disk.
        For nFile = 0 To nNumFiles - 1
            File.Delete(atFileInfo(nFile).sFileName)
        Next

        TraceTiming(sTime, $"Applying corrections for {nNumFiles} correction files, {atCorrectionsForCorrectHist.Count + atCorrectionsForNewHist.Count} symbols took ")

        moFrm.SetProgressOverall(nProgressOverallCur + CInt(dOverallPercent))

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, EldeLin.modLocalize.TL("%1: Apply corrections completed.", sMessage))
    End Sub
#End Region

End Class
