' Keeps the process-wide database handles and an in-memory cache of dated quote, correction, split
' and dividend files, keyed by symbol type, and builds price histories from them.
' InitializeDataGlobals must run first: it opens the main database goDBCD and the updates database
' goDBUpdates. Every cache load and write-back goes through goDBUpdates, and InitializeLanraFen
' then loads the cache and creates the scan objects. LoadHistory joins bars from goDBCD,
' goDBUpdates and the cached daily quotes into one ascending array, then applies the cached
' splits, dividends and corrections. The update, rename and delete routines edit cached file
' contents in place and save each changed file to goDBUpdates, so the cache and the files on disk
' stay matched.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports OSIndicators
Imports RaltaTra.modPrilaVikStorage
Imports OSUtility.modAppUtils
Imports OSUtility.modUtilityMain
Imports OSEditor.modSplitUtils

Module modDataGlobal
	''' <summary>
	''' Bar limit handed to the COneHistoryFile that InitializeLanraFen creates.
	''' </summary>
	Public Const ONEFILE_MAX_BARS As Integer = 500
	Public Const LANRAFEN_ALL As String = "OS:All"
	Public Const LANRAFEN_STOCKS As String = "OS:Stock"
	Public Const FUTURES_ENTILEMENT As String = "EOD:Future"

	''' <summary>
	''' Written into the startup log and passed to the symbol list manager's InitializeProfile;
	''' TerminateLanraFen resets it to an empty string.
	''' </summary>
	Public gsProfileDatabase As String = ""
	''' <summary>
	''' Set only by InitializeDataGlobals outside maintenance mode and only when the country's stock
	''' database is installed; otherwise it keeps its earlier value.
	''' </summary>
	Public gbOmniScanInstalled As Boolean
	''' <summary>
	''' Gates the second correction list (cache corrections) everywhere in this module: it is
	''' loaded, updated, renamed and deleted only while this is True, and it also gates the
	''' one-history-file refresh in RefreshCache.
	''' </summary>
	Public gbOmniScanEntitled As Boolean

	''' <summary>
	''' Main symbols database, created by InitializeDataGlobals and set to Nothing by
	''' TerminateDataGlobals; LoadHistory reads its bars as the oldest part of a history.
	''' </summary>
	Public goDBCD As CFileDatabase
	''' <summary>
	''' Second database rooted at the "Updates" folder under the root path; it holds the newer
	''' history bars and the dated files the cache mirrors.
	''' </summary>
	Public goDBUpdates As CFileDatabase
	''' <summary>
	''' Date part only; filled from goDBCD when the stock database is installed and maintenance mode
	''' is off.
	''' </summary>
	Public gdStocksLastCompleteDate As Date
	''' <summary>
	''' Reset to "US" by TerminateLanraFen.
	''' </summary>
	Public gsCountry As String
	''' <summary>
	''' RefreshCache refreshes goOneHistoryFile only when its symbol type equals this value.
	''' </summary>
	Public gnSymbolType As enuSymbolType

	''' <summary>
	''' Built by InitializeLanraFen for the "US" files with ONEFILE_MAX_BARS; TerminateLanraFen does
	''' not release it.
	''' </summary>
	Friend goOneHistoryFile As COneHistoryFile
	Friend goTechnicalScans As CTechnicalScans
	Friend WithEvents goFundamentalScans As CFundamentalScans

	''' <summary>
	''' Pairs InitializeDataGlobals with TerminateDataGlobals; it is set only after every init step
	''' succeeds, so a failed init leaves it False and the next call starts over without
	''' terminating.
	''' </summary>
	Private mbInitialized As Boolean
	''' <summary>
	''' True only after an enabled InitializeLanraFen run finishes; a disabled run or a list-manager
	''' failure leaves it False.
	''' </summary>
	Private mbLanraFenInitialized As Boolean
	''' <summary>
	''' Recomputed on every InitializeDataGlobals and read through IsFullOmniScan.
	''' </summary>
	Private mbIsFullOmniScan As Boolean

	''' <summary>
	''' Maps a symbol type to its CCachedData; if a key is present, that type is loaded. Reading a
	''' missing key returns Nothing, which most routines treat as "not cached" and exit.
	''' InitializeDataGlobals replaces the list, dropping every cached type.
	''' </summary>
	Dim moListCachedTypes As New SortedList

	''' <summary>
	''' One loaded dated file: its TypeFileInfo plus the country, symbol type and file type needed
	''' to write it back. Data is the symbol-keyed list that callers edit in place before calling
	''' Save.
	''' </summary>
	Private Class CCachedFile
		Private msCountry As String
		Private mnSymbolType As enuSymbolType
		Private mnFileType As enuFileType
		Private mtFileInfo As TypeFileInfo

		Public Sub New(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal tFileInfo As TypeFileInfo)
			msCountry = sCountry
			mnSymbolType = nSymbolType
			mnFileType = nFileType
			mtFileInfo = tFileInfo
		End Sub

		''' <summary>
		''' Returns the list held in the file info itself, so adding or removing entries through it
		''' changes the cached contents directly.
		''' </summary>
		Public ReadOnly Property Data() As SortedList
			Get
				Return mtFileInfo.colData
			End Get
		End Property

		''' <summary>
		''' LoadDataFiles compares this with the database's value to decide whether the cached copy
		''' is stale.
		''' </summary>
		Public ReadOnly Property LastUpdated() As Date
			Get
				Return mtFileInfo.dLastUpdated
			End Get
		End Property

		Public ReadOnly Property FileDate() As Date
			Get
				Return mtFileInfo.dFileDate
			End Get
		End Property

		''' <summary>
		''' Passed back unchanged when split and dividend files are saved after a rename.
		''' </summary>
		Public ReadOnly Property Archive() As Boolean
			Get
				Return mtFileInfo.bArchive
			End Get
		End Property

		''' <summary>
		''' Writes the whole symbol list with the stored date, archive and time-stamp flags through
		''' the database given; UpdateCachedQuotes always passes goDBUpdates.
		''' </summary>
		Public Sub Save(ByVal oDB As CFileDatabase)
			oDB.SaveData(mnFileType, msCountry, mnSymbolType, mtFileInfo.dFileDate, mtFileInfo.bArchive, mtFileInfo.bTimeStamps, mtFileInfo.colData)
		End Sub
	End Class

	''' <summary>
	''' The cached files of one symbol type. Each list is a SortedList keyed by file date with
	''' CCachedFile values, so index order is ascending date order, and every loop in this module
	''' relies on that. Each quote file gives at most one bar per symbol, dated by its key.
	''' </summary>
	Private Class CCachedData
		Private moListQuoteFiles As New SortedList
		Private moListCorrectionFiles As New SortedList
		''' <summary>
		''' Filled only while gbOmniScanEntitled is True; it is applied only when a caller asks for
		''' cache corrections.
		''' </summary>
		Private moListCacheCorrectionFiles As New SortedList
		Private moListSplitFiles As New SortedList
		Private moListDividendFiles As New SortedList

		Public ReadOnly Property QuoteFiles() As SortedList
			Get
				Return moListQuoteFiles
			End Get
		End Property

		Public ReadOnly Property CorrectionFiles() As SortedList
			Get
				Return moListCorrectionFiles
			End Get
		End Property

		Public ReadOnly Property CacheCorrectionFiles() As SortedList
			Get
				Return moListCacheCorrectionFiles
			End Get
		End Property

		Public ReadOnly Property SplitFiles() As SortedList
			Get
				Return moListSplitFiles
			End Get
		End Property

		Public ReadOnly Property DividendFiles() As SortedList
			Get
				Return moListDividendFiles
			End Get
		End Property
	End Class

	''' <summary>
	''' Opens both databases and resets the cache. It returns at once if already initialized, unless
	''' bForce is set, in which case it terminates first. With bMaintenance, updates are disabled in
	''' both databases, and the last complete date and install flag are not read.
	''' </summary>
	Public Sub InitializeDataGlobals(ByVal bMaintenance As Boolean, ByVal bForce As Boolean)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim bAllowUpdates As Boolean = Not bMaintenance
			Dim bSignalUserSwitch As Boolean

			If mbInitialized Then
				If Not bForce Then
					Exit Sub
				End If

				'------------------------------------
				'terminate previous initialization
				TerminateDataGlobals()
			End If

			' The country folder must exist before the working database is copied into it.
			If Not Directory.Exists(gsRootPath & "\" & GlobalCountry()) Then
				Directory.CreateDirectory(gsRootPath & "\" & GlobalCountry())
			End If
			Dim sDefaultDBFilename As String = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, GlobalCountry(), enuSymbolType.enuSymbolTypeStock, CFileDatabase.enuDatabaseType.enuWorking)
			If Not File.Exists(sDefaultDBFilename) Then
				' A missing working stock database is seeded from the template under the
				' application folder. A copied file can carry the template's read-only attribute,
				' which would block later writes, so that bit is cleared while the other
				' attributes are kept.
				File.Copy(AppPath & "\Database\Stocks.otd", sDefaultDBFilename)
				Dim nAttr As FileAttributes = File.GetAttributes(sDefaultDBFilename)
				If (nAttr And FileAttributes.ReadOnly) <> 0 Then
					File.SetAttributes(sDefaultDBFilename, nAttr And Not FileAttributes.ReadOnly)
				End If
			End If
			goDBCD = New CFileDatabase
			goDBCD.Initialize(gsRootPath, GlobalCountry, True, False, bAllowUpdates, False, bSignalUserSwitch)

			'--------------------------------------------------------------------------------------------------
			'determine whether we are running full lanrafen
			'--------------------------------------------------------------------------------------------------
			mbIsFullOmniScan = GlobalCountry() = "US" AndAlso goDBCD.IsDatabaseInstalled("US", enuSymbolType.enuSymbolTypeStock, True) AndAlso goGlobals.OmniDataFeedSelected

			' Outside maintenance mode, the last complete date and install flag are read only if
			' the country's stock database exists, so both keep their earlier values when it does
			' not.
			If Not bMaintenance Then
				If goDBCD.IsDatabaseInstalled(GlobalCountry(), enuSymbolType.enuSymbolTypeStock, False) Then
					gdStocksLastCompleteDate = goDBCD.LastCompleteDate(GlobalCountry(), enuSymbolType.enuSymbolTypeStock).Date
					gbOmniScanInstalled = CLanraFen.IsInstalled(goDBCD.GetSymbolsDatabase(GlobalCountry(), enuSymbolType.enuSymbolTypeStock))
				End If
			End If

			goDBUpdates = New CFileDatabase
			' Opened for the same country with updates allowed unless in maintenance; the fourth
			' through seventh arguments differ from goDBCD's only in the third (False here).
			goDBUpdates.Initialize(gsRootPath & "\Updates", GlobalCountry, False, False, bAllowUpdates, False, False)

			' Runs after both databases exist, just before the cache list is reset.
			InitializeVendorUtils()

			' A fresh list means every symbol type is loaded again on next access.
			moListCachedTypes = New SortedList

			mbInitialized = True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			' The catch runs only when FilterNativeException returns True; otherwise the exception
			' passes to the caller unhandled. The same pattern guards every public routine here.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Closes both databases if open; calling it when not initialized does nothing. The cache list
	''' is left in place until the next InitializeDataGlobals replaces it.
	''' </summary>
	Public Sub TerminateDataGlobals()
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If Not mbInitialized Then Exit Sub

			goDBCD.Terminate()
			goDBCD = Nothing
			goDBUpdates.Terminate()
			goDBUpdates = Nothing

			mbInitialized = False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Returns True at once when enabling an already-initialized set without bForce. Otherwise it
	''' tears down the previous scans, and, if bEnable, loads the cache and builds the history file,
	''' scans and list manager. With bEnable False it only tears down and returns True. In
	''' maintenance mode the list-manager, profile and fundamental initialization are skipped but
	''' the flag is still set.
	''' </summary>
	Public Function InitializeLanraFen(ByVal nSymbolType As enuSymbolType, ByVal bEnable As Boolean, ByVal bForce As Boolean, ByVal bMaintenance As Boolean) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Log(String.Format("Initializing LanraFen: SymbolType={0}, ProfileDb={1}, Enable={2}, Force={3}", nSymbolType, gsProfileDatabase, bEnable, bForce))

			' Plain And evaluates all three operands; here that has no side effects.
			If bEnable And mbLanraFenInitialized And Not bForce Then
				Log("OmniScan already initialized.")
				Return True
			End If

			TraceInfo("Reseting previous initialization...")
			TerminateLanraFen()
			TraceInfo("Previous initialization reset successfull.")

			If bEnable Then
				TraceInfo("Initializing OmniData cache...")
				' InitializeCache loads only a type not yet cached, so repeated enables reuse the
				' loaded files.
				InitializeCache(nSymbolType)
				TraceInfo("Initialize OmniData cache complete.")

				' The price-history cache the technical scans read (the US files, as InitializeCache).
				goOneHistoryFile = New COneHistoryFile(gsRootPath, "US", nSymbolType, ONEFILE_MAX_BARS)

				goTechnicalScans = New CTechnicalScans(nSymbolType)
				goFundamentalScans = New CFundamentalScans(nSymbolType)

				' Created here, before the maintenance check; both modes replace the previous
				' manager reference.
				goSymbolListManager = New CSymbolListManager

				If Not bMaintenance Then
					TraceInfo("Initializing Symbols List Manager...")
					' On failure the three objects are terminated and False is returned with
					' mbLanraFenInitialized still False, so the next call does not return early.
					If Not goSymbolListManager.Initialize(True) Then
						Log("Initialize Symbols List Manager failed.")
						goTechnicalScans.Terminate()
						goFundamentalScans.Terminate()
						goSymbolListManager.Terminate()
						Return False
					End If
					TraceInfo("Initialize Symbols List Manager completed.")

					TraceInfo("Initializing Symbols List Manager for Profile...")
					goSymbolListManager.InitializeProfile(gsProfileDatabase)
					TraceInfo("Initialize Symbols List Manager for Profile completed.")

					TraceInfo("Initializing Fundamental Scans Manager...")
					goFundamentalScans.Initialize() 'Initialize fundamental scans manager
					TraceInfo("Initialize Fundamental Scans Manager completed.")
				End If

				' Set even in maintenance mode, where the list manager and fundamental scans were
				' created but not initialized.
				mbLanraFenInitialized = True
			End If

			Return True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Does nothing unless InitializeLanraFen finished; it also resets the profile path and country
	''' globals. goOneHistoryFile and the cache are not released here.
	''' </summary>
	Public Sub TerminateLanraFen()
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If Not mbLanraFenInitialized Then Exit Sub

			goTechnicalScans.Terminate()
			goFundamentalScans.Terminate()
			goSymbolListManager.Terminate()

			gsProfileDatabase = ""
			gsCountry = "US"

			mbLanraFenInitialized = False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Index and group symbols share the stock files, so both load the stock entry; for example,
	''' InitializeCache(Index) followed by InitializeCache(Stock) loads files once. The cache always
	''' holds the "US" files.
	''' </summary>
	Public Sub InitializeCache(ByVal nSymbolType As enuSymbolType)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If nSymbolType = enuSymbolType.enuSymbolTypeIndex Or nSymbolType = enuSymbolType.enuSymbolTypeGroup Then nSymbolType = enuSymbolType.enuSymbolTypeStock
			If Not moListCachedTypes.Contains(nSymbolType) Then
				LoadAllDataFiles("US", nSymbolType)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Removing the entry drops the only reference this module keeps to that type's files, and
	''' ForceGC is then called; the next InitializeCache for the type reloads everything.
	''' </summary>
	Public Sub TerminateCache(ByVal nSymbolType As enuSymbolType)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If nSymbolType = enuSymbolType.enuSymbolTypeIndex Or nSymbolType = enuSymbolType.enuSymbolTypeGroup Then nSymbolType = enuSymbolType.enuSymbolTypeStock
			If moListCachedTypes.Contains(nSymbolType) Then
				moListCachedTypes.Remove(nSymbolType)
				ForceGC()
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Drops every cached type at once; the next access reloads from goDBUpdates.
	''' </summary>
	Public Sub TerminateCache()
		Dim sNativeErrorInfo As String = String.Empty

		Try
			moListCachedTypes.Clear()
			ForceGC()
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Unlike InitializeCache, it reloads a type that is already cached, and can also refresh
	''' goOneHistoryFile.
	''' </summary>
	Public Sub RefreshCache(ByVal nSymbolType As enuSymbolType, ByVal bOneHistoryFile As Boolean)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If nSymbolType = enuSymbolType.enuSymbolTypeIndex Or nSymbolType = enuSymbolType.enuSymbolTypeGroup Then nSymbolType = enuSymbolType.enuSymbolTypeStock
			' Reloads even when already cached; correction files are all read again, other
			' files only when changed, new or newest.
			LoadAllDataFiles("US", nSymbolType)

			' The one-history-file refresh needs the entitlement, the caller's request, and a
			' match between the mapped type and gnSymbolType; a Stock refresh matches only when
			' gnSymbolType is Stock.
			If gbOmniScanEntitled Then
				If bOneHistoryFile Then
					If nSymbolType = gnSymbolType Then goOneHistoryFile.RefreshCache()
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Merges a symbol's bars (ascending by date) into the cached quote files and saves each file
	''' it changes to goDBUpdates. First it walks the cached files and updates the bar matching each
	''' file's date, remembering the last matched bar index. Then it writes every later bar,
	''' creating files for dates not yet cached. For example, with files for the 3rd and 4th and
	''' bars dated 2nd to 6th, bars 1 and 2 match, so the 5th and 6th go to the second phase.
	''' </summary>
	Public Sub UpdateCachedQuotes(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			' Types never loaded are left alone; only goDBUpdates files that are cached get
			' changed.
			If oCacheData Is Nothing Then Exit Sub

			Dim nIniBar As Integer = -1
			Dim nCurBar As Integer

			For I As Integer = 0 To oCacheData.QuoteFiles.Count - 1
				Dim oFile As CCachedFile = CType(oCacheData.QuoteFiles.GetByIndex(I), CCachedFile)

				' Each cached file is matched against the incoming bars by its own date; files
				' with no matching bar are left untouched.
				nCurBar = FindBar(atBars, nNumBars, oFile.FileDate, True)
				If nCurBar >= 0 Then
					Dim tSymbolQuote As CSymbolQuote = CType(oFile.Data.Item(tSymbol.sSymbol), CSymbolQuote)
					' A missing symbol key returns Nothing, so the symbol gets a new entry in that
					' day's file.
					If tSymbolQuote Is Nothing Then
						tSymbolQuote = New CSymbolQuote
						tSymbolQuote.tSymbol = tSymbol
						tSymbolQuote.tQuote = atBars(nCurBar).tQuote
						tSymbolQuote.dDatePosted = Now
						oFile.Data.Add(tSymbol.sSymbol, tSymbolQuote)
						oFile.Save(goDBUpdates)
					Else
						' An equal quote (CompareTo = 0) leaves the file unsaved, so resending the
						' same bars causes no writes.
						If tSymbolQuote.tQuote.CompareTo(atBars(nCurBar).tQuote) <> 0 Then
							tSymbolQuote.tQuote = atBars(nCurBar).tQuote
							tSymbolQuote.dDatePosted = Now
							oFile.Save(goDBUpdates)
						End If
					End If
					nIniBar = nCurBar
				End If
			Next

			' If no bar matched any cached file, nIniBar stays -1 and no bars are added.
			If nIniBar >= 0 Then
				For I As Integer = nIniBar + 1 To nNumBars - 1
					Dim tSymbolQuote As New CSymbolQuote
					tSymbolQuote.tSymbol = tSymbol
					tSymbolQuote.tQuote = atBars(I).tQuote
					tSymbolQuote.dDatePosted = Now
					Dim oFile As CCachedFile = CType(oCacheData.QuoteFiles.Item(atBars(I).dDate), CCachedFile)
					' No cached file exists for this date. The quote is written straight to the
					' database, and a file info for the new file is built so that AddFilesToCache
					' reloads it from disk. bRemoveOld is True so a stale entry with the same key
					' cannot make SortedList.Add throw.
					If oFile Is Nothing OrElse oFile.Data Is Nothing Then
						goDBUpdates.SaveQuote(atBars(I).dDate, tSymbolQuote)
						Dim tFI As TypeFileInfo
						tFI.dFileDate = atBars(I).dDate
						tFI.sFileName = goDBUpdates.GetQuotesFileName(tSymbol.sCountry, tSymbol.nType, atBars(I).dDate)
						tFI.dLastUpdated = Now
						AddFilesToCache(oCacheData.QuoteFiles, tSymbol.sCountry, tSymbol.nType, enuFileType.enuQuote, tFI, True)
					Else
						' The date's file is already cached, so the entry is added or updated in
						' place the same way as in the first phase.
						Dim tSymbolQuote2 As CSymbolQuote = CType(oFile.Data.Item(tSymbol.sSymbol), CSymbolQuote)
						If tSymbolQuote2 Is Nothing Then
							oFile.Data.Add(tSymbol.sSymbol, tSymbolQuote)
							oFile.Save(goDBUpdates)
						Else
							If tSymbolQuote2.tQuote.CompareTo(tSymbolQuote.tQuote) <> 0 Then
								tSymbolQuote2.tQuote = tSymbolQuote.tQuote
								tSymbolQuote2.dDatePosted = Now
								oFile.Save(goDBUpdates)
							End If
						End If
					End If
				Next
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Applies incoming bars to a symbol's existing correction records. For each cached correction
	''' file holding the symbol, any correction whose date appears in atBars and whose quote differs
	''' takes the incoming bar. The record is saved once per file. bCacheCorr picks the
	''' cache-correction list. Corrections are never added here, and corrections dated outside
	''' atBars keep their values.
	''' </summary>
	Public Sub UpdateCachedCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			Dim lstFiles As SortedList
			If bCacheCorr Then
				lstFiles = oCacheData.CacheCorrectionFiles
			Else
				lstFiles = oCacheData.CorrectionFiles
			End If

			For I As Integer = 0 To lstFiles.Count - 1
				Dim lstData As SortedList = CType(lstFiles.GetByIndex(I), CCachedFile).Data
				' The list key is the file date; SaveCorrection needs it to address the right
				' file.
				Dim dFileDate As Date = CType(lstFiles.GetKey(I), Date)

				Dim oCorrRec As CSymbolCorrection = CType(lstData.Item(tSymbol.sSymbol), CSymbolCorrection)
				If oCorrRec Is Nothing Then Continue For

				Dim bFound As Boolean = False

				For J As Integer = 0 To oCorrRec.nNumCorrections - 1
					Dim nBarIndex As Integer = FindBar(atBars, nNumBars, oCorrRec.atCorrections(J).tBar.dDate, True)
					If nBarIndex >= 0 Then
						If oCorrRec.atCorrections(J).tBar.tQuote.CompareTo(atBars(nBarIndex).tQuote) <> 0 Then
							oCorrRec.atCorrections(J).tBar = atBars(nBarIndex)
							bFound = True
						End If
					End If
				Next J

				' Saved through goDBUpdates only if at least one correction changed, keeping
				' unchanged files unwritten.
				If bFound Then goDBUpdates.SaveCorrection(dFileDate, bCacheCorr, oCorrRec)
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' For each rename record, every cached file dated on or before the rename date gets a copy of
	''' the old symbol's entry under the new symbol. The old entry is kept, and a new-symbol entry
	''' that already exists is left as is. The lists run in this order: quotes, corrections, cache
	''' corrections (if entitled), splits, dividends. nSymbolType is used directly as the cache key,
	''' with no SymbolTypeToFileType mapping.
	''' </summary>
	Public Sub RenameCachedData(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nSymbolType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			For I As Integer = 0 To oCacheData.QuoteFiles.Count - 1
				Dim lstData As SortedList = CType(oCacheData.QuoteFiles.GetByIndex(I), CCachedFile).Data
				Dim dFileDate As Date = CType(oCacheData.QuoteFiles.GetKey(I), Date)

				Dim bSave As Boolean = False

				For J As Integer = 0 To nNumRenRecs - 1
					' Inclusive date test: with a rename on June 10, files for June 9 and June 10
					' get copies and the June 11 file does not.
					If dFileDate <= atRenRecs(J).dRenameDate Then
						Dim tSymCorrOld As CSymbolQuote = CType(lstData.Item(atRenRecs(J).tOldSym.sSymbol), CSymbolQuote)
						If tSymCorrOld Is Nothing Then Continue For
						Dim tSymCorrNew As CSymbolQuote = CType(lstData.Item(atRenRecs(J).tNewSym.sSymbol), CSymbolQuote)
						' An entry already under the new symbol wins; only missing ones are
						' created, so running the same rename twice adds nothing.
						If tSymCorrNew Is Nothing Then
							tSymCorrNew = New CSymbolQuote
							tSymCorrNew.tSymbol = atRenRecs(J).tNewSym
							tSymCorrOld.CopyTo(tSymCorrNew)
							lstData.Add(tSymCorrNew.tSymbol.sSymbol, tSymCorrNew)
							bSave = True
						End If
					End If
				Next J

				If bSave Then
					' The file's current time-stamp setting is read back so the rewrite keeps the
					' file's format.
					Dim bTimeStamps As Boolean = goDBUpdates.QuotesTimeStamps(sCountry, nSymbolType, dFileDate)
					goDBUpdates.SaveQuotes(sCountry, nSymbolType, dFileDate, bTimeStamps, lstData)
				End If
			Next I

			' Corrections reuse the same copy rule through a helper that also serves the
			' cache-correction list.
			RenameCorrectionsCachedData(sCountry, nSymbolType, False, oCacheData, atRenRecs, nNumRenRecs)

			If gbOmniScanEntitled Then
				RenameCorrectionsCachedData(sCountry, nSymbolType, True, oCacheData, atRenRecs, nNumRenRecs)
			End If

			For I As Integer = 0 To oCacheData.SplitFiles.Count - 1
				Dim lstData As SortedList = CType(oCacheData.SplitFiles.GetByIndex(I), CCachedFile).Data
				Dim dFileDate As Date = CType(oCacheData.SplitFiles.GetKey(I), Date)
				' Split and dividend files are addressed by date plus archive flag, so the flag is
				' carried into the save.
				Dim bArchive As Boolean = CType(oCacheData.SplitFiles.GetByIndex(I), CCachedFile).Archive

				Dim bSave As Boolean = False

				For J As Integer = 0 To nNumRenRecs - 1
					If dFileDate <= atRenRecs(J).dRenameDate Then
						Dim tSymSplitOld As CSymbolSplit = CType(lstData.Item(atRenRecs(J).tOldSym.sSymbol), CSymbolSplit)
						If tSymSplitOld Is Nothing Then Continue For
						Dim tSymSplitNew As CSymbolSplit = CType(lstData.Item(atRenRecs(J).tNewSym.sSymbol), CSymbolSplit)
						If tSymSplitNew Is Nothing Then
							tSymSplitNew = New CSymbolSplit
							tSymSplitNew.tSymbol = atRenRecs(J).tNewSym
							tSymSplitOld.CopyTo(tSymSplitNew)
							lstData.Add(tSymSplitNew.tSymbol.sSymbol, tSymSplitNew)
							bSave = True
						End If
					End If
				Next J

				If bSave Then
					' The trailing False chooses split files; the dividend loop below passes True
					' to the same two calls.
					Dim bTimeStamps As Boolean = goDBUpdates.SplitsTimeStamps(sCountry, nSymbolType, dFileDate, bArchive, False)
					goDBUpdates.SaveSplits(sCountry, nSymbolType, dFileDate, bArchive, False, bTimeStamps, lstData)
				End If
			Next I

			For I As Integer = 0 To oCacheData.DividendFiles.Count - 1
				Dim lstData As SortedList = CType(oCacheData.DividendFiles.GetByIndex(I), CCachedFile).Data
				Dim dFileDate As Date = CType(oCacheData.DividendFiles.GetKey(I), Date)
				Dim bArchive As Boolean = CType(oCacheData.DividendFiles.GetByIndex(I), CCachedFile).Archive

				Dim bSave As Boolean = False

				For J As Integer = 0 To nNumRenRecs - 1
					If dFileDate <= atRenRecs(J).dRenameDate Then
						' Dividend entries are stored as CSymbolSplit records, the same type as
						' splits.
						Dim tSymSplitOld As CSymbolSplit = CType(lstData.Item(atRenRecs(J).tOldSym.sSymbol), CSymbolSplit)
						If tSymSplitOld Is Nothing Then Continue For
						Dim tSymSplitNew As CSymbolSplit = CType(lstData.Item(atRenRecs(J).tNewSym.sSymbol), CSymbolSplit)
						If tSymSplitNew Is Nothing Then
							tSymSplitNew = New CSymbolSplit
							tSymSplitNew.tSymbol = atRenRecs(J).tNewSym
							tSymSplitOld.CopyTo(tSymSplitNew)
							lstData.Add(tSymSplitNew.tSymbol.sSymbol, tSymSplitNew)
							bSave = True
						End If
					End If
				Next J

				If bSave Then
					Dim bTimeStamps As Boolean = goDBUpdates.SplitsTimeStamps(sCountry, nSymbolType, dFileDate, bArchive, True)
					goDBUpdates.SaveSplits(sCountry, nSymbolType, dFileDate, bArchive, True, bTimeStamps, lstData)
				End If
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Applies the rename copy rule to one correction list, chosen by bCacheCorr, saving each
	''' changed file with its stored time-stamp setting.
	''' </summary>
	Private Sub RenameCorrectionsCachedData(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bCacheCorr As Boolean, _
	ByVal oCache As CCachedData, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)
		Dim lstFiles As SortedList
		If bCacheCorr Then
			lstFiles = oCache.CacheCorrectionFiles
		Else
			lstFiles = oCache.CorrectionFiles
		End If

		For I As Integer = 0 To lstFiles.Count - 1
			Dim lstData As SortedList = CType(lstFiles.GetByIndex(I), CCachedFile).Data
			Dim dFileDate As Date = CType(lstFiles.GetKey(I), Date)

			Dim bSave As Boolean = False

			For J As Integer = 0 To nNumRenRecs - 1
				If dFileDate <= atRenRecs(J).dRenameDate Then
					Dim tSymCorrOld As CSymbolCorrection = CType(lstData.Item(atRenRecs(J).tOldSym.sSymbol), CSymbolCorrection)
					If tSymCorrOld Is Nothing Then Continue For
					Dim tSymCorrNew As CSymbolCorrection = CType(lstData.Item(atRenRecs(J).tNewSym.sSymbol), CSymbolCorrection)
					If tSymCorrNew Is Nothing Then
						tSymCorrNew = New CSymbolCorrection
						tSymCorrNew.tSymbol = atRenRecs(J).tNewSym
						tSymCorrOld.CopyTo(tSymCorrNew)
						lstData.Add(tSymCorrNew.tSymbol.sSymbol, tSymCorrNew)
						bSave = True
					End If
				End If
			Next J

			If bSave Then
				Dim bTimeStamps As Boolean = goDBUpdates.CorrectionsTimeStamps(sCountry, nSymbolType, bCacheCorr, dFileDate)
				goDBUpdates.SaveCorrections(sCountry, nSymbolType, bCacheCorr, dFileDate, bTimeStamps, lstData)
			End If
		Next I
	End Sub

	''' <summary>
	''' Covers the full range from Date.MinValue through today.
	''' </summary>
	Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			DeleteCachedData(tSymbol, Date.MinValue, Date.Today)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Removes the symbol from each cached quote file dated from dStartDate through dEndDate
	''' inclusive, saving each changed file. It then removes the symbol's correction records from
	''' every correction file regardless of the range, and from the cache-correction files too when
	''' entitled.
	''' </summary>
	Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, ByVal dEndDate As Date)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			Dim lstData As SortedList
			Dim dFileDate As Date
			Dim bTimeStamps As Boolean

			For I As Integer = 0 To oCacheData.QuoteFiles.Count - 1
				lstData = CType(oCacheData.QuoteFiles.GetByIndex(I), CCachedFile).Data
				dFileDate = CType(oCacheData.QuoteFiles.GetKey(I), Date)

				' Both date bounds are inclusive and compared against the file key, the file's
				' date.
				If dFileDate >= dStartDate AndAlso dFileDate <= dEndDate AndAlso lstData.Contains(tSymbol.sSymbol) Then
					lstData.Remove(tSymbol.sSymbol)
					bTimeStamps = goDBUpdates.QuotesTimeStamps(tSymbol.sCountry, tSymbol.nType, dFileDate)
					goDBUpdates.SaveQuotes(tSymbol.sCountry, tSymbol.nType, dFileDate, bTimeStamps, lstData)
				End If
			Next I

			DeleteCorrectionsCachedData(oCacheData, False, tSymbol)

			If gbOmniScanEntitled Then
				DeleteCorrectionsCachedData(oCacheData, True, tSymbol)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Removes the symbol's record from every file in one correction list and saves each file that
	''' held it.
	''' </summary>
	Private Sub DeleteCorrectionsCachedData(ByVal oCache As CCachedData, ByVal bCacheCorr As Boolean, ByVal tSymbol As TypeSymbol)
		Dim nFileType As enuSymbolType = SymbolTypeToFileType(tSymbol.nType)
		Dim lstFiles As SortedList
		If bCacheCorr Then
			lstFiles = oCache.CacheCorrectionFiles
		Else
			lstFiles = oCache.CorrectionFiles
		End If

		For I As Integer = 0 To lstFiles.Count - 1
			Dim lstData As SortedList = CType(lstFiles.GetByIndex(I), CCachedFile).Data
			Dim dFileDate As Date = CType(lstFiles.GetKey(I), Date)

			If lstData.Contains(tSymbol.sSymbol) Then
				lstData.Remove(tSymbol.sSymbol)
				Dim bTimeStamps As Boolean = goDBUpdates.CorrectionsTimeStamps(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dFileDate)
				goDBUpdates.SaveCorrections(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dFileDate, bTimeStamps, lstData)
			End If
		Next I
	End Sub

	''' <summary>
	''' Splits incoming bars at the main database's last complete date. Bars up to and including
	''' that date go to goDBCD, later ones to goDBUpdates. For example, with 10 bars and the date
	''' found at index 6, bars 0 to 6 go to the main database and bars 7 to 9 to the updates
	''' database. With no installed database or no matching bar, every bar goes to the updates
	''' database.
	''' </summary>
	Public Sub SaveNewHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bUpdateCache As Boolean)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim dLastDate As Date
			Dim nLastIndex As Integer = -1
			Dim nNumNewBars As Integer
			Dim atTmpBars() As TypeBar

			' find last date of existing history
			If goDBCD.IsDatabaseInstalled(tSymbol.sCountry, tSymbol.nType) Then
				dLastDate = goDBCD.LastCompleteDate(tSymbol.sCountry, tSymbol.nType).Date
				nLastIndex = FindBar(atBars, nNumBars, dLastDate, False)
			End If

			If nLastIndex >= 0 Then
				' Bars after the found index; zero when that date is the last bar, in which case
				' the updates database gets nothing.
				nNumNewBars = nNumBars - nLastIndex - 1
				If nNumNewBars > 0 Then
					ReDim atTmpBars(nNumNewBars - 1)
					System.Array.Copy(atBars, nLastIndex + 1, atTmpBars, 0, nNumNewBars)
					goDBUpdates.SaveHistory(tSymbol, atTmpBars, nNumNewBars, False)
				End If
				' nLastIndex + 1 is the count of bars through the last complete date, taken from
				' the start of atBars.
				goDBCD.SaveHistory(tSymbol, atBars, nLastIndex + 1, False)
			Else
				goDBUpdates.SaveHistory(tSymbol, atBars, nNumBars, False)
			End If

			' Also brings cached quotes and corrections in line with the new bars and records the
			' history info in the main database.
			If bUpdateCache Then
				UpdateCachedQuotes(tSymbol, atBars, nNumBars)
				UpdateCachedCorrections(tSymbol, False, atBars, nNumBars)
				If gbOmniScanEntitled Then
					UpdateCachedCorrections(tSymbol, True, atBars, nNumBars)
				End If
				goDBCD.SetHistoryInfo(tSymbol, atBars, nNumBars, True, False)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Returns the date of the bar nNumBarsBack positions from the end of the symbol's full history
	''' through today, counting the last bar as 1. With 100 bars, 1 gives index 99 and 100 gives
	''' index 0. It returns Date.MinValue when no history loads or more bars are asked for than
	''' exist.
	''' </summary>
	Public Function GetDateNBarsAgo(ByVal tSymbol As TypeSymbol, ByVal nNumBarsBack As Integer) As Date
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim dOutDate As Date = Date.MinValue
			Dim atBars() As TypeBar
			Dim nNumBars As Integer

			If Not LoadHistory(tSymbol, Date.Today, Integer.MaxValue, atBars, nNumBars) Then
				Return dOutDate
			End If

			If nNumBarsBack > nNumBars Then
				Return dOutDate
			End If

			Return atBars(nNumBars - nNumBarsBack).dDate
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Delete historical and cached data after given date
	''' </summary>
	''' <param name="tSymbol">Symbol whose data is deleted.</param>
	''' <param name="dDeleteAfterDate">Date after which all historical and cached data are deleted.</param>
	Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal dDeleteAfterDate As Date)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim atBars() As TypeBar
			Dim nNumBars As Integer

			' The load only checks whether the symbol has any data through the cutoff; without
			' data nothing is deleted.
			If Not LoadHistory(tSymbol, dDeleteAfterDate, Integer.MaxValue, atBars, nNumBars) Then
				Exit Sub
			End If

			' Removes cached, updates-database and main-database data in that order, each from
			' the day after dDeleteAfterDate through today.
			DeleteCachedData(tSymbol, dDeleteAfterDate.Date.AddDays(1), Date.Today)
			goDBUpdates.DeleteHistory(tSymbol, dDeleteAfterDate.Date.AddDays(1), Date.Today)
			goDBCD.DeleteHistory(tSymbol, dDeleteAfterDate.Date.AddDays(1), Date.Today)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Does nothing when gbServerScans is set, so no cache entry is made then. The correction lists
	''' are cleared and fully reread because applying split and dividend ratios below changes
	''' correction quotes in place. Reused records would be adjusted a second time. Quote, split and
	''' dividend lists are refreshed incrementally.
	''' </summary>
	Public Sub LoadAllDataFiles(ByVal sCountry As String, ByVal nType As enuSymbolType)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If gbServerScans Then Exit Sub

			Dim oCacheData As CCachedData

			oCacheData = GetCacheDataObject(nType)

			LoadDataFiles(sCountry, nType, enuFileType.enuQuote, oCacheData.QuoteFiles)
			oCacheData.CorrectionFiles.Clear()
			LoadDataFiles(sCountry, nType, enuFileType.enuCorrections, oCacheData.CorrectionFiles)
			LoadDataFiles(sCountry, nType, enuFileType.enuSplits, oCacheData.SplitFiles)
			LoadDataFiles(sCountry, nType, enuFileType.enuDividends, oCacheData.DividendFiles)

			' Regular corrections get dividend ratios only under the dividends setting, while the
			' cache corrections below also take them under the distributions setting.
			If goGlobals.OmniDataSplitAdjustment Then
				ApplySplitsFilesToCorrectionsFiles(oCacheData.SplitFiles, oCacheData.CorrectionFiles, False)
			End If

			If goGlobals.OmniDataDividendsAdjustment Then
				ApplySplitsFilesToCorrectionsFiles(oCacheData.DividendFiles, oCacheData.CorrectionFiles, True)
			End If

			If gbOmniScanEntitled Then
				oCacheData.CacheCorrectionFiles.Clear()
				LoadDataFiles(sCountry, nType, enuFileType.enuCacheCorrections, oCacheData.CacheCorrectionFiles)

				If goGlobals.OmniDataSplitAdjustment Then
					ApplySplitsFilesToCorrectionsFiles(oCacheData.SplitFiles, oCacheData.CacheCorrectionFiles, False)
				End If

				If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then
					ApplySplitsFilesToCorrectionsFiles(oCacheData.DividendFiles, oCacheData.CacheCorrectionFiles, True)
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Brings one cached list in line with the database's file listing. It drops cached dates no
	''' longer listed, reloads files whose last-updated time differs, adds new files, and always
	''' reloads the file matching the newest cached date from before this call. For example, with
	''' 1st to 5th cached and 1st to 6th listed, and the 3rd changed: the 3rd and 5th are reloaded,
	''' the 6th is added.
	''' </summary>
	Private Sub LoadDataFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal lstCachedFiles As SortedList)
		Dim atFiles() As TypeFileInfo
		Dim nNumFiles As Integer
		Dim dLastFile As Date

		' An empty list makes dLastFile Date.MinValue, so no listed file counts as last and every
		' file is added as new.
		If lstCachedFiles.Count > 0 Then
			dLastFile = CType(lstCachedFiles.GetKey(lstCachedFiles.Count - 1), Date)
		Else
			dLastFile = Date.MinValue
		End If

		goDBUpdates.GetFileInfo(nFileType, sCountry, nSymbolType, Date.MinValue, False, atFiles, nNumFiles)
		CleanupNotFoundFiles(lstCachedFiles, atFiles, nNumFiles)

		For J As Integer = 0 To nNumFiles - 1
			' The last file is still in the list unless it was just removed as changed, so it is
			' passed as bRemoveOld to avoid a duplicate-key error from SortedList.Add.
			Dim bIsLastFile As Boolean = atFiles(J).dFileDate = dLastFile
			Dim bFileInList As Boolean = lstCachedFiles.Contains(atFiles(J).dFileDate)

			If bFileInList Then
				If CType(lstCachedFiles(atFiles(J).dFileDate), CCachedFile).LastUpdated <> atFiles(J).dLastUpdated Then
					lstCachedFiles.Remove(atFiles(J).dFileDate)
					bFileInList = False
				End If
			End If

			If bIsLastFile Or Not bFileInList Then
				AddFilesToCache(lstCachedFiles, sCountry, nSymbolType, nFileType, atFiles(J), bIsLastFile)
			End If
		Next J
	End Sub

	''' <summary>
	''' Gets the entry for a type, creating and registering an empty one on first use; the type then
	''' counts as cached even before its files are loaded.
	''' </summary>
	Private Function GetCacheDataObject(ByVal nSymbolType As enuSymbolType) As CCachedData
		Dim oCache As CCachedData = CType(moListCachedTypes.Item(nSymbolType), CCachedData)
		If oCache Is Nothing Then
			oCache = New CCachedData
			moListCachedTypes.Add(nSymbolType, oCache)
		End If
		Return oCache
	End Function

	''' <summary>
	''' Loads a file's contents through goDBUpdates and caches it only if LoadData reports success;
	''' on failure the list stays as it was, including any old entry. Exceptions are first reported
	''' to goDBCD's decoding handler, always with country "US", and then rethrown.
	''' </summary>
	Private Sub AddFilesToCache(ByVal lstCachedFiles As SortedList, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal tFileInfo As TypeFileInfo, ByVal bRemoveOld As Boolean)
		Try
			If goDBUpdates.LoadData(nFileType, sCountry, nSymbolType, tFileInfo.dFileDate, tFileInfo.bArchive, tFileInfo.bTimeStamps, tFileInfo.colData) Then
				If bRemoveOld Then lstCachedFiles.Remove(tFileInfo.dFileDate)
				lstCachedFiles.Add(tFileInfo.dFileDate, New CCachedFile(sCountry, nSymbolType, nFileType, tFileInfo))
			End If
		Catch ex As Exception
			goDBCD.HandleDecodingException("LoadDataFiles", ex, "US", nSymbolType, tFileInfo.sFileName, nFileType)
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' Builds a history from three segments, oldest to newest: goDBCD, goDBUpdates, then cached
	''' daily quotes. Each older segment is cut where the next newer one starts, so overlapping
	''' dates come from the newer source. Splits, dividends and corrections are applied next, and
	''' the result is trimmed to the newest nMaxNumBars. Returns True when any bar remains.
	''' </summary>
	Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
