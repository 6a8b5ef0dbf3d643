' Applies downloaded update files to the local databases, one kind of file per method, with each
' method asking goDBUpdates for the pending files of its type and symbol type. Each file is handed
' in turn to a goDBCD method and is then usually deleted, while the form's file and overall
' progress bars advance. Most loops call CheckHistUpdateCanceled and Application.DoEvents between
' files, so cancellation is checked and the UI keeps responding. File-command files are read line
' by line into DELETE and COMPACT operations, which IsInsideRootPath confines to gsRootPath. Each
' progress-reporting method reads moFrm.ProgressOverall when it starts and adds a share scaled by
' dOverallPercent, so the phases must run one after another.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = ICSharpCode.SharpZipLib
Imports System.Threading
Imports System.IO
Imports Microsoft.Win32
Imports EldeLin.modGlobal
Imports RaltaTra.modPrilaVikStorage
Imports RaltaTra.modDataGlobal
Imports RaltaTra.modPrilaVikMain
Imports OSUtility.modFileUtils
Imports System.Collections.Specialized
Imports OSUtility
Imports EldeLin
Imports EldeLin.modFormatUtils
Imports System.Text.RegularExpressions

Partial Public Class CBatchDownload
	Implements EldeLin.IOmniDataBatchDownload


	''' <summary>
	''' In check-only mode the loop stops at the first file whose definition update returns True and
	''' deletes nothing, so the result says whether any pending file applies. Otherwise every file
	''' is applied and deleted, and True means at least one succeeded. With no files the result is
	''' False.
	''' </summary>
	Private Function UpdateDBDefinition(ByVal nSymbolType As enuSymbolType, ByVal bCheckOnly As Boolean) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim sSymbolType As String
		Dim bOneOK As Boolean = False

		nStart = Date.Now.Ticks
		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		If (Not bCheckOnly) Then
			HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Database Definition...", sSymbolType))
		End If
		Log("{0}: Updating Database Definition (Check only = %2)...", sSymbolType, bCheckOnly)

		' Every GetFileInfo call in this class passes #1/1/1970# and False; only the file type,
		' the country and the symbol type vary.
		goDBUpdates.GetFileInfo(enuFileType.enuDatabaseUpdate, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		For i = 0 To nCount - 1
			Log("{0}: Updating Database Definition ({1})...", sSymbolType, oFiles(i).sFileName)
			If (Not bCheckOnly) Then
				moFrm.SetStatusMessageMinor(TL("Updating Database Definition  %1...", oFiles(i).dFileDate.ToShortDateString))
			End If
			If (goDBCD.UpdateDatabaseDefinition("US", nSymbolType, oFiles(i).sFileName, bCheckOnly)) Then
				bOneOK = True
				' Leaving the loop before the delete keeps the file on disk for a later run that
				' is not check-only.
				If (bCheckOnly) Then Exit For
			End If

			If (Not bCheckOnly) Then
				' The file is deleted whether or not UpdateDatabaseDefinition returned True.
				File.Delete(oFiles(i).sFileName)
				Thread.Sleep(5)
			End If
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format(TL("Updating Database for %1 files took (Check only = %2)", nCount, bCheckOnly)))

		Return bOneOK

	End Function

	''' <summary>
	''' Unlike the other loops, this one takes the country as a parameter. An exception from
	''' ProcessFileCommandsFile, such as an empty file or a version that is too new, propagates
	''' before File.Delete, so that file and the files after it stay on disk.
	''' </summary>
	Private Sub ProcessFileCommands(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim sSymbolType As String

		nStart = Date.Now.Ticks
		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Processing File Commands...", sSymbolType))
		Log("{0}: Processing File Commands...", sSymbolType)

		goDBUpdates.GetFileInfo(enuFileType.enuFileCommands, sCountry, nSymbolType, #1/1/1970#, False, oFiles, nCount)
		For i = 0 To nCount - 1
			Log("{0}: Processing File Commands ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("Processing Commands %1...", oFiles(i).dFileDate.ToShortDateString))
			ProcessFileCommandsFile(sCountry, nSymbolType, oFiles(i).sFileName)
			File.Delete(oFiles(i).sFileName)
			Thread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format(TL("Processing File Commands for %1 files took ", nCount)))

	End Sub

	''' <summary>
	''' The first line must be a header of the form key=version, for example "Version=1.2", and
	''' element 1 after splitting on "=" is parsed as a System.Version. A file whose header says 1.3
	''' is rejected against moVersionFCM 1.2, while an equal version is accepted. Blank lines are
	''' skipped, and every other line goes to ProcessFileCommand without being trimmed.
	''' </summary>
	Private Sub ProcessFileCommandsFile(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sCmdFile As String)
		Dim oReader As StreamReader
		Dim sBuf As String
		Dim vVersionInfo() As String
		Dim oVersion As System.Version

		' True lets the reader detect the encoding from a byte order mark.
		oReader = New StreamReader(sCmdFile, True)
		Try
			sBuf = oReader.ReadLine()
			If (sBuf Is Nothing) Then
				Throw New ApplicationException(TL("Empty SQL commands file."))
			End If
			vVersionInfo = sBuf.Split("=".ToCharArray)
			' A header with no "=" gives a one-element array, so indexing element 1 throws; a
			' malformed version string throws from the Version constructor.
			oVersion = New Version(vVersionInfo(1))
			If (oVersion.CompareTo(moVersionFCM) > 0) Then
				Throw New ApplicationException(TL("Invalid version. SQL commands file not processed."))
			End If
			While (True)
				sBuf = oReader.ReadLine()
				' Leaving through Exit Sub inside the Try still runs the Finally block, so the
				' reader is closed at end of file.
				If (sBuf Is Nothing) Then Exit Sub
				If (sBuf.Trim.Length > 0) Then ProcessFileCommand(sCountry, nSymbolType, sBuf)
			End While
		Finally
			oReader.Close()
		End Try

	End Sub

	''' <summary>
	''' The command is split at its first space, so "DELETE Data\*.tmp" gives op "DELETE" and params
	''' "Data\*.tmp". nIndex &lt;= 0 covers both no space (-1) and a leading space (0). In those
	''' cases the whole line is the op, so " DELETE x" is not recognised and is only logged.
	''' </summary>
	Private Sub ProcessFileCommand(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sCommand As String)
		Dim nIndex As Integer
		Dim sOp, sParams As String

		Log("Processing File Command: {0}", sCommand)
		nIndex = sCommand.IndexOf(" ")
		If (nIndex <= 0) Then
			sOp = sCommand
			sParams = String.Empty
		Else
			sOp = sCommand.Substring(0, nIndex).Trim
			sParams = sCommand.Substring(nIndex + 1).Trim
		End If

		' Matching is case-insensitive through ToUpper. Unknown ops are logged and skipped rather
		' than thrown, so the remaining lines still run.
		Select Case sOp.ToUpper
			Case "DELETE"
				ProcessDeleteCommand(sParams)
			Case "COMPACT"
				' COMPACT with no argument compacts the database for the current country and
				' symbol type through goDBCD. With an argument, that argument is taken as a path
				' relative to gsRootPath.
				If (sParams = String.Empty) Then
					ProcessCompactCommand(sCountry, nSymbolType)
				Else
					ProcessCompactCommand(sParams)
				End If
			Case Else
				Log("File Command not supported: {0}", sCommand)
		End Select

	End Sub

	''' <summary>
	''' The parameter is a path relative to gsRootPath whose file-name part may hold wildcards for
	''' DirectoryInfo.GetFiles: "Temp\*.tmp" searches root\Temp for "*.tmp". Only the directory part
	''' is checked against the root. A missing directory is ignored. Each failed delete is logged on
	''' its own, and the loop goes on with the other matches.
	''' </summary>
	Private Sub ProcessDeleteCommand(ByVal sFileToDelete As String)
		Dim sFullPath As String
		Dim sPath As String
		Dim oDirInfo As DirectoryInfo
		Dim oFileInfo() As FileInfo

		' IsInsideRootPath resolves ".." segments through GetFullPath, so a directory such as
		' "a\..\..\b" is judged by where it really points. This line and the check run outside any
		' Try, so an invalid path throws to the caller.
		sFullPath = Path.GetDirectoryName(gsRootPath & "\" & sFileToDelete)
		If (Not IsInsideRootPath(sFullPath)) Then
			Log("ProcessDeleteCommand: path outside root folder - {0}", sFileToDelete)
			Exit Sub
		End If
		oDirInfo = New DirectoryInfo(sFullPath)
		If (oDirInfo.Exists) Then
			sPath = Path.GetFileName(sFileToDelete)
			oFileInfo = oDirInfo.GetFiles(sPath)
			For i As Integer = 0 To oFileInfo.Length - 1
				Try
					File.Delete(oFileInfo(i).FullName)
				Catch Excep As Exception
					LogError(Excep, Err.Number, Err.Description, True)
				End Try
			Next
		End If

	End Sub

	''' <summary>
	''' A path outside the root or a missing file is only logged. DBCompact errors are logged and
	''' not rethrown, so one bad COMPACT line does not stop the rest of the command file.
	''' </summary>
	Private Sub ProcessCompactCommand(ByVal sDatabase As String)
		Dim sDBPath As String

		sDBPath = gsRootPath & "\" & sDatabase
		Try
			If (Not IsInsideRootPath(sDBPath)) Then
				Log("ProcessCompactCommand: path outside root folder - {0}", sDBPath)
			ElseIf (File.Exists(sDBPath)) Then
				DBCompact(sDBPath)
			Else
				Log("ProcessCompactCommand: database not found - {0}", sDBPath)
			End If
		Catch Excep As Exception
			LogError(Excep, Err.Number, Err.Description, True)
		End Try

	End Sub

	''' <summary>
	''' Both paths are normalised with GetFullPath and given a trailing backslash, then tested as an
	''' ordinal, case-insensitive prefix. The trailing separator keeps "C:\Root2\x" from matching
	''' root "C:\Root". The root itself counts as inside, because "C:\Root" becomes "C:\Root\" on
	''' both sides and so returns True.
	''' </summary>
	Private Function IsInsideRootPath(ByVal sPath As String) As Boolean
		Dim sRoot As String = Path.GetFullPath(gsRootPath & "\")
		Dim sFull As String = Path.GetFullPath(sPath)

		If (Not sRoot.EndsWith("\")) Then sRoot &= "\"
		If (Not sFull.EndsWith("\")) Then sFull &= "\"
		Return sFull.StartsWith(sRoot, StringComparison.OrdinalIgnoreCase)

	End Function

	''' <summary>
	''' This overload compacts by country and symbol type; failures are logged and swallowed, as in
	''' the path overload.
	''' </summary>
	Private Sub ProcessCompactCommand(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
		Try
			goDBCD.CompactDatabase(sCountry, nSymbolType)
		Catch Excep As Exception
			LogError(Excep, Err.Number, Err.Description, True)
		End Try

	End Sub

	''' <summary>
	''' Progress is set after file i using i rather than i+1. Example with 4 files, dOverallPercent
	''' 20 and a starting value of 40: the file bar shows 0, 25, 50, 75 and the overall bar 40, 45,
	''' 50, 55, and the line after the loop sets it to 60. "/" is floating division and CInt rounds,
	''' so 100*1/3 shows 33. With no files the loop body never runs, so nothing divides by zero.
	''' True means at least one file was found, not that it applied.
	''' </summary>
	Private Function UpdateIndustryGroupInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Industry Group Info...", sSymbolType))
		Log("{0}: Updating Industry Group Info ...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFunIndustryGroup, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		' Reading the starting value after GetFileInfo lets this phase add its share onto whatever
		' earlier phases left.
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			TraceInfo("{0}: Processing Industry Group updates ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing Industry Group updates for %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
			goDBCD.UpdateIndustryGroupInfo("US", nSymbolType, oFiles(i).sFileName)
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format("Updating Industry Groups for {0} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Industry Groups completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' Follows the same per-file pattern and progress arithmetic as UpdateIndustryGroupInfo but
	''' returns nothing.
	''' </summary>
	Private Sub UpdateFoldersInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double)
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Folders ...", sSymbolType))
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFunFolders, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			Log("{0}: Processing Folders updates ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing Folders updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
			goDBCD.UpdateFoldersInfo("US", nSymbolType, oFiles(i).sFileName)
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, TL("Updating Folders for {%1} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Folders completed.", sSymbolType))

	End Sub

	''' <summary>
	''' When the partial-batch setting is on for "US" and this symbol type, every file is deleted
	''' without being applied. Progress still advances, and the result is still True if any files
	''' existed.
	''' </summary>
	Private Function UpdateListsInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim bPartialBatchDownload As Boolean
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Lists ...", sSymbolType))
		moFrm.SetProgressFile(0)
		bPartialBatchDownload = IsSetForPartialBatchDownload("US", nSymbolType)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFunLists, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			If (Not bPartialBatchDownload) Then
				Log("{0}: Processing Lists updates ({1})...", sSymbolType, oFiles(i).sFileName)
				moFrm.SetStatusMessageMinor(TL("%1: Processing Lists updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
				goDBCD.UpdateListsInfo("US", nSymbolType, oFiles(i).sFileName)
			End If
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, TL("Updating Lists for {%1} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Lists completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' Follows the same per-file apply, delete and progress pattern as UpdateIndustryGroupInfo,
	''' using the criteria update method of goDBCD.
	''' </summary>
	Private Function UpdateFundamentalCriteriaInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Fundamental Fields...", sSymbolType))
		Log("{0}: Updating Fundamental Fields...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFunCriteria, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			TraceInfo("{0}: Updating Fundamental Fields ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing Fundamental Fields updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
			goDBCD.UpdateFundamentalCriteriaInformation("US", nSymbolType, oFiles(i).sFileName)
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format("Updating Fundamental Fields for {0} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Fundamental Fields completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' All files are deleted, but which one is applied depends on the order GetFileInfo returns
	''' them. With 3 files, files 0 and 1 are only logged and deleted, and file 2 is applied.
	''' </summary>
	Private Function UpdateFundamentalInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Fundamental Data ...", sSymbolType))
		Log("{0}: Updating Fundamentals Data...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFundamental, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall

		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()

			'' To gain extra performance, the only file processed is the last one in the list
			'' as we rewrite the fundamentals data completly each night
			If (i = nCount - 1) Then
				TraceInfo("{0}: Processing Fundamentals Data ({1})...", sSymbolType, oFiles(i).sFileName)
				moFrm.SetStatusMessageMinor(TL("%1: Processing fundamentals updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
				goDBCD.UpdateFundamentalInformation("US", nSymbolType, oFiles(i).sFileName)
				' Cancellation is checked again right after the apply and before the file is
				' deleted.
				CheckHistUpdateCanceled()
			Else
				TraceInfo("{0}: Found Old Fundamentals Data file ({1}). File not processed.", sSymbolType, oFiles(i).sFileName)
			End If
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format("Updating Fundamental Data {0} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Fundamental Data completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' Each file goes through UpdateGenericData with Nothing for the affected-fields collection.
	''' Completion is recorded with Timing rather than TraceTiming.
	''' </summary>
	Private Function UpdateFundamentalHistory(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Fundamentals History...", sSymbolType))
		Log("{0}: Updating Fundamentals History...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuFundamentalsHistory, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)

		nOverallStart = moFrm.ProgressOverall
		' The fundamentals cache is reset once, before any file is applied, and only when files
		' exist. goLanraFen must be a CLanraFen here, or CType throws InvalidCastException.
		If nCount > 0 Then CType(goLanraFen, CLanraFen).ResetFundamentalsCache()
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			TraceInfo("{0}: Processing Fundamentals History ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing fundamentals history updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
			goDBCD.UpdateGenericData("US", nSymbolType, oFiles(i).sFileName, Nothing)
			CheckHistUpdateCanceled()
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		Timing(nStart, String.Format("Processing {0} Fundamentals History files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Fundamentals History completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' bGeneric selects both the file type to fetch and the goDBCD method that applies it. The same
	''' colFieldsAffected collection is handed to every file's update. The name in the final timing
	''' message comes from the last file processed and is Nothing when there were none.
	''' </summary>
	Private Function UpdateSubscriptionsData(ByVal bGeneric As Boolean, ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double, ByRef colFieldsAffected As StringCollection) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSubscriptionName As String = Nothing
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Subscriptions Data ...", sSymbolType))
		Log("{0}: Updating Subscriptions Data...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		' IIf evaluates both branches and returns Object, so CType converts its result back to
		' enuFileType for Option Strict.
		goDBUpdates.GetFileInfo(CType(IIf(bGeneric, enuFileType.enuGenericUpdate, enuFileType.enuSubscriptions), enuFileType), _
		 "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			' The second argument to ParseSubscriptionName is passed for every file; its result is
			' used only for the log, status and timing text.
			sSubscriptionName = ParseSubscriptionName(oFiles(i).sFileName, "PatternScans")
			TraceInfo("{0}: Processing {1} Data ({2})...", sSymbolType, sSubscriptionName, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing %2 updates for  %3...", sSymbolType, sSubscriptionName, oFiles(i).dFileDate.ToShortDateString))
			If (bGeneric) Then
				goDBCD.UpdateGenericData("US", nSymbolType, oFiles(i).sFileName, colFieldsAffected)
			Else
				goDBCD.UpdateSubscriptionsData("US", nSymbolType, oFiles(i).sFileName, colFieldsAffected)
			End If
			CheckHistUpdateCanceled()
			File.Delete(oFiles(i).sFileName)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format("Updating {0} Data {1} files took ", sSubscriptionName, nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update subscriptions completed.", sSymbolType))
		Return (nCount > 0)

	End Function

	''' <summary>
	''' Every file goes to UpdateSymbolInformation with the same dUpdateDate, True, and the ByRef
	''' rename array and count, so the rename records end up in the caller's variables. Files are
	''' not deleted in this method. Progress follows the same arithmetic as UpdateIndustryGroupInfo.
	''' </summary>
	Private Function UpdateSymbolList(ByVal nSymbolType As enuSymbolType, ByVal dUpdateDate As Date, ByVal dOverallPercent As Double, _
	 ByRef atRenRecs() As TypeRenameRec, ByRef nNumRenRecs As Integer) As Boolean
		Dim oFiles() As TypeFileInfo
		Dim nCount, i As Integer
		Dim nStart As Long
		Dim nOverallStart As Integer
		Dim sSymbolType As String

		sSymbolType = SymbolTypeDisplayName(nSymbolType)
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating symbols list...", sSymbolType))
		Log("{0}: Updating symbols list...", sSymbolType)
		moFrm.SetProgressFile(0)
		nStart = Date.Now.Ticks

		goDBUpdates.GetFileInfo(enuFileType.enuSymbolInfoV2, "US", nSymbolType, #1/1/1970#, False, oFiles, nCount)
		nOverallStart = moFrm.ProgressOverall
		For i = 0 To nCount - 1
			CheckHistUpdateCanceled()
			TraceInfo("{0}: Processing symbols updates ({1})...", sSymbolType, oFiles(i).sFileName)
			moFrm.SetStatusMessageMinor(TL("%1: Processing symbols updates for  %2...", sSymbolType, oFiles(i).dFileDate.ToShortDateString))
			goDBCD.UpdateSymbolInformation("US", nSymbolType, oFiles(i).sFileName, dUpdateDate, True, atRenRecs, nNumRenRecs)
			moFrm.SetProgressFile(CInt((100 * i) / nCount))
			moFrm.SetProgressOverall(nOverallStart + CInt((dOverallPercent * i) / nCount))
			If (moUpdateHistThread IsNot Nothing) Then moUpdateHistThread.Sleep(5)
			Application.DoEvents()
		Next i
		TraceTiming(nStart, String.Format("Updating symbols for {0} files took ", nCount))
		moFrm.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
		HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update symbols completed.", sSymbolType))
		Return (nCount > 0)

	End Function

End Class
