' Supports the batch download with progress and status reporting, cancellation checks, merging of
' split and dividend files, upkeep of the single history cache file, single-symbol downloads and a
' wait for other processes that are updating. Almost all feedback goes through the progress form
' moFrm: a file bar from 0 to 100, an overall bar, and minor and major status lines. The status
' handlers skip the update when moFrm is Nothing, but the progress handlers call it directly.
' Cancellation is read from mbUserAbort, from goProcess when running silently, and from
' moUpdateHistThread, and is raised as a CNSException with enuUserAbort. Phase weights live in
' madProcessPercent, and per-symbol-type weights come from CalculateOverallProgressFractions.
Option Strict Off
Option Explicit On
Imports System.IO
Imports EldeLin
Imports OSUtility
Imports OSUtility.modUtility
Imports System.Data.OleDb

Imports System.Runtime.InteropServices


Partial Public Class CBatchDownload
	Implements EldeLin.IOmniDataBatchDownload

	''' <summary>
	''' Merges every non-archive split or dividend file of this symbol type into one list keyed by
	''' symbol, saves it as an archive file, then deletes the merged files. The overall bar moves
	''' from its value on entry by up to dOverallPercent. For example, with a base of 40,
	''' dOverallPercent 10 and 4 files, it reads 40, 43, 45 and 48 while looping, then 50 at the
	''' end.
	''' </summary>
	Private Sub CompactSplitFiles(ByVal nSymbolType As enuSymbolType, ByVal bDividends As Boolean, ByVal dOverallPercent As Double)

		Dim tFileInfo() As TypeFileInfo
		Dim nNumFiles As Integer
		Dim nFile As Integer
		Dim dLastDate As Date
		Dim oSplits As System.Collections.SortedList
		Dim nSymbol As Integer
		Dim tSymbolSplit As CSymbolSplit
		Dim oAllSplits As System.Collections.SortedList
		Dim lStartTime As Long
		Dim sSymbolTypeName As String
		Dim nBaseProgressOverall As Integer

		' MinValue acts as a marker. It stays MinValue when every file is an archive, and in that
		' case nothing is saved or deleted.
		dLastDate = DateTime.MinValue
		sSymbolTypeName = SymbolTypeDisplayName(nSymbolType)

		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Compacting %2...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits"))))
		Log("{0}: Compacting {1}...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")))

		'-- File counter does not apply here. Need to reset progress bar.
		moFrm.SetProgressFile(0)
		lStartTime = Date.Now.Ticks


		goDBUpdates.GetFileInfo(IIf(bDividends, enuFileType.enuDividends, enuFileType.enuSplits), "US", nSymbolType, New DateTime(1970, 1, 1), False, tFileInfo, nNumFiles)
		' The base is captured once so that each file adds its share to the same starting point,
		' instead of the shares adding up on top of each other.
		nBaseProgressOverall = moFrm.ProgressOverall
		If (nNumFiles > 0) Then
			oAllSplits = New System.Collections.SortedList
			For nFile = 0 To nNumFiles - 1
				' A cancel throws out of the loop before the save, so the source files are left in
				' place and no archive is written.
				CheckHistUpdateCanceled()
				If Not tFileInfo(nFile).bArchive Then
					TraceInfo("{0}: Compacting {1} ({2})...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")), tFileInfo(nFile).sFileName)
					moFrm.SetStatusMessageMinor(TL("%1: Compacting %2 for %3...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")), tFileInfo(nFile).dFileDate.ToShortDateString))
					oSplits = Nothing
					' oSplits is cleared before the ByRef load so a list from the previous file
					' can't be reused if nothing new is assigned.
					goDBUpdates.LoadSplits("US", nSymbolType, tFileInfo(nFile).dFileDate, tFileInfo(nFile).bArchive, bDividends, False, oSplits)
					For nSymbol = 0 To oSplits.Count - 1
						tSymbolSplit = oSplits.GetByIndex(nSymbol)
						' The first CSymbolSplit seen for a symbol becomes the accumulator for
						' that symbol. Splits from later files are appended to it in the order
						' GetFileInfo listed the files.
						If (oAllSplits.Contains(tSymbolSplit.tSymbol.sSymbol)) Then
							CType(oAllSplits.Item(tSymbolSplit.tSymbol.sSymbol), CSymbolSplit).Add(tSymbolSplit.atSplits, tSymbolSplit.nNumSplits)
						Else
							oAllSplits.Add(tSymbolSplit.tSymbol.sSymbol, tSymbolSplit)
						End If
					Next nSymbol
					' This keeps the date of the last non-archive file in list order. That date
					' becomes the archive's date in SaveSplits.
					dLastDate = tFileInfo(nFile).dFileDate
				End If

				' The index is used before it advances, so with 4 files the file bar shows 0, 25,
				' 50 and 75. The final overall update after the loop supplies the remaining share.
				moFrm.SetProgressFile(CInt(100 * nFile / nNumFiles))
				moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
				' A short sleep plus DoEvents keeps the form responsive during the loop, so a
				' Cancel click can set the flags that CheckHistUpdateCanceled reads.
				If (Not moUpdateHistThread Is Nothing) Then
					moUpdateHistThread.Sleep(1)
				End If
				System.Windows.Forms.Application.DoEvents()
			Next nFile

			'-- if any files were found, save everything
			If (dLastDate <> DateTime.MinValue) Then
				' Files are deleted only after SaveSplits returns, so a throwing save leaves every
				' source file on disk.
				goDBUpdates.SaveSplits("US", nSymbolType, dLastDate, True, bDividends, False, oAllSplits)
				For nFile = 0 To nNumFiles - 1
					If (tFileInfo(nFile).bArchive = False) Then
						File.Delete(tFileInfo(nFile).sFileName)
					End If
				Next nFile
			End If
		End If
		TraceTiming(lStartTime, String.Format("Compacting for {0} {1} files took ", nNumFiles, CStr(IIf(bDividends, "dividend", "split"))))

		' This runs even when no files were found, so the overall bar always ends at base plus
		' dOverallPercent.
		moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Apply splits completed.", sSymbolTypeName))

	End Sub

	''' <summary>
	''' Builds the history cache file only when the cache object exists, the file is missing, and
	''' the database is not set for partial batch download. In maintenance mode, cancel requests go
	''' to ProcessIsCancelled and the cache's own status display is off. Otherwise that status
	''' display is on and cancelling is disabled.
	''' </summary>
	Private Sub CreateCacheFile(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

		If (Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType)) Then
			If Not (goOneHistoryFile Is Nothing) Then
				If (Not goOneHistoryFile.Exists()) Then
					If (mbMaintenance) Then
						goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
					End If
					goOneHistoryFile.StatusEnabled = (Not mbMaintenance)
					goOneHistoryFile.CancelEnabled = mbMaintenance
					goOneHistoryFile.Create()
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Under the same conditions and maintenance settings as CreateCacheFile, loads an existing
	''' cache file and saves it back.
	''' </summary>
	Private Sub UpdateCacheFile(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

		If (Not goOneHistoryFile Is Nothing) Then
			If (goOneHistoryFile.Exists()) Then
				If (Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType)) Then
					If (mbMaintenance) Then
						goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
					End If
					goOneHistoryFile.StatusEnabled = (Not mbMaintenance)
					goOneHistoryFile.CancelEnabled = mbMaintenance
					goOneHistoryFile.Load()
					goOneHistoryFile.Save()
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Applies the saved data to an existing cache file and then unloads it, under the same
	''' conditions and maintenance settings as UpdateCacheFile.
	''' </summary>
	Private Sub UpdateCacheFileComplete(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

		If (Not goOneHistoryFile Is Nothing) Then
			If (goOneHistoryFile.Exists()) Then
				If (Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType)) Then
					If (mbMaintenance) Then
						goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
					End If
					goOneHistoryFile.StatusEnabled = (Not mbMaintenance)
					goOneHistoryFile.CancelEnabled = mbMaintenance
					goOneHistoryFile.UpdateWithSavedData()
					goOneHistoryFile.Unload()
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Treats a missing moUpdateHistThread as a cancel. It therefore always throws unless it is
	''' called while the history update thread object is set, as in CompactSplitFiles.
	''' </summary>
	Private Sub CheckHistUpdateCanceled()
		If ProcessIsCancelled() OrElse moUpdateHistThread Is Nothing OrElse moUpdateHistThread.MustStop OrElse moUpdateHistThread.Canceled Then
			Throw New CNSException(enuNSError.enuUserAbort)
		End If
	End Sub

	''' <summary>
	''' The lighter check, used outside the history thread, looks only at ProcessIsCancelled.
	''' </summary>
	Private Sub CheckUpdateCanceled()
		If ProcessIsCancelled() Then
			Throw New CNSException(enuNSError.enuUserAbort)
		End If
	End Sub

	''' <summary>
	''' Fills the phase weights madProcessPercent(0) to (11). In the first branch each set of
	''' weights adds up to 1.0, with slots 7 and 8 at zero.
	''' </summary>
	Private Sub SetPercentageStatusValues(ByVal bLanraFen As Boolean, ByVal bMaintenance As Boolean, ByVal bHistUpdate As Boolean)

		'-- modify the current progress time proportions to include the OmniScan phase
		If bLanraFen And Not bMaintenance Then
			If bHistUpdate Then
				madProcessPercent(0) = 0.05 '-- Overall initialization percent
				madProcessPercent(1) = 0.03 : madProcessPercent(2) = 0.07 '-- download securities, industry files
				madProcessPercent(3) = 0.05 '-- Download list files
				madProcessPercent(4) = 0.05 '-- Determine history file start dates
				madProcessPercent(5) = 0.05 '-- compacting files
				madProcessPercent(6) = 0.4 '-- history download
				madProcessPercent(7) = 0 : madProcessPercent(8) = 0 '-- not used
				madProcessPercent(9) = 0.1 '-- apply dividends
				madProcessPercent(10) = 0.05 '-- clean up: transfer to local, unzip, etc.
				madProcessPercent(11) = 0.15 '-- Omniscan File update
			Else
				madProcessPercent(0) = 0.2 '-- Overall initialization percent
				madProcessPercent(1) = 0.03 : madProcessPercent(2) = 0.07 '-- download securities, industry files
				madProcessPercent(3) = 0.05 '-- Download list files
				madProcessPercent(4) = 0.05 '-- Determine history file start dates
				madProcessPercent(5) = 0.1 '-- compacting files
				madProcessPercent(6) = 0.05 '-- history download
				madProcessPercent(7) = 0 : madProcessPercent(8) = 0 '-- not used
				madProcessPercent(9) = 0.15 '-- apply dividends
				madProcessPercent(10) = 0.05 '-- clean up: transfer to local, unzip, etc.
				madProcessPercent(11) = 0.25 '-- Omniscan File update
			End If
		Else
			' This branch sets slots 0 to 8 only. Slots 9 to 11 keep whatever values they held
			' before the call.
			If bHistUpdate Then
				madProcessPercent(0) = 0.08 '-- Overall initialization percent
				madProcessPercent(1) = 0 : madProcessPercent(2) = 0 '-- download securities, industry files
				madProcessPercent(3) = 0.02 '-- Download list files
				madProcessPercent(4) = 0.6 '-- Determine history file start dates
				madProcessPercent(5) = 0.05 '-- compacting files
				madProcessPercent(6) = 0.05 '-- history download
				madProcessPercent(7) = 0.15 : madProcessPercent(8) = 0.04
			Else
				madProcessPercent(0) = 0.33 '-- Overall initialization percent
				madProcessPercent(1) = 0 : madProcessPercent(2) = 0 '-- download securities, industry files
				madProcessPercent(3) = 0.33 '-- Download list files
				madProcessPercent(4) = 0 '-- Determine history file start dates
				madProcessPercent(5) = 0 '-- compacting files
				madProcessPercent(6) = 0 '-- history download
				madProcessPercent(7) = 0.28 : madProcessPercent(8) = 0.05
			End If
		End If

	End Sub

	''' <summary>
	''' Byte-level transfer callback. The overall bar is mnProgressInitial + mdProgressFraction ×
	''' done/total. For example, initial 30, fraction 20 and 500 of 1000 bytes give a file bar of 50
	''' and an overall bar of 40. A zero total is skipped, which avoids dividing by zero.
	''' </summary>
	Private Sub DalrizaTransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

		Dim sStackDetails As String = String.Empty

		Try
			If lTotalBytes > 0 Then
				moFrm.SetProgressFile(CInt(100 * lNumBytesTransfered / lTotalBytes))
				moFrm.SetProgressOverall(CInt(moActiveDownload.mnProgressInitial + moActiveDownload.mdProgressFraction * (lNumBytesTransfered / lTotalBytes)))
				moFrm.SetStatusMessageMinor(TL("%1: Download progress: %2/%3", SymbolTypeDisplayName(moActiveDownload.mnSymbolType), lNumBytesTransfered, lTotalBytes))
			End If
		Catch oExc As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackDetails)
			LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackDetails)
		End Try

	End Sub

	Private Sub TransferStatusNotify(ByVal nStatus As enuTransferStatus)

		If Not (moFrm Is Nothing) Then
			moFrm.Status = nStatus
		End If

	End Sub

	''' <summary>
	''' Statuses not listed below are ignored. Login failure, internet problem, missing file and
	''' error also change the cancel button's caption to Close.
	''' </summary>
	Private Sub DownloadStatusNotify(ByVal nDownloadStatus As enuDownloadStatus, ByVal sMessage As String)

		If Not moFrm Is Nothing Then
			Select Case nDownloadStatus
				Case enuDownloadStatus.enuMessage
					moFrm.SetStatusMessageMinor(sMessage)
				Case enuDownloadStatus.enuLoginSuccess
					moFrm.SetStatusMessageMinor(sMessage)
				Case enuDownloadStatus.enuDownloadComplete
					Call moFrm.SetStatusMessageMinor(TL("Done"))
				Case enuDownloadStatus.enuDownloadCancelled
					Call moFrm.SetStatusMessageMinor(TL("Download cancelled: %1", sMessage))
				Case enuDownloadStatus.enuLoginFailed
					moFrm.cmdCancel.Text = TL("&Close")
					moFrm.SetStatusMessageMinor(sMessage)
				Case enuDownloadStatus.enuInternetProblem
					moFrm.cmdCancel.Text = TL("&Close")
					moFrm.SetStatusMessageMinor(TL("Internet problem: %1", sMessage))
				Case enuDownloadStatus.enuFileDoesNotExist
					moFrm.cmdCancel.Text = TL("&Close")
					moFrm.SetStatusMessageMinor(TL("File does not exist: %1", sMessage))
				Case enuDownloadStatus.enuError
					moFrm.cmdCancel.Text = TL("&Close")
					moFrm.SetStatusMessageMinor(TL("Error: %1", sMessage))
			End Select
		End If

	End Sub

	''' <summary>
	''' An error message is passed through TL with a bare "%1", so the text appears as given.
	''' </summary>
	Private Sub HistUpdateStatusNotify(ByVal nStatus As enuHistoryUpdateStatus, ByVal sMessage As String)

		If Not moFrm Is Nothing Then
			Select Case nStatus
				Case enuHistoryUpdateStatus.enuMessage
					Call moFrm.SetStatusMessageMinor(sMessage)
				Case enuHistoryUpdateStatus.enuComplete
					Call moFrm.SetStatusMessageMinor(TL("Done"))
				Case enuHistoryUpdateStatus.enuCancelled
					Call moFrm.SetStatusMessageMinor(TL("Download cancelled: %1", sMessage))
				Case enuHistoryUpdateStatus.enuError
					Call moFrm.SetStatusMessageMinor(TL("%1", sMessage))
			End Select
		End If

	End Sub

	Private Sub FundamentalsFileStatus(ByVal sMessage As String)

		If Not moFrm Is Nothing Then
			moFrm.SetStatusMessageMinor(sMessage)
		End If

	End Sub

	''' <summary>
	''' This handler, along with OnFileProgress and OnOverallProgress, calls moFrm without a Nothing
	''' check, so it needs the form to be set.
	''' </summary>
	Private Sub FundamentalsFileProgress(ByVal nProgress As Integer)

		moFrm.SetProgressFile(nProgress)

	End Sub

	Private Sub OnFileStatus(ByVal sMessage As String)

		If Not moFrm Is Nothing Then
			moFrm.SetStatusMessageMinor(sMessage)
		End If

	End Sub

	Private Sub OnMajorStatus(ByVal sMessage As String)

		If Not moFrm Is Nothing Then
			moFrm.SetStatusMessage(sMessage)
		End If

	End Sub

	Private Sub OnFileProgress(ByVal nProgress As Integer)

		moFrm.SetProgressFile(nProgress)

	End Sub

	Private Sub OnOverallProgress(ByVal nProgress As Integer)

		moFrm.SetProgressOverall(nProgress)

	End Sub

	''' <summary>
	''' When running silently in another thread with goProcess set, a cancel from the main thread
	''' counts as well as the local mbUserAbort flag.
	''' </summary>
	Private Function ProcessIsCancelled() As Boolean
		If mbSilent AndAlso Not goProcess Is Nothing Then
			'-- If running silent in another thread, check for user aborts originating from the
			'   main thread.
			Return mbUserAbort OrElse goProcess.ProcessIsCanceled
		Else
			Return mbUserAbort
		End If
	End Function

	Private Sub EnableCancel(ByVal bEnable As Boolean)

		If Not moFrm Is Nothing Then
			moFrm.SetCancelable(bEnable)
		End If

	End Sub

	''' <summary>
	''' Computes per-symbol-type weights for the download phase (adDownload) and the history update
	''' phase (adUpdateHistory), and reports whether the heavy history update is used. Each type is
	''' weighted by the days since its last complete download. Unused slots (-1) stay 0. With the
	''' heavy update, the history weights share 80 and the download weights share 20; otherwise they
	''' share 15 and 65; with no history days at all, downloads get 100. For example, with two light
	''' types of 3 and 1 days, the history weights are 11.25 and 3.75 and the download weights are
	''' 48.75 and 16.25.
	''' </summary>
	Private Function CalculateOverallProgressFractions(ByRef adDownload() As Double, ByRef adUpdateHistory() As Double) As Boolean

		Dim nSymbolType As Integer
		Dim nSymbolDays As Integer
		Dim sName As String
		Dim dLastCompleteDate As Date
		Dim dLastFundamentalsDate As Date
		Dim nSymbolDaysDownload As Integer
		Dim nSymbolDaysUpdateHistoryTotal As Integer
		Dim nSymbolDownloadFactor As Double
		Dim nSymbolHistUpdateFactor As Double
		Dim nSymbolTypeProgressAdjust As Integer
		Dim bUseHeavyHistoryUpdate As Boolean
		Dim nNumFiles As Integer


		ReDim adDownload(mnNumSymbolTypes - 1)
		ReDim adUpdateHistory(mnNumSymbolTypes - 1)

		For nSymbolType = 0 To mnNumSymbolTypes - 1
			If manSymbolType(nSymbolType) <> -1 Then
				sName = SymbolTypeDisplayName(manSymbolType(nSymbolType))
				dLastCompleteDate = madLastCompleteDate(nSymbolType)
				nSymbolDays = Now.Subtract(dLastCompleteDate).Days
				' `And` evaluates both sides. A stock that is current by quotes but has an older
				' fundamentals date still gets some weight.
				If nSymbolDays = 0 And manSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeStock Then
					dLastFundamentalsDate = madFundamentalsDate(nSymbolType)
					nSymbolDays = Now.Subtract(dLastFundamentalsDate).Days
					If nSymbolDays > 0 Then
						' Any fundamentals lag of a day or more is counted as a flat 5 days.
						nSymbolDays = 5 '-- at least a week old
					End If
				End If
				adDownload(nSymbolType) = nSymbolDays
				nSymbolDaysDownload = nSymbolDaysDownload + nSymbolDays
				' The flag is sticky across the loop. Once a type trips it, whether by force, by
				' more than 60 days or by file count, later types skip the file count, and all
				' types are scaled by the heavy factors.
				bUseHeavyHistoryUpdate = mbForceUpdate Or bUseHeavyHistoryUpdate Or (nSymbolDays > 60)
				If Not bUseHeavyHistoryUpdate Then
					'-- condition: at least 15 update nums files to segregate exactly-one-update-since-last-download
					'   and same-symbol-for-whole-download-period cases
					goDBUpdates.GetFileInfo(CType(1, enuFileType), "US", manSymbolType(nSymbolType), New Date(1970, 1, 1), False, Nothing, nNumFiles)
					' The heavy path is chosen when the file count reaches MAX_NUM_QUOTE_FILES +
					' 15. That type's weight then becomes its file count instead of its day count.
					bUseHeavyHistoryUpdate = (nNumFiles >= MAX_NUM_QUOTE_FILES + 15)
					If (bUseHeavyHistoryUpdate) Then
						nSymbolDays = nNumFiles
					End If
				End If
				adUpdateHistory(nSymbolType) = nSymbolDays
				nSymbolDaysUpdateHistoryTotal = nSymbolDaysUpdateHistoryTotal + nSymbolDays
			End If
		Next nSymbolType

		If nSymbolDaysUpdateHistoryTotal > 0 Then
			If bUseHeavyHistoryUpdate Then
				nSymbolHistUpdateFactor = 80 / nSymbolDaysUpdateHistoryTotal
				nSymbolTypeProgressAdjust = 20
			Else
				nSymbolHistUpdateFactor = 15 / nSymbolDaysUpdateHistoryTotal
				nSymbolTypeProgressAdjust = 65
			End If
		Else
			nSymbolTypeProgressAdjust = 100
		End If

		If nSymbolDaysDownload > 0 Then
			nSymbolDownloadFactor = nSymbolTypeProgressAdjust / nSymbolDaysDownload
		End If

		For nSymbolType = 0 To mnNumSymbolTypes - 1
			adDownload(nSymbolType) *= nSymbolDownloadFactor
			adUpdateHistory(nSymbolType) *= nSymbolHistUpdateFactor
		Next nSymbolType

		Return bUseHeavyHistoryUpdate

	End Function

	''' <summary>
	''' Linear search that returns the first slot matching the symbol type, or -1 when there is
	''' none.
	''' </summary>
	Private Function GetSymbolTypeIndex(ByVal nSymbolType As enuSymbolType) As Integer

		Dim nIndex As Integer

		For nIndex = 0 To manSymbolType.Length - 1
			If manSymbolType(nIndex) = nSymbolType Then
				GetSymbolTypeIndex = nIndex
				Exit Function
			End If
		Next nIndex

		GetSymbolTypeIndex = -1

	End Function


	''' <summary>
	''' Downloads one symbol's history and stores it. The start is a fixed early date when no
	''' history exists anywhere; otherwise it is the last stored bar's date. Futures without an
	''' installed futures database need a connection and an entitlement first. Changed data triggers
	''' a full reload saved as new history; otherwise the bars are appended. Caches, history info
	''' and the history cache file are refreshed afterwards. A filtered exception leaves the result
	''' at its default of False.
	''' </summary>
	Public Function DownloadSymbolInternal(ByVal tSymbol As TypeSymbol) As Boolean

		Dim dStartDate As Date
		Dim tBar() As TypeBar
		Dim dBarDate() As Date
		Dim nNumBars As Integer

		Dim adOpen() As Single
		Dim adHigh() As Single
		Dim adLow() As Single
		Dim adClose() As Single
		Dim anVolume() As Single
		Dim anOpenInterest() As Single
		Dim sStackDetails As String = String.Empty
		Dim nFile As Boolean
		Dim bDataChanged As Boolean
		Dim bStartDateIncrement As Boolean


		Try
			' The abort flag is reset so that a cancel from an earlier run does not affect this
			' download.
			mbUserAbort = False

			If Not goDBCD.HistoryExists(tSymbol) AndAlso Not goDBUpdates.HistoryExists(tSymbol) Then
				dStartDate = #1/2/1970#
			Else
				' This returns False only when loading stored history threw, which has already
				' been reported through HandleDecodingException.
				If Not DetermineSymbolEndDate(tSymbol, dStartDate, bStartDateIncrement) Then
					DownloadSymbolInternal = False
					Exit Function
				End If
			End If

			'-- authorization check
			If tSymbol.nType = enuSymbolType.enuSymbolTypeFuture AndAlso Not goDBCD.IsDatabaseInstalled("US", enuSymbolType.enuSymbolTypeFuture, True) Then
				If Not goOmniDataDownload.Connected() AndAlso Not goOmniDataDownload.Connect() Then
					DownloadSymbolInternal = False
					Exit Function
				End If
				If Not CType(goOmniDataDownload, CEODNSData).LoginResult.IsEntitledForSymbolType(tSymbol.sCountry, enuSymbolType.enuSymbolTypeFuture, False) Then
					MsgBox(TL("Not entitled for futures."), vbExclamation, TL("OmniData Login"))
					DownloadSymbolInternal = False
					Exit Function
				End If
			End If

			If Not CType(goOmniDataDownload, CEODNSData).GetHistoryEx(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, _
					dStartDate, DateTime.MaxValue, 2, nNumBars, dBarDate, adOpen, adHigh, adLow, adClose, anVolume, anOpenInterest, bDataChanged) Then
				DownloadSymbolInternal = False
				Exit Function
			End If

			'-- convert dBarDate to tBarData
			ReDim tBar(nNumBars - 1)
			Dim i As Integer
			For i = 0 To nNumBars - 1
				With tBar(i)
					' Only the date part of each bar's timestamp is kept.
					.dDate = CDate(dBarDate.GetValue(i)).Date
					tBar(i).tQuote.SetQuote(adOpen(i), adHigh(i), adLow(i), adClose(i), anVolume(i))
				End With
			Next i


			' MinValue means DetermineSymbolEndDate found no bars. The first fetch already started
			' at MinValue then, so only the save is needed. Changed data with a real start date
			' refetches the whole range.
			If bDataChanged Or dStartDate = DateTime.MinValue Then
				If (dStartDate <> DateTime.MinValue) Then
					'-- fetch all the quotes for the list
					If CType(goOmniDataDownload, CEODNSData).GetHistoryEx(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, _
							DateTime.MinValue, DateTime.MaxValue, 2, nNumBars, dBarDate, adOpen, adHigh, adLow, adClose, anVolume, anOpenInterest, bDataChanged) Then
						ReDim tBar(nNumBars - 1)
						For i = 0 To nNumBars - 1
							With tBar(i)
								.dDate = CDate(dBarDate.GetValue(i)).Date
								tBar(i).tQuote.SetQuote(adOpen(i), adHigh(i), adLow(i), adClose(i), anVolume(i))
							End With
						Next i
					Else
						Call Log("{0}: DownloadSymbol - Reload the whole data failed", tSymbol.ToString())
						DownloadSymbolInternal = False
						Exit Function
					End If
				End If

				Call SaveNewHistory(tSymbol, tBar, nNumBars, False)
				nFile = True
			Else
				' True only when UpdateHistory reports true and the end date did not come from
				' cached history. That choice makes the cache file rebuild the symbol from stored
				' history rather than from the fetched bars.
				nFile = goDBUpdates.UpdateHistory(tSymbol, tBar, nNumBars, False) AndAlso (Not bStartDateIncrement)
			End If

			' These calls receive tBar, which after a reload holds the full history and otherwise
			' holds only the newly fetched bars.
			Call UpdateCachedQuotes(tSymbol, tBar, nNumBars)
			Call UpdateCachedCorrections(tSymbol, False, tBar, nNumBars)
			Call goDBCD.SetHistoryInfo(tSymbol, tBar, nNumBars, bDataChanged, False)
			Call goDBCD.DeleteFileRequest(tSymbol)

			If gbOmniScanEntitled AndAlso (Not goDBCD.IsDatabaseSetForPartialBatchDownload(tSymbol.sCountry, tSymbol.nType)) Then
				If Not goOneHistoryFile Is Nothing AndAlso goOneHistoryFile.Exists() Then
					'-- doing the history update first (more done in there), so don't bump any pointers
					If (nFile) Then
						Dim hHistFile As System.IO.BinaryWriter

						' The Finally block makes sure EndWrite releases the writer from
						' BeginWrite even if UpdateSymbolData throws.
						hHistFile = goOneHistoryFile.BeginWrite()
						Try
							goOneHistoryFile.UpdateSymbolData(tSymbol, False, True, True, hHistFile)
						Finally
							goOneHistoryFile.EndWrite(hHistFile)
						End Try

					Else
						goOneHistoryFile.UpdateSymbolData(tSymbol, tBar, nNumBars, False, False, Nothing)
					End If
				End If
			End If

			DownloadSymbolInternal = True
		Catch oExc As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackDetails)
			LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackDetails)
		End Try

	End Function

	''' <summary>
	''' Finds the date of the last stored bar, checking the cached history first, then the updates
	''' database, then the installed database. It yields MinValue when none has bars. bSymbolCached
	''' is True only when the date comes from the cached history. It returns False only when a load
	''' throws, after reporting the error against the history file name from the updates database.
	''' </summary>
	Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As Date, ByRef bSymbolCached As Boolean) As Boolean

		Dim tBar() As TypeBar
		Dim lNumBars As Integer
		Dim sFileName As String

		bSymbolCached = False
		If LoadCachedHistory(tSymbol, DateTime.MaxValue, 1, tBar, lNumBars) Then
			dEndDate = tBar(lNumBars - 1).dDate
			bSymbolCached = True
		Else
			Try
				If goDBUpdates.LoadHistory(tSymbol, DateTime.MaxValue, 1, tBar, lNumBars) Then
					' Only bars from the updates database are sorted, using TypeBar's default
					' comparison, before the last one is read. The other two sources are used as
					' loaded.
					System.Array.Sort(tBar)
					dEndDate = tBar(lNumBars - 1).dDate

				ElseIf goDBCD.LoadHistory(tSymbol, DateTime.MaxValue, 1, tBar, lNumBars) Then
					dEndDate = tBar(lNumBars - 1).dDate

				Else
					dEndDate = DateTime.MinValue
				End If
			Catch oExc As Exception
				sFileName = goDBUpdates.GetHistoryFileName(tSymbol)
				Call goDBCD.HandleDecodingException("CBatchDownload.DownloadSymbol", oExc, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
				DetermineSymbolEndDate = False
				Exit Function
			End Try
		End If

		DetermineSymbolEndDate = True

	End Function


	''' <summary>
	''' Waits for the system-wide named mutex so that only one process updates at a time, polling
	''' once a second while pumping messages. It returns False on user abort or application exit,
	''' and throws a timeout CNSException after 180 seconds. On True the calling thread owns the
	''' mutex returned through oMutex and must release it. The "finished" line is logged even when
	''' the mutex was acquired immediately.
	''' </summary>
	Private Function CheckConcurrentUpdate(ByRef oMutex As System.Threading.Mutex, ByRef bAbort As Boolean) As Boolean

		Dim dStartTime As Date
		Dim oWaitTime As System.TimeSpan

		dStartTime = Now
		oWaitTime = System.TimeSpan.FromSeconds(180)	'-- three minutes

		oMutex = New System.Threading.Mutex(False, "OmniDataUpdate")
		If (Not oMutex.WaitOne(1000, False)) Then
			'-- park here until finished
			Log("Detected a concurrent OmniData update process. Waiting for the concurrent process to finish...")
			moFrm.SetStatusMessageMinor("OmniData is currently updating from another application. Waiting for the concurrent application to finish updating...")
			While (Not oMutex.WaitOne(1000, False))
				System.Windows.Forms.Application.DoEvents()
				If mbUserAbort Then
					Log("Concurrent OmniData Update: Exiting->User aborted the process.")
					Return False

				ElseIf goGlobals.gbExit Then
					Log("Concurrent OmniData Update: Exiting->Application exit.")
					Return False

				ElseIf (System.TimeSpan.Compare(oWaitTime, System.DateTime.Now.Subtract(dStartTime)) < 0) Then
					'-- waited too long
					Log("Concurrent OmniData Update: Wait timeout.")
					Throw New CNSException(enuNSError.enuTimeout, "Timeout:  Concurrent OmniData update still running.")
				End If
			End While
		End If
		Log("Concurrent OmniData Update: The concurrent process finished.")

		Return True

	End Function

	Private Function CheckInstallSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean

		Return CheckInstallSymbolTypeV2(sCountry, nSymbolType, bUsingOmniDataFeed, bOutdated)

	End Function
End Class