#If PERF Then
			Static dTotTime As Double
			Dim dTime As Double = Microsoft.VisualBasic.Timer
#End If

			Dim atOneFileBars() As TypeBar
			Dim nOneFileNumBars As Integer
			Dim atFullFileBars() As TypeBar
			Dim nFullFileNumBars As Integer
			Dim atCachedBars() As TypeBar
			Dim nCachedNumBars As Integer

			nNumBars = 0
			ReDim atBars(-1)
			' The cache loads the symbol's type on first use; its bars are the newest segment.
			LoadCachedHistory(tSymbol, dEndDate.Date, nMaxNumBars, atCachedBars, nCachedNumBars)

			Try
				goDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atFullFileBars, nFullFileNumBars)
				' Sorted with TypeBar's own comparison, which the binary searches below depend on.
				If nFullFileNumBars > 0 Then Array.Sort(atFullFileBars)
			Catch ex As Exception
				Dim sFilename As String = goDBUpdates.GetHistoryFileName(tSymbol)
				goDBCD.HandleDecodingException("INSLoadSave.LoadData", ex, tSymbol.sCountry, tSymbol.nType, sFilename, enuFileType.enuHistory)
			End Try
			If nFullFileNumBars > 0 And nCachedNumBars > 0 Then
				' Keeps only the updates bars before the first cached bar. With updates bars at
				' dates 1 to 10 and the cache starting at 8, the search gives index 7, so 7 bars
				' (dates 1 to 7) are kept. A negative result is the complement of the insertion
				' index, turned back by Not.
				nFullFileNumBars = System.Array.BinarySearch(atFullFileBars, atCachedBars(0))
				If nFullFileNumBars < 0 Then nFullFileNumBars = Not nFullFileNumBars
			End If

			' The main database is read only when the two newer segments hold fewer bars than
			' asked for.
			If nCachedNumBars + nFullFileNumBars < nMaxNumBars Then
				goDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atOneFileBars, nOneFileNumBars)
				' False only when all three sources are empty.
				If nOneFileNumBars = 0 And nFullFileNumBars = 0 And nCachedNumBars = 0 Then Return False

				If nOneFileNumBars > 0 Then
					If nFullFileNumBars > 0 Then
						' The oldest segment is cut at the first updates bar, or at the first
						' cached bar when the updates segment is empty.
						nOneFileNumBars = System.Array.BinarySearch(atOneFileBars, atFullFileBars(0))
						If nOneFileNumBars < 0 Then nOneFileNumBars = Not nOneFileNumBars
					ElseIf nCachedNumBars > 0 Then
						nOneFileNumBars = System.Array.BinarySearch(atOneFileBars, atCachedBars(0))
						If nOneFileNumBars < 0 Then nOneFileNumBars = Not nOneFileNumBars
					End If
				End If
			End If

			nNumBars = nOneFileNumBars + nFullFileNumBars + nCachedNumBars
			ReDim atBars(nNumBars - 1)
			For I As Integer = 0 To nOneFileNumBars - 1
				atBars(I) = atOneFileBars(I)
			Next I
			For I As Integer = 0 To nFullFileNumBars - 1
				atBars(nOneFileNumBars + I) = atFullFileBars(I)
			Next I
			For I As Integer = 0 To nCachedNumBars - 1
				atBars(nOneFileNumBars + nFullFileNumBars + I) = atCachedBars(I)
			Next I

			'split adjustment
			If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.enuSymbolTypeCommodity Then ApplySplits(tSymbol, atBars, nNumBars)
			If (tSymbol.nType = enuSymbolType.enuSymbolTypeStock And goGlobals.OmniDataDividendsAdjustment) OrElse
				(tSymbol.nType = enuSymbolType.enuSymbolTypeFund And goGlobals.OmniDataDistributionsAdjustment) Then ApplyDividends(tSymbol, atBars, nNumBars)

			'apply corrections
			ApplyCorrections(tSymbol, False, Date.MinValue, atBars, nNumBars)

			'adjust num bars to the max number of bars
			If nNumBars > nMaxNumBars Then
				Dim nStartBar As Integer = nNumBars - nMaxNumBars
				System.Array.Copy(atBars, nStartBar, atBars, 0, nNumBars - nStartBar)
				nNumBars = nMaxNumBars
				ReDim Preserve atBars(nNumBars - 1)
			End If

			'release memory
			Erase atOneFileBars
			Erase atOneFileBars
			Erase atFullFileBars
			Erase atFullFileBars
			Erase atCachedBars
			Erase atCachedBars

			Return nNumBars > 0
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Like LoadHistory but without cached quotes: only the two databases are joined. The main
	''' database is asked for nMaxNumBars minus the updates bar count, for example 380 when the
	''' maximum is 500 and updates gave 120. Adjustments run only with bApplyCachedData, and the
	''' result is not trimmed again.
	''' </summary>
	Public Function LoadSavedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByVal bApplyCachedData As Boolean, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
#If PERF Then
			Static dTotTime As Double
			Dim dTime As Double = Microsoft.VisualBasic.Timer
#End If

			Dim atOneFileBars() As TypeBar
			Dim nOneFileNumBars As Integer
			Dim atFullFileBars() As TypeBar
			Dim nFullFileNumBars As Integer

			Try
				goDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atFullFileBars, nFullFileNumBars)
				If nFullFileNumBars > 0 Then Array.Sort(atFullFileBars)
			Catch ex As Exception
				Dim sFilename As String = goDBUpdates.GetHistoryFileName(tSymbol)
				goDBCD.HandleDecodingException("INSLoadSave.LoadData", ex, tSymbol.sCountry, tSymbol.nType, sFilename, enuFileType.enuHistory)
			End Try
			goDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars - nFullFileNumBars, atOneFileBars, nOneFileNumBars)
			' False only when neither database returned bars.
			If nOneFileNumBars = 0 And nFullFileNumBars = 0 Then Return False

			If nFullFileNumBars > 0 And nOneFileNumBars > 0 Then
				nOneFileNumBars = System.Array.BinarySearch(atOneFileBars, atFullFileBars(0))
				If nOneFileNumBars < 0 Then nOneFileNumBars = Not nOneFileNumBars
			End If

			nNumBars = nOneFileNumBars + nFullFileNumBars
			ReDim atBars(nNumBars - 1)
			For I As Integer = 0 To nOneFileNumBars - 1
				atBars(I) = atOneFileBars(I)
			Next I
			For I As Integer = 0 To nFullFileNumBars - 1
				atBars(nOneFileNumBars + I) = atFullFileBars(I)
			Next I

			If bApplyCachedData Then
				'split adjustment
				If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.enuSymbolTypeCommodity Then ApplySplits(tSymbol, atBars, nNumBars)
				' Here dividends apply under either setting and for any symbol type, unlike the
				' type-specific rule in LoadHistory.
				If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then ApplyDividends(tSymbol, atBars, nNumBars)

				'apply corrections
				ApplyCorrections(tSymbol, False, Date.MinValue, atBars, nNumBars)
			End If

			'release memory
			Erase atOneFileBars
			Erase atOneFileBars
			Erase atFullFileBars
			Erase atFullFileBars

			Return nNumBars > 0
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Loads every bar from both databases with no end date, then keeps the newest nMaxNumBars.
	''' When updates alone reach the maximum, the main database is not read and its oldest extra
	''' bars are skipped. Otherwise the main bars are cut at the first updates bar, and only the
	''' newest ones that fit are kept.
	''' </summary>
	Public Function LoadSavedHistoryEx(ByVal tSymbol As TypeSymbol, ByVal nMaxNumBars As Integer, ByVal bApplyCachedData As Boolean, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
#If PERF Then
			Static dTotTime As Double
			Dim dTime As Double = Microsoft.VisualBasic.Timer
#End If

			Dim atOneFileBars() As TypeBar
			Dim nOneFileNumBars As Integer
			Dim atFullFileBars() As TypeBar
			Dim nFullFileNumBars As Integer
			Dim nFirstBar As Integer
			Dim nIniBar As Integer

			Try
				goDBUpdates.LoadHistory(tSymbol, atFullFileBars, nFullFileNumBars)
				If nFullFileNumBars > 0 Then Array.Sort(atFullFileBars)
			Catch ex As Exception
				Dim sFilename As String = goDBUpdates.GetHistoryFileName(tSymbol)
				goDBCD.HandleDecodingException("INSLoadSave.LoadData", ex, tSymbol.sCountry, tSymbol.nType, sFilename, enuFileType.enuHistory)
			End Try
			If nFullFileNumBars < nMaxNumBars Then
				goDBCD.LoadHistory(tSymbol, atOneFileBars, nOneFileNumBars)
				If nOneFileNumBars = 0 And nFullFileNumBars = 0 Then Return False
			Else
				' With 350 updates bars and a maximum of 300, nFirstBar is 50 and bars 50 to 349
				' are copied.
				nFirstBar = nFullFileNumBars - nMaxNumBars
				nFullFileNumBars = nFullFileNumBars - nFirstBar
			End If

			If nFullFileNumBars > 0 And nOneFileNumBars > 0 Then
				nOneFileNumBars = System.Array.BinarySearch(atOneFileBars, atFullFileBars(0))
				If nOneFileNumBars < 0 Then nOneFileNumBars = Not nOneFileNumBars
				' With a maximum of 300, 100 updates bars and 500 earlier main bars, nIniBar is
				' 500 - 200 = 300, so main bars 300 to 499 plus the 100 updates bars make 300.
				nIniBar = nOneFileNumBars - (nMaxNumBars - nFullFileNumBars)
				If nIniBar < 0 Then
					nIniBar = 0
				Else
					nOneFileNumBars = nOneFileNumBars - nIniBar
				End If
			ElseIf nOneFileNumBars > nMaxNumBars Then
				nIniBar = nOneFileNumBars - nMaxNumBars
				nOneFileNumBars = nOneFileNumBars - nIniBar
			End If

			nNumBars = nOneFileNumBars + nFullFileNumBars
			ReDim atBars(nNumBars - 1)
			For I As Integer = 0 To nOneFileNumBars - 1
				atBars(I) = atOneFileBars(nIniBar + I)
			Next I
			For I As Integer = 0 To nFullFileNumBars - 1
				atBars(nOneFileNumBars + I) = atFullFileBars(nFirstBar + I)
			Next I

			If bApplyCachedData Then
				'split adjustment
				If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.enuSymbolTypeCommodity Then ApplySplits(tSymbol, atBars, nNumBars)
				If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then ApplyDividends(tSymbol, atBars, nNumBars)

				'apply corrections
				ApplyCorrections(tSymbol, False, Date.MinValue, atBars, nNumBars)
			End If

			'release memory
			Erase atOneFileBars
			Erase atOneFileBars
			Erase atFullFileBars
			Erase atFullFileBars

			Return nNumBars > 0
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Builds bars from cached quote files: one bar per file containing the symbol, dated by the
	''' file key, up to dEndDate. The type is loaded on first use. The array is sized to the file
	''' count and shrinks only when trimmed, so callers must use nNumBars, not the array length.
	''' </summary>
	Public Function LoadCachedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType
			Dim tSymbolQuote As CSymbolQuote

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			If Not moListCachedTypes.Contains(nFileType) Then
				LoadAllDataFiles("US", nFileType)
			End If
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)

			ReDim atBars(oCacheData.QuoteFiles.Count - 1)
			nNumBars = 0

			For I As Integer = 0 To oCacheData.QuoteFiles.Count - 1
				tSymbolQuote = CType(CType(oCacheData.QuoteFiles.GetByIndex(I), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolQuote)
				If tSymbolQuote Is Nothing Then Continue For

				atBars(nNumBars).dDate = CType(oCacheData.QuoteFiles.GetKey(I), Date)
				' Files are in ascending date order, so the first file past dEndDate ends the
				' scan; the slot just written is not counted.
				If atBars(nNumBars).dDate > dEndDate Then Exit For
				atBars(nNumBars).tQuote = tSymbolQuote.tQuote
				nNumBars += 1
			Next I

			' Keeps only the newest nMaxNumBars bars.
			If nNumBars > nMaxNumBars Then
				Array.Copy(atBars, nNumBars - nMaxNumBars, atBars, 0, nMaxNumBars)
				nNumBars = nMaxNumBars
				ReDim Preserve atBars(nNumBars - 1)
			End If

			Return nNumBars > 0
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Applies every split from every cached split file that holds the symbol to the parallel price
	''' arrays. It does not load the cache, so an uncached type, or nNumRec of zero, leaves the
	''' arrays unchanged.
	''' </summary>
	Public Sub ApplySplits(ByVal tSymbol As TypeSymbol, ByVal nNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			If nNumRec = 0 Then Exit Sub

			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			For I As Integer = 0 To oCacheData.SplitFiles.Count - 1
				Dim tSymbolSplit As CSymbolSplit = CType(CType(oCacheData.SplitFiles.GetByIndex(I), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolSplit)
				Dim dFileDate As Date = CType(oCacheData.SplitFiles.GetKey(I), Date)
				If tSymbolSplit Is Nothing Then Continue For

				For J As Integer = 0 To tSymbolSplit.nNumSplits - 1
					AdjustForSplit(adDate, afOpen, afHigh, afLow, afClose, afVolume, nNumRec, tSymbolSplit.atSplits(J).dDate, tSymbolSplit.atSplits(J).fRatio)
				Next J
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Same split rule as the array version, but on TypeBar data, with the symbol type passed to
	''' AdjustForSplit.
	''' </summary>
	Public Sub ApplySplits(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			If nNumBars = 0 Then Exit Sub

			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			For I As Integer = 0 To oCacheData.SplitFiles.Count - 1
				Dim tSymbolSplit As CSymbolSplit = CType(CType(oCacheData.SplitFiles.GetByIndex(I), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolSplit)
				Dim dFileDate As Date = CType(oCacheData.SplitFiles.GetKey(I), Date)
				If tSymbolSplit Is Nothing Then Continue For

				For J As Integer = 0 To tSymbolSplit.nNumSplits - 1
					AdjustForSplit(atBars, 0, nNumBars, tSymbolSplit.atSplits(J).dDate, tSymbolSplit.atSplits(J).fRatio, , , tSymbol.nType)
				Next J
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Applies each cached dividend for the symbol as a split-style adjustment, with the dividend
	''' flag passed to AdjustForSplit. Each dividend ratio is first multiplied by the ratios of all
	''' the symbol's splits dated after the dividend.
	''' </summary>
	Public Sub ApplyDividends(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tSymbol.nType)
			If nNumBars = 0 Then Exit Sub

			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			For I As Integer = 0 To oCacheData.DividendFiles.Count - 1
				Dim tSymbolSplit As CSymbolSplit = CType(CType(oCacheData.DividendFiles.GetByIndex(I), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolSplit)

				If tSymbolSplit Is Nothing Then Continue For

				For J As Integer = 0 To tSymbolSplit.nNumSplits - 1
					' Example: a dividend on March 1 with ratio r and splits on February 1 (2.0)
					' and April 1 (3.0) gives r * 3.0, since only the April split is later.
					Dim fAdjRatio As Single = tSymbolSplit.atSplits(J).fRatio

					'adjust previous splits/dividends
					For K As Integer = 0 To oCacheData.SplitFiles.Count - 1
						Dim lstData As SortedList
						lstData = CType(oCacheData.SplitFiles.GetByIndex(K), CCachedFile).Data
						If lstData.ContainsKey(tSymbol.sSymbol) Then
							Dim tSymbolSplit2 As CSymbolSplit = CType(lstData.Item(tSymbol.sSymbol), CSymbolSplit)
							For L As Integer = 0 To tSymbolSplit2.nNumSplits - 1
								If tSymbolSplit.atSplits(J).dDate < tSymbolSplit2.atSplits(L).dDate Then
									fAdjRatio *= tSymbolSplit2.atSplits(L).fRatio
								End If
							Next L
						End If
					Next K

					AdjustForSplit(atBars, 0, nNumBars, tSymbolSplit.atSplits(J).dDate, fAdjRatio, True, , tSymbol.nType)
				Next J
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Applies a symbol's corrections, file by file in date order, to a sorted bar array. A
	''' correction with an empty quote deletes the bar on its date. Any other correction replaces
	''' the bar on its date, or is inserted at the sorted position. Later files run last, so their
	''' corrections override earlier ones for the same date.
	''' </summary>
	Public Sub ApplyCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal dMinDate As DateTime, ByRef atBars() As TypeBar, ByRef nNumBars As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType = SymbolTypeToFileType(tSymbol.nType)

			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)
			If oCacheData Is Nothing Then Exit Sub

			Dim lstFiles As SortedList
			If bCacheCorr Then
				lstFiles = oCacheData.CacheCorrectionFiles
			Else
				lstFiles = oCacheData.CorrectionFiles
			End If

			For nFileIndex As Integer = 0 To lstFiles.Count - 1
				Dim oCorrRec As CSymbolCorrection = CType(CType(lstFiles.GetByIndex(nFileIndex), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolCorrection)
				If oCorrRec Is Nothing Then Continue For

				Dim nCorrIndex As Integer
				For nIndexCorr As Integer = 0 To oCorrRec.nNumCorrections - 1
					' Searches the bars for the correction's date using TypeBar's comparison; a
					' negative result is the complement of the insertion index.
					nCorrIndex = Array.BinarySearch(atBars, oCorrRec.atCorrections(nIndexCorr).tBar.dDate)
					' Emptiness is judged by the price type of the symbol's type, as in
					' ApplySplitToCorrectionsData.
					If oCorrRec.atCorrections(nIndexCorr).tBar.tQuote.IsEmpty(SymbolTypeToPriceType(tSymbol.nType)) Then
						'deleted correction
						If nCorrIndex >= 0 Then
							Array.Copy(atBars, nCorrIndex + 1, atBars, nCorrIndex, nNumBars - nCorrIndex - 1)
							nNumBars -= 1
							' Marked -1 so the write-back below skips the deleted date.
							nCorrIndex = -1
							ReDim Preserve atBars(nNumBars - 1)
						End If
					Else
						'inserted/updated correction
						If nCorrIndex < 0 Then
							nCorrIndex = Not nCorrIndex
							' Inserting before every existing bar is allowed only when the
							' correction date is on or after dMinDate; the callers in this module
							' pass Date.MinValue, so it is always allowed for them.
							If nCorrIndex <= 0 Then
								If oCorrRec.atCorrections(nIndexCorr).tBar.dDate >= dMinDate Then
									nCorrIndex = 0
								Else
									nCorrIndex = -1
								End If
							End If

							If nCorrIndex >= 0 Then
								ReDim Preserve atBars(nNumBars)
								' For example, bars dated 5, 6 and 8 with a correction dated 7:
								' the search gives the complement of 2, the tail moves up one
								' place, and the correction fills index 2.
								Array.Copy(atBars, nCorrIndex, atBars, nCorrIndex + 1, nNumBars - nCorrIndex)
								nNumBars += 1
							End If
						End If
					End If

					If nCorrIndex >= 0 Then
						atBars(nCorrIndex) = oCorrRec.atCorrections(nIndexCorr).tBar
						nCorrIndex += 1
						' Following bars with the same calendar date as the correction are
						' overwritten too, so several bars on one date all take the corrected bar.
						While nCorrIndex < nNumBars AndAlso atBars(nCorrIndex).dDate.Date = oCorrRec.atCorrections(nIndexCorr).tBar.dDate
							atBars(nCorrIndex) = oCorrRec.atCorrections(nIndexCorr).tBar
							nCorrIndex += 1
						End While
					End If
				Next nIndexCorr
			Next nFileIndex
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Converts the parallel arrays to bars, applies the bar version, and converts the result back,
	''' since corrections may change the bar count.
	''' </summary>
	Public Sub ApplyCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal dMinDate As DateTime, ByRef nNumBars As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim atBars() As TypeBar

			ConvertArraysToBars(adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumBars, atBars)
			ApplyCorrections(tSymbol, bCacheCorr, dMinDate, atBars, nNumBars)
			ConvertBarsToArrays(atBars, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Takes symbol info from the main database, then lets GetCachedInfo overlay cached quote data,
	''' ignoring its result. If the main database lacks the symbol, each type in goDBCD.SymbolTypes
	''' is tried in order; the first with cached quotes sets tInfo's type and gives True. An empty
	''' or Nothing symbol returns False.
	''' </summary>
	Public Function GetSymbolInfo(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return False

			If Not goDBCD.GetSymbolInfo(sCountry, sSymbol, tInfo) Then
				Dim bFound As Boolean

				tInfo.tSymbol.sSymbol = sSymbol
				tInfo.tSymbol.sCountry = sCountry
				For I As Integer = 0 To goDBCD.SymbolTypes.Length - 1
					tInfo.tSymbol.nType = goDBCD.SymbolTypes(I)
					If GetCachedInfo(tInfo) Then
						bFound = True
						Exit For
					End If
				Next I
				If Not bFound Then Return False

				Return True
			End If

			GetCachedInfo(tInfo)

			Return True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Same search as GetSymbolInfo, but the first lookup uses the main database's direct info
	''' call.
	''' </summary>
	Public Function GetSymbolInfoDirect(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return False

			If Not goDBCD.GetSymbolInfoDirect(sCountry, sSymbol, tInfo) Then
				Dim bFound As Boolean

				tInfo.tSymbol.sSymbol = sSymbol
				tInfo.tSymbol.sCountry = sCountry
				For I As Integer = 0 To goDBCD.SymbolTypes.Length - 1
					tInfo.tSymbol.nType = goDBCD.SymbolTypes(I)
					If GetCachedInfo(tInfo) Then
						bFound = True
						Exit For
					End If
				Next I
				If Not bFound Then Return False

				Return True
			End If

			GetCachedInfo(tInfo)

			Return True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Fills tInfo from the cached quote files holding the symbol, loading the type on first use.
	''' The end date and last bar come from the newest such file, and the previous close from the
	''' file before it. With files for the 3rd (close 10) and 4th (close 11), the end is the 4th,
	''' the last close 11, and the previous close 10. It returns True if any file holds the symbol.
	''' </summary>
	Public Function GetCachedInfo(ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim nFileType As enuSymbolType

			nFileType = SymbolTypeToFileType(tInfo.tSymbol.nType)
			If Not moListCachedTypes.Contains(nFileType) Then
				LoadAllDataFiles("US", nFileType)
			End If
			Dim oCacheData As CCachedData = CType(moListCachedTypes(nFileType), CCachedData)

			Dim tSymbolQuote As CSymbolQuote
			Dim bRet As Boolean
			Dim fPrevClose As Single

			bRet = False
			fPrevClose = Single.MinValue
			For nFile As Integer = 0 To oCacheData.QuoteFiles.Count - 1
				tSymbolQuote = CType(CType(oCacheData.QuoteFiles.GetByIndex(nFile), CCachedFile).Data.Item(tInfo.tSymbol.sSymbol), CSymbolQuote)
				If tSymbolQuote Is Nothing Then Continue For

				' The start date is filled from the first file only when it is on or before 1
				' January 1900, so a start date already given by the main database is kept.
				If tInfo.dStartDate <= #1/1/1900# Then tInfo.dStartDate = CType(oCacheData.QuoteFiles.GetKey(nFile), Date)
				tInfo.tLastBar = tSymbolQuote.tQuote
				' With a single cached file, fPrevClose is left as the caller set it.
				If fPrevClose <> Single.MinValue Then tInfo.fPrevClose = fPrevClose
				fPrevClose = tInfo.tLastBar.fClose
				tInfo.dEndDate = CType(oCacheData.QuoteFiles.GetKey(nFile), Date)
				bRet = True
			Next nFile

			Return bRet
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Removes from a cached list every date missing from the database listing. Keys are collected
	''' first and removed afterwards, because removing by index inside the first loop would shift
	''' later entries.
	''' </summary>
	Public Sub CleanupNotFoundFiles(ByVal oListFiles As SortedList, ByVal atFileInfo() As TypeFileInfo, ByVal nNumFiles As Integer)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim I, J As Integer
			Dim dFileDate As Date
			Dim bFound As Boolean
			Dim aIds(oListFiles.Count - 1) As Object
			Dim nNumIds As Integer

			For I = 0 To oListFiles.Count - 1
				dFileDate = CType(oListFiles.GetKey(I), Date)
				bFound = False
				For J = 0 To nNumFiles - 1
					If atFileInfo(J).dFileDate = dFileDate Then
						bFound = True
						Exit For
					End If
				Next J
				If Not bFound Then
					aIds(nNumIds) = dFileDate
					nNumIds += 1
				End If
			Next I

			For I = 0 To nNumIds - 1
				oListFiles.Remove(aIds(I))
			Next I
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Applies each split record of one split file to the matching symbol's record in one
	''' correction file, and returns True if any correction changed. The non-short-circuit Or makes
	''' every record run even after one reports a change.
	''' </summary>
	Public Function ApplySplitsToCorrectionsData(ByVal colSplits As SortedList, ByVal dSplitsDate As Date, ByVal bDividends As Boolean, ByVal colCorrData As SortedList, ByVal dCorrDate As Date) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim bReturn As Boolean

			If colCorrData Is Nothing OrElse colSplits Is Nothing Then
				Return False
			End If

			For Each oSplit As CSymbolSplit In colSplits.Values
				bReturn = bReturn Or ApplySplitToCorrectionsData(oSplit, dSplitsDate, bDividends, colCorrData, dCorrDate)
			Next

			Return bReturn
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Adjusts the symbol's correction quotes by every split in the record, but only when the split
	''' file's date is later than the correction file's. For example, a split file dated May 10
	''' changes a May 3 correction file but not a May 12 one. Empty quotes mark deletions and are
	''' left unchanged. The change is made in place in the cached records.
	''' </summary>
	Public Function ApplySplitToCorrectionsData(ByVal oSplit As CSymbolSplit, ByVal dSplitsDate As Date, ByVal bDividends As Boolean, ByVal colCorrData As SortedList, ByVal dCorrDate As Date) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim oCorr As CSymbolCorrection
			Dim bReturn As Boolean

			oCorr = CType(colCorrData.Item(oSplit.tSymbol.sSymbol), CSymbolCorrection)
			If oCorr Is Nothing OrElse oCorr.nNumCorrections = 0 Then Return False

			For J As Integer = 0 To oSplit.nNumSplits - 1
				For I As Integer = 0 To oCorr.nNumCorrections - 1
					If Not oCorr.atCorrections(I).tBar.tQuote.IsEmpty(SymbolTypeToPriceType(oSplit.tSymbol.nType)) Then
						If dSplitsDate > dCorrDate Then
							AdjustForSplit(oCorr.atCorrections(I).tBar.tQuote, oSplit.atSplits(J).fRatio, bDividends)
							bReturn = True
						End If
					End If
				Next I
			Next J

			Return bReturn
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Pairs every split or dividend file with every correction file; the date test inside
	''' ApplySplitToCorrectionsData decides which pairs change anything.
	''' </summary>
	Private Function ApplySplitsFilesToCorrectionsFiles(ByVal colSplitFiles As SortedList, ByVal colCorrFiles As SortedList, ByVal bDividends As Boolean) As Boolean
		Dim oSplitFile, oCorrFile As CCachedFile
		Dim bReturn As Boolean

		For Each oSplitFile In colSplitFiles.Values
			For Each oCorrFile In colCorrFiles.Values
				bReturn = bReturn Or ApplySplitsToCorrectionsData(oSplitFile.Data, oSplitFile.FileDate, bDividends, oCorrFile.Data, oCorrFile.FileDate)
			Next
		Next

		Return bReturn
	End Function

	''' <summary>
	''' Merges two date-ascending bar arrays into one. When both have a bar on the same date
	''' (CompareDates returns 0), the first array's bar is kept and the second's dropped. For
	''' example, dates {1,3,5} and {3,4} give 1, 3, 4, 5 with the 3 from the first array.
	''' </summary>
	Public Function CombineBars(ByVal atBars1() As TypeBar, ByVal nNumBars1 As Integer, ByVal atBars2() As TypeBar, ByVal nNumBars2 As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim I, J, nRet As Integer

			nNumBars = 0
			ReDim atBars(nNumBars1 + nNumBars2 - 1)
			While I < nNumBars1 And J < nNumBars2
				nRet = CompareDates(atBars1(I).dDate, atBars2(J).dDate)
				If nRet = 0 Then
					atBars(nNumBars) = atBars1(I)
					I += 1
					J += 1
					nNumBars += 1
				ElseIf nRet < 0 Then
					atBars(nNumBars) = atBars1(I)
					I += 1
					nNumBars += 1
				Else
					atBars(nNumBars) = atBars2(J)
					J += 1
					nNumBars += 1
				End If
			End While
			While I < nNumBars1
				atBars(nNumBars) = atBars1(I)
				I += 1
				nNumBars += 1
			End While
			While J < nNumBars2
				atBars(nNumBars) = atBars2(J)
				J += 1
				nNumBars += 1
			End While

			' Duplicates leave the buffer longer than needed, so it is shrunk to the merged count;
			' with both inputs empty, no resize happens and the result is False.
			If nNumBars <> (nNumBars1 + nNumBars2) Then ReDim Preserve atBars(nNumBars - 1)

			Return nNumBars > 0
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Function

	''' <summary>
	''' Releases the objects of the country and type's symbols database, and optionally those of the
	''' symbol list manager and the LanraFen control. Any missing object is skipped. AcquireDatabase
	''' reopens the same set.
	''' </summary>
	Public Sub ReleaseDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bLists As Boolean, ByVal bLanraFenCtl As Boolean, ByVal bDatabases As Boolean)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim oSDB As CClientDatabase

			oSDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
			If oSDB IsNot Nothing Then
				oSDB.ReleaseObjects(bDatabases)
			End If

			If bLists AndAlso goSymbolListManager IsNot Nothing Then
				goSymbolListManager.ReleaseDatabaseObjects()
			End If

			If bLanraFenCtl AndAlso gctlLanraFen IsNot Nothing Then
				gctlLanraFen.ReleaseDatabase()
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Mirror of ReleaseDatabase: reopens the symbols database objects, and optionally the list
	''' manager's and the control's.
	''' </summary>
	Public Sub AcquireDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bLists As Boolean, ByVal bLanraFenCtl As Boolean, ByVal bDatabases As Boolean)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			Dim oSDB As CClientDatabase

			oSDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
			If oSDB IsNot Nothing Then
				oSDB.OpenObjects(bDatabases)
			End If

			If bLists AndAlso goSymbolListManager IsNot Nothing Then
				goSymbolListManager.OpenDatabaseObjects()
			End If

			If bLanraFenCtl AndAlso gctlLanraFen IsNot Nothing Then
				gctlLanraFen.ReOpenDatabase()
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Releases the symbols database, lists and control (with bDatabases False) before compaction,
	''' and reacquires them in Finally so they reopen even when compaction throws.
	''' </summary>
	Public Sub CompactSymbolsDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
		Dim sNativeErrorInfo As String = String.Empty

		Try
			ReleaseDatabase(sCountry, nSymbolType, True, True, False)
			Try
				goDBCD.CompactDatabase(sCountry, nSymbolType)
			Finally
				AcquireDatabase(sCountry, nSymbolType, True, True, False)
			End Try
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo)
		End Try
	End Sub

	''' <summary>
	''' Uses the trade period manager's symbols-database country when present and non-empty,
	''' otherwise "US". The cache routines here always use "US", whatever this returns.
	''' </summary>
	Friend Function GlobalCountry() As String
		If goTradePeriodMgr IsNot Nothing AndAlso goTradePeriodMgr.SymbolsDBCountry IsNot Nothing AndAlso goTradePeriodMgr.SymbolsDBCountry <> String.Empty Then
			Return goTradePeriodMgr.SymbolsDBCountry
		Else
			Return "US"
		End If
	End Function

	''' <summary>
	''' True only when the global country is US, the US stock database is installed, and the global
	''' settings select the data feed checked in InitializeDataGlobals.
	''' </summary>
	Friend Function IsFullOmniScan() As Boolean
		Return mbIsFullOmniScan
	End Function
End Module
