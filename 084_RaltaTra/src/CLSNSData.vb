' Exposes a read-only, US-only market-data source through the EldeLin.INSLoadSave contract. It
' answers symbol lists, per-symbol info and daily history bars, and refuses saving, deleting and
' minute data. Most data entry points first call InitializeInternal, which sets up shared globals
' once and reads a cache-testing flag that sends LoadData either to goOneHistoryFile or to
' modDataGlobal. The public GetSymbols overload maps a list name to a symbol type and dispatches
' to GetFutureSymbols (a direct SQL query on the futures database) or GetRegularSymbols (the
' goDBCD filtered list). Both fill the same caption, type and info-grid outputs. Classification
' codes starting with "ZG" are rebuilt by a chain of helpers in which each level is prefixed by
' the already padded level above it.
Option Strict On
Option Explicit On

''' <summary>
''' The ComClass attribute fixes the class and interface GUIDs, so COM clients keep binding to the
''' same identities across builds.
''' </summary>
<Microsoft.VisualBasic.ComClass("2D268000-7224-48C4-AC88-4C9D2382F199", "B7FB5A55-2FAB-4C4D-8D47-B213AD1885C3")> Public Class CLSNSData
	Implements EldeLin.INSLoadSave

	''' <summary>
	''' Set to True by InitializeInternal after its one-time setup succeeds, and cleared by
	''' Terminate, so the next data call after Terminate runs the global setup and INI read again.
	''' </summary>
	Private mbInitialized As Boolean

	' Temp flags
	Private mbCacheTesting As Boolean

	''' <summary>
	''' No alternative format is offered, so callers asking for one always get Nothing.
	''' </summary>
	Private Function GetOtherFormat(ByVal sFormat As String) As EldeLin.INSLoadSave Implements EldeLin.INSLoadSave.GetOtherFormat
		Return Nothing
	End Function

	''' <summary>
	''' Intentionally empty: setup happens lazily in InitializeInternal on the first data call, so
	''' callers do not have to call Initialize first.
	''' </summary>
	Public Sub Initialize() Implements EldeLin.INSLoadSave.Initialize
		Dim sThisProcDesc As String = String.Empty	'used in error handling
		'************************************************************************************************************
		'* Entry: -
		'* Exit : -
		'* Mode : -
		'*
		'* Purpose: Calling of init procedures for all globals used by this ProgID
		'************************************************************************************************************

	End Sub
	Public Sub Terminate() Implements EldeLin.INSLoadSave.Terminate
		Dim sThisProcDesc As String = String.Empty	'used in error handling
		'*************************************************************************************
		'*
		'* Entry: -
		'*
		'* Exit: -
		'*
		'* Mode: -
		'*
		'* Purpose: Terminates global stuctures and dynamic classes
		'*
		'*************************************************************************************

		Try

			' Only the lazy-init flag is reset here; nothing else is released by this method.
			If mbInitialized Then mbInitialized = False

		Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
			EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
		End Try


	End Sub

	'Provides vendor short name 
	Public ReadOnly Property VendorName() As String Implements EldeLin.INSLoadSave.VendorName
		Get

			Dim sThisProcDesc As String = String.Empty	'used in error handling

			'**************************************************************************************************************
			'*
			'* Entry: -
			'* Exit: -
			'* Mode: -
			'*
			'* Purpose: vendor name accessor
			'*
			'**************************************************************************************************************

			Try

				' Assigning to the property name sets the return value; FullPath also returns this
				' same fixed string.
				VendorName = "OmniData"

			Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
				EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Always True, which matches SaveData and DeleteSymbol raising errors instead of writing.
	''' </summary>
	Private ReadOnly Property [ReadOnly]() As Boolean Implements EldeLin.INSLoadSave.[ReadOnly]
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Always False; the sPath arguments passed to LoadData and GetSymbolInfo are never used to
	''' locate data.
	''' </summary>
	Private ReadOnly Property DirectoryBased() As Boolean Implements EldeLin.INSLoadSave.DirectoryBased
		Get
			Return False
		End Get
	End Property

	' Provides availability mapping:Ds is provided  
	Private ReadOnly Property Item(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bFuzzeAnswer As Boolean) As Boolean Implements INSLoadSave.IsInstalled
		Get
			' The answer depends only on nSymbolType, checked for the fixed country "US";
			' bFuzzeAnswer is not consulted.
			Return CBatchDownload.IsFullHistoryInstalled("US", nSymbolType)
		End Get
	End Property

	'Obsolete and not used anymore
	Private Function ValidPath(ByVal sPath As String) As Boolean Implements EldeLin.INSLoadSave.ValidPath

		' Raises on every call, so the Function never reaches a return value.
		Err.Raise(-2147467263, "CLSNSData.ValidPath", "ValidPath() should not be called")
	End Function

	'Provides list of countries provided by Ds
	Private Sub GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements EldeLin.INSLoadSave.GetCountries
		Dim sCountries() As String
		Dim nNum As Short

		InitializeInternal()

		' Exactly one country is reported, matching the hard-coded "US" used by every lookup in
		' this class.
		nNum = 1
		ReDim sCountries(nNum - 1)

		sCountries(0) = "US"

		asCountries = sCountries
		nNumCountries = nNum

	End Sub

	'Provides list of user-defined lists that Ds provides
	Private Sub GetLists(ByVal nSymbolType As EldeLin.enuSymbolType, ByRef nNumLists As Integer, ByRef asLists() As String) Implements EldeLin.INSLoadSave.GetLists
		Dim sLists() As String = Nothing

		InitializeInternal()
		' The count is fixed before the ReDim so the array length always equals nNumLists; the
		' "ETFs" name is appended only when goSecurity.AuthorizedGroupTrader3 returns True. For
		' example, enuSymbolTypeNotSet with authorization yields 5 names with "ETFs" at index 4,
		' and 4 names without it. GetSymbols later strips a leading "ALL " and tests for
		' "CONTINUOUS", so "ALL Funds" reaches SymbolListToTypeEx as "Funds".
		Select Case nSymbolType
			Case EldeLin.enuSymbolType.enuSymbolTypeNotSet
				nNumLists = 4
				If goSecurity.AuthorizedGroupTrader3() Then nNumLists += 1
				ReDim sLists(nNumLists - 1)
				sLists(0) = "Stocks"
				sLists(1) = "Indexes"
				sLists(2) = "Funds"
				sLists(3) = "Industry Groups"
				If goSecurity.AuthorizedGroupTrader3() Then sLists(4) = "ETFs"
			Case EldeLin.enuSymbolType.enuSymbolTypeStock
				nNumLists = 3
				If goSecurity.AuthorizedGroupTrader3() Then nNumLists += 1
				ReDim sLists(nNumLists - 1)
				sLists(0) = "Stocks"
				sLists(1) = "Indexes"
				sLists(2) = "Industry Groups"
				If goSecurity.AuthorizedGroupTrader3() Then sLists(3) = "ETFs"
			Case EldeLin.enuSymbolType.enuSymbolTypeFund
				nNumLists = 1
				ReDim sLists(nNumLists - 1)
				sLists(0) = "ALL Funds"
			Case EldeLin.enuSymbolType.enuSymbolTypeIndex
				nNumLists = 1
				ReDim sLists(nNumLists - 1)
				sLists(0) = "All Indexes"
			Case EldeLin.enuSymbolType.enuSymbolTypeFuture
				nNumLists = 2
				ReDim sLists(nNumLists - 1)
				sLists(0) = "Contracts"
				sLists(1) = "Continuous Contracts"
			' Unsupported symbol types report zero lists.
			Case Else
				nNumLists = 0
		End Select

		' The caller's asLists is replaced only when there is something to return, so for zero
		' lists it keeps whatever array the caller passed in.
		If nNumLists > 0 Then
			asLists = sLists
		End If

	End Sub

	'Provides list of symbols for specified list
	Private Sub GetSymbols(ByVal sList As String, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As EldeLin.enuFieldType, ByRef avInfo(,) As Object) Implements EldeLin.INSLoadSave.GetSymbols
		' Interface form of the list query: it delegates to the public overload with the ETF
		' filter off and family and category IDs of 0.
		GetSymbols(sList, False, 0, 0, nNumSymbols, nNumFields, asCaption, anType, avInfo)
	End Sub

	' Provides info for specified symbol, including data location, name, last
	' bar information, etc
	Private Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tInfo As EldeLin.TypeSymbolInfo) As Boolean Implements EldeLin.INSLoadSave.GetSymbolInfo
		Dim tSymbolInfo As TypeHistoryInfo

		' sPath is ignored; the lookup always uses country "US".
		InitializeInternal()

		' DownloadFLSymbolsOnly selects the direct lookup instead of modDataGlobal; on a failed
		' lookup the function returns False and tInfo is left unchanged.
		If OSUtility.modUtilityMain.goGlobals.DownloadFLSymbolsOnly Then
			If Not GetSymbolInfoDirect("US", sSymbol, tSymbolInfo) Then Return False
		Else
			If Not modDataGlobal.GetSymbolInfo("US", sSymbol, tSymbolInfo) Then Return False
		End If

		tInfo.sName = tSymbolInfo.tSymbol.sName
		tInfo.sCountry = tSymbolInfo.tSymbol.sCountry
		tInfo.sExchange = tSymbolInfo.tSymbol.sExchange
		tInfo.nSymbolType = tSymbolInfo.tSymbol.nType

		' Sector, group and subgroup codes, and their sZ counterparts, go through the padding
		' helpers below; the M classification fields are copied unchanged.
		tInfo.sSector = SymbolInfoSector(tSymbolInfo)
		tInfo.sGroup = SymbolInfoGroup(tSymbolInfo)
		tInfo.sSubGroup = SymbolInfoSubGroup(tSymbolInfo)
		tInfo.sZSector = SymbolInfoZacksSector(tSymbolInfo)
		tInfo.sZGroup = SymbolInfoZacksGroup(tSymbolInfo)
		tInfo.sZSubGroup = SymbolInfoZacksSubGroup(tSymbolInfo)
		tInfo.sMSector = tSymbolInfo.sMSector
		tInfo.sMGroup = tSymbolInfo.sMGroup
		tInfo.sMSubGroup = tSymbolInfo.sMSubGroup

		tInfo.dStartDate = tSymbolInfo.dStartDate
		tInfo.dEndDate = tSymbolInfo.dEndDate
		tInfo.fPrevClose = tSymbolInfo.fPrevClose

		' The OHLCV fields come from the stored last bar, while the previous close and the date
		' range come from the history info itself.
		tInfo.fOpen = tSymbolInfo.tLastBar.fOpen
		tInfo.fhigh = tSymbolInfo.tLastBar.fHigh
		tInfo.fLow = tSymbolInfo.tLastBar.fLow
		tInfo.fClose = tSymbolInfo.tLastBar.fClose
		tInfo.fVOlume = tSymbolInfo.tLastBar.fVolume

		Return True

	End Function

	'To correctly address symbol into database
	Private Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType) As String Implements EldeLin.INSLoadSave.VendorSymbol
		InitializeInternal()
		' Translation of the caller's symbol to the database form is left to
		' modGeneral.VendorSymbol; LoadData relies on this same function before it builds its
		' TypeSymbol.
		VendorSymbol = modGeneral.VendorSymbol(sOTSymbol, sCountry, sOTExchange, nSymbolType)
	End Function

	'Provides path info.Actually we are not interested in this info. Specially not in smart network environment
	Private ReadOnly Property Item(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As String Implements INSLoadSave.FullPath
		Get
			' not used
			Return VendorName
		End Get
	End Property

	'Loads data from database
	Private Function LoadData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As EldeLin.enuProfileMode, ByVal nMaxNumRec As Integer, ByVal dMarketDate As Date, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef dLastSaved As Date, ByRef dNotUsed As Date) As Integer Implements EldeLin.INSLoadSave.LoadData
		' * Entry: sSymbol - symbol name
		' *        nSymbolType - symbol type (STOCK, INDEX, COMMODITY, FUND or ALL
		' *        sExchange - symbol exchange name
		' *        sCountry - symbol country
		' *        nProfileMode -
		' *        nMaxNumRec   - maximum allowed number of bars to be loaded
		' *        dMarketDate -  date to stop with including protected bars
		' *        sPath - root path name
		' *
		' * Exit:  adDate() - array of bars dates (contained in structure array tData)
		' *        afOpen() - array of open prices
		' *        afHigh() - array of high prices
		' *        afLow() - array of low prices
		' *        afClose() - array of close prices
		' *        afVolume() - array of volumes
		' *        afOpenInt() - array of open interests
		' *        LoadHistoryData = number of loaded history bars
		' *

		Dim anDate() As TypeBar
		Dim nNumRec As Integer

		' Minute data is refused with -1 before any initialization. Every other periodicity loads
		' the same daily bars, because nCompression, nProfileMode and sPath are not consulted.
		If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes Then
			Return -1
		End If

		InitializeInternal()

		' The symbol is replaced by its vendor form before TypeSymbol is built, so both load paths
		' below see the translated symbol.
		sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)

		Dim tSymbol As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)

		' Test path: goOneHistoryFile is initialized on first use, Integer.MaxValue overrides
		' nMaxNumRec, and the output arrays are filled directly. dMarketDate.Date drops any time
		' of day on both paths.
		If mbCacheTesting Then
			If Not goOneHistoryFile.Initialized Then goOneHistoryFile.Initialize(True)
			goOneHistoryFile.LoadHistory(tSymbol, dMarketDate.Date, Integer.MaxValue, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumRec)
		Else

			' A failed load returns 0 bars and leaves the output arrays as the caller passed them.
			If Not modDataGlobal.LoadHistory(tSymbol, dMarketDate.Date, nMaxNumRec, anDate, nNumRec) Then Return 0

			' Splits the TypeBar records into the parallel arrays the interface returns; only the
			' first nNumRec records are meaningful.
			ConvertBarsToArrays(anDate, nNumRec, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

			' Only under the entitlement flag, and only when goOneHistoryFile exists and reports
			' Loaded, does it get to check the freshly converted arrays against its own data. The
			' Nothing test comes first because this branch never initializes that object. nNumRec
			' is read after this call, so its value at that point is what LoadData returns.
			If gbOmniScanEntitled Then
				If Not goOneHistoryFile Is Nothing Then
					If goOneHistoryFile.Loaded Then
						goOneHistoryFile.CheckFixSymbolData(tSymbol, nNumRec, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
					End If
				End If
			End If

		End If

		LoadData = nNumRec

	End Function

	'not implemented and not needed
	Private Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As EldeLin.enuProfileMode, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsToSave As Integer, ByVal dNotUsed As Date) As Integer Implements EldeLin.INSLoadSave.SaveData
		' Raises on every call, consistent with the ReadOnly property returning True.
		Err.Raise(-2147467263, "CLSNSData.SaveData", "Can't save data")
	End Function

	Private Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal sPath As String, ByVal nProfileMode As EldeLin.enuProfileMode, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements EldeLin.INSLoadSave.DeleteSymbol
		' Deleting is refused the same way as saving.
		Err.Raise(-2147467263, "CLSNSData.DeleteSymbol", "Can't save data")
	End Sub

	''' <summary>
	''' Deliberately does nothing, since there is no locally owned data to delete.
	''' </summary>
	Private Sub DeleteAllData(ByVal nProfileMode As EldeLin.enuProfileMode) Implements EldeLin.INSLoadSave.DeleteAllData

	End Sub

	Public Sub Refresh(ByVal nSymbolType As EldeLin.enuSymbolType) Implements EldeLin.INSLoadSave.Refresh
		Dim sThisProcDesc As String = String.Empty	' used in error handling

		' **************************************************************************************************************
		'
		' * Entry:
		' * Exit: -
		' * Mode: -
		' *
		' **************************************************************************************************************

		Try

			' Refresh may be the first call on a new instance, so the globals are set up before
			' the cache is rebuilt for the given symbol type.
			InitializeInternal()

			RefreshCache(nSymbolType, True)

		Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
			EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
		End Try
	End Sub

	Private Sub GetRegularSymbols(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal nFundsGroups As modGeneral.enuFundsGroups, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As EldeLin.enuFieldType, ByRef avInfo(,) As Object)

		' FundsGroups is shared state on goDBCD that the following filtered query reads, so it
		' must be set first; it stays set afterwards. For non-fund types GetSymbols passes the
		' enum's default value.
		goDBCD.FundsGroups = nFundsGroups

		Dim anSymbols() As TypeHistoryInfo
		goDBCD.GetFilteredSymbolList("US", nSymbolType, bETFFilter, nFamilyID, nCategoryID, anSymbols, nNumSymbols)

		' With no matches, only nNumSymbols is set (to 0); the caption, type and info outputs are
		' left as the caller passed them.
		If nNumSymbols = 0 Then Exit Sub

		' Define the number of fields and size info array accordingly
		nNumFields = 9
		' Column order is fixed: index n in asCaption and anType describes column n of every
		' avInfo row filled below, so the three must be changed together.
		ReDim asCaption(nNumFields - 1)
		ReDim anType(nNumFields - 1)

		'Set symbol header strings
		asCaption(0) = "Symbol"
		anType(0) = EldeLin.enuFieldType.enuFieldTypeString

		asCaption(1) = "Name"
		anType(1) = EldeLin.enuFieldType.enuFieldTypeString

		asCaption(2) = "Start Date"
		anType(2) = EldeLin.enuFieldType.enuFieldTypeDate

		asCaption(3) = "End Date"
		anType(3) = EldeLin.enuFieldType.enuFieldTypeDate

		asCaption(4) = "Last Price"
		anType(4) = EldeLin.enuFieldType.enuFieldTypeSingle

		asCaption(5) = "Volume"
		anType(5) = EldeLin.enuFieldType.enuFieldTypeSingle

		asCaption(6) = "Beta"
		anType(6) = EldeLin.enuFieldType.enuFieldTypeSingle

		asCaption(7) = "Optionable"
		anType(7) = EldeLin.enuFieldType.enuFieldTypeBoolean

		asCaption(8) = "Inverse Symbol"
		anType(8) = EldeLin.enuFieldType.enuFieldTypeString


		' Redim the info array to the number of options and symbols found
		ReDim avInfo(nNumSymbols - 1, nNumFields - 1)

		' Assign the avInfo() array with the symbols
		For i As Integer = 0 To nNumSymbols - 1
			' Called before any field is read, so each row reflects whatever the cache fills into
			' this entry.
			GetCachedInfo(anSymbols(i))
			' The display symbol is converted through SymbolPrimateToDalriza rather than taken raw
			' from the database record.
			avInfo(i, 0) = SymbolPrimateToDalriza(anSymbols(i).tSymbol.sSymbol, anSymbols(i).tSymbol.nType)
			avInfo(i, 1) = anSymbols(i).tSymbol.sName
			avInfo(i, 2) = anSymbols(i).dStartDate
			avInfo(i, 3) = anSymbols(i).dEndDate
			avInfo(i, 4) = anSymbols(i).tLastBar.fClose
			avInfo(i, 5) = anSymbols(i).tLastBar.fVolume
			avInfo(i, 6) = anSymbols(i).fBeta
			avInfo(i, 7) = anSymbols(i).tSymbol.bOptionable
			avInfo(i, 8) = anSymbols(i).sInverseSymbol
		Next i
	End Sub

	''' <summary>
	''' Same as GetSymbols but with the ETF filter on and the caller's family and category IDs
	''' passed through to the filtered query.
	''' </summary>
	Public Sub GetETFSymbolList(ByVal sList As String, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As EldeLin.enuFieldType, ByRef avInfo(,) As Object)
		Dim sThisProcDesc As String = String.Empty	'used in error handling

		'**************************************************************************************************************
		'*
		'* Entry:
		'* Exit: -
		'* Mode: -
		'*
		'* Purpose:
		'*
		'**************************************************************************************************************

		Try

			' Errors accepted by the filter are logged, not raised, so on failure the outputs may
			' be partly filled.
			GetSymbols(sList, True, nFamilyID, nCategoryID, nNumSymbols, nNumFields, asCaption, anType, avInfo)

		Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
			EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
		End Try


	End Sub

	''' <summary>
	''' Reads all futures rows into a growable buffer, then copies into avInfo only the rows
	''' matching the requested kind: continuous ("CC" exchange) or regular contracts.
	''' </summary>
	Private Sub GetFutureSymbols(ByVal sCountry As String, ByVal bContinuousContracts As Boolean, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As EldeLin.enuFieldType, ByRef avInfo(,) As Object)
		Dim i As Integer, j As Integer, k As Integer
		Dim sContractFuture As String, sNextContractFuture As String
		Dim abIsMajor() As Boolean
		Dim abIsCurrent() As Boolean
		Dim oDBCD As CClientDatabase
		Dim sSQL As String
		Dim oDR As System.Data.Common.DbDataReader
		Dim nSymbolFiled As Integer, nNameFieldOrdinal As Integer, nStartDateFieldOrdinal As Integer, nEndDateFieldOrdinal As Integer, nMajorCommodityFieldOrdinal As Integer, nExchangeFieldOrdinal As Integer
		Dim anSymbols() As TypeHistoryInfo
		Dim bCurrent As Boolean
		Dim dMostRecentEOD As Date

		' Clear the number of future symbols
		nNumSymbols = 0

		' Get the futures symbols database
		oDBCD = goDBCD.GetSymbolsDatabase(sCountry, EldeLin.enuSymbolType.enuSymbolTypeFuture)

		' Without a futures database, nNumSymbols stays 0 and the other outputs are left as the
		' caller passed them.
		If oDBCD Is Nothing Then
			Exit Sub
		End If

		' Define the SQL string for retrieving the list of future symbols
		sSQL = "SELECT " & _
				"[Symbols].[Symbol] As [Symbol], " & _
				"[Symbols].[Name] As [Name], " & _
				"[Symbols].[Exchange] As [Exchange]," & _
				"[Symbols].[StartDate] As [StartDate], " & _
				"[Symbols].[EndDate] As [EndDate], " & _
				"[Symbols].[Commodity] As Commodity, " & _
				"[Commodities].[Commodity] As [MajorCommodity]" & _
				"FROM [Symbols] LEFT JOIN [Commodities] ON " & _
				"[Symbols].[Commodity] = [Commodities].[Commodity] " & _
				"WHERE [Symbols].[Commodity] IS NOT NULL " & _
				"ORDER BY [Symbols].[Commodity] ASC, [Symbols].[Symbol] ASC"

		' Retrieve the list of future symbols for the specified symbol
		oDR = oDBCD.GetDataReaderEx(sSQL)

		' The query keeps only rows that have a commodity. It left-joins Commodities so
		' MajorCommodity is NULL when there is no match, and orders by commodity then symbol so
		' contracts of one commodity sit next to each other. The Finally closes the reader even if
		' a field read throws.
		Try

			' Get the ordinals for the fields
			nSymbolFiled = oDR.GetOrdinal("Symbol")
			nExchangeFieldOrdinal = oDR.GetOrdinal("Exchange")
			nNameFieldOrdinal = oDR.GetOrdinal("Name")
			nStartDateFieldOrdinal = oDR.GetOrdinal("StartDate")
			nEndDateFieldOrdinal = oDR.GetOrdinal("EndDate")
			nMajorCommodityFieldOrdinal = oDR.GetOrdinal("MajorCommodity")

			' Both buffers start empty (Length 0). The first row passes the test 0 >= -1 and grows
			' them to 1001 slots; at j = 1000 they grow to 2001. This leaves at least one spare
			' slot, so j, not Length, is the real row count.
			ReDim anSymbols(-1)
			ReDim abIsMajor(-1)

			' Assign the avInfo() array with the symbols
			Do While oDR.Read

				' Redim the info array to the number of options and symbols found
				If j >= (anSymbols.Length - 1) Then
					ReDim Preserve anSymbols(j + 1000), abIsMajor(j + 1000)
				End If

				anSymbols(j).tSymbol = New TypeSymbol(oDR.GetString(nSymbolFiled), sCountry, oDR.GetString(nExchangeFieldOrdinal), EldeLin.enuSymbolType.enuSymbolTypeFuture)
				anSymbols(j).tSymbol.sName = oDR.GetString(nNameFieldOrdinal)
				anSymbols(j).dStartDate = oDR.GetDateTime(nStartDateFieldOrdinal)
				anSymbols(j).dEndDate = oDR.GetDateTime(nEndDateFieldOrdinal)
				' Major is True exactly when the left join found a matching Commodities row.
				abIsMajor(j) = Not oDR.IsDBNull(nMajorCommodityFieldOrdinal)

				j += 1

			Loop

		Finally
			' Close the data reader
			oDR.Close()
		End Try

		' If some future symbols were found then definet the info for them
		If j <> 0 Then

			' Define the number of fields and size info array accordingly
			nNumFields = 6
			ReDim asCaption(nNumFields - 1)
			ReDim anType(nNumFields - 1)

			'Set get header strings
			asCaption(0) = "Symbol"
			anType(0) = EldeLin.enuFieldType.enuFieldTypeString

			asCaption(1) = "Name"
			anType(1) = EldeLin.enuFieldType.enuFieldTypeString

			asCaption(2) = "Start Date"
			anType(2) = EldeLin.enuFieldType.enuFieldTypeDate

			asCaption(3) = "End Date"
			anType(3) = EldeLin.enuFieldType.enuFieldTypeDate

			asCaption(4) = "Major"
			anType(4) = EldeLin.enuFieldType.enuFieldTypeBoolean

			asCaption(5) = "Current"
			anType(5) = EldeLin.enuFieldType.enuFieldTypeBoolean

			' Sized for all j rows, but only the first nNumSymbols rows are filled; rows past that
			' stay Nothing, so readers must bound by nNumSymbols.
			ReDim avInfo(j - 1, nNumFields - 1)
			ReDim abIsCurrent(j - 1)

			' Only the date part is kept, so the Current test below compares whole days.
			dMostRecentEOD = oDBCD.LastCompleteDate.Date

			' Assign the avInfo() array with the symbols
			For k = 0 To j - 1

				' determine if the item should be displayed
				If bContinuousContracts Then
					bCurrent = anSymbols(k).tSymbol.sExchange.ToUpper() = "CC"
				Else
					bCurrent = anSymbols(k).tSymbol.sExchange.ToUpper() <> "CC"
				End If

				If bCurrent Then

					' Load the headers
					avInfo(nNumSymbols, 0) = SymbolPrimateToDalriza(anSymbols(k).tSymbol.sSymbol, anSymbols(k).tSymbol.nType)
					avInfo(nNumSymbols, 1) = anSymbols(k).tSymbol.sName

					' get the latest info from the cache
					GetCachedInfo(anSymbols(k))

					' Need to fix the start date and end date if needed
					If bContinuousContracts And k < (j - 1) Then
						anSymbols(k).dStartDate = Date.MaxValue
						anSymbols(k).dEndDate = Date.MinValue
						ParseFutureContract(anSymbols(k).tSymbol.sSymbol, sContractFuture, Nothing, Nothing)

						' bCurrent is reused here as a "found a following row with the same root"
						' flag; the outer If has already been decided, so this does not affect
						' selection.
						bCurrent = False

						For i = k + 1 To (j - 1)

							' get the latest info from the cache
							GetCachedInfo(anSymbols(i))

							ParseFutureContract(anSymbols(i).tSymbol.sSymbol, sNextContractFuture, Nothing, Nothing)

							If String.Compare(sContractFuture, sNextContractFuture, True) <> 0 Then Exit For

							' Get the min date
							If anSymbols(i).dStartDate < anSymbols(k).dStartDate Then
								anSymbols(k).dStartDate = anSymbols(i).dStartDate
							End If

							' Get the max date
							If anSymbols(i).dEndDate > anSymbols(k).dEndDate Then
								anSymbols(k).dEndDate = anSymbols(i).dEndDate
							End If

							bCurrent = True

						Next i

						' When no following row shared the root, both dates get the fixed
						' placeholder. The last fetched row skips this whole block and keeps its
						' own database dates.
						If Not bCurrent Then
							anSymbols(k).dStartDate = #1/1/1900#
							anSymbols(k).dEndDate = #1/1/1900#
						End If

					End If

					avInfo(nNumSymbols, 2) = anSymbols(k).dStartDate
					avInfo(nNumSymbols, 3) = anSymbols(k).dEndDate
					avInfo(nNumSymbols, 4) = abIsMajor(k)
					' Current is True when the end day is on or after the database's last complete
					' day: an end equal to that day counts, one day earlier does not.
					avInfo(nNumSymbols, 5) = anSymbols(k).dEndDate.Date.CompareTo(dMostRecentEOD) >= 0

					' Increment the number of Ds
					nNumSymbols = nNumSymbols + 1
				End If

			Next k
		End If

	End Sub

	''' <summary>
	''' Holds three SortedList instances created with the object; each property returns the same
	''' instance every time, so callers add to and read from these lists directly.
	''' </summary>
	Private Class CCachedData

		' list of quote files
		Private moListQuoteFiles As New Collections.SortedList

		' list of correction files
		Private moListCorrectionFiles As New Collections.SortedList

		' list of split files
		Private moListSplitFiles As New Collections.SortedList

		Public ReadOnly Property QuoteFiles() As Collections.SortedList
			Get
				Return moListQuoteFiles
			End Get
		End Property

		Public ReadOnly Property CorrectionFiles() As Collections.SortedList
			Get
				Return moListCorrectionFiles
			End Get
		End Property

		Public ReadOnly Property SplitFiles() As Collections.SortedList
			Get
				Return moListSplitFiles
			End Get
		End Property

	End Class

	''' <summary>
	''' The throw is caught inside the same Try, so when the filter accepts it the error is logged
	''' and the function returns Nothing (the String default); when it does not, the exception
	''' reaches the caller.
	''' </summary>
	Public Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType) As String Implements EldeLin.INSLoadSave.FindPathForSymbol
		Dim sThisProcDesc As String = String.Empty	'used in error handling

		' **************************************************************************
		'
		' Entry:
		'
		' Exit:
		'
		' **************************************************************************

		Try

			Throw New NotImplementedException

		Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
			EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
		End Try


	End Function

	''' <summary>
	''' One-time lazy setup shared by the data entry points; the early exit makes repeated calls
	''' cheap.
	''' </summary>
	Private Sub InitializeInternal()

		If mbInitialized Then Exit Sub

		' assumes that it is a defaulted installation
		InitializeGlobals(True, False, False)

		' Any nonzero "CacheTesting" value in the "Internal" section enables the test load path; a
		' missing key reads as 0.
		mbCacheTesting = LoadIntFromIni(gsDalrizaINI, "Internal", "CacheTesting", 0) <> 0

		' The flag is set last, so if the global setup or the INI read throws, the next call
		' retries the whole setup.
		mbInitialized = True

	End Sub

	''' <summary>
	''' Compares each bar only with the one before it, by calendar day, so duplicates are found only
	''' when they are adjacent. Three bars on one day produce two log lines (1 against 0 and 2
	''' against 1). An nNumBars of 0 or 1 runs no iterations, and each array must hold at least
	''' nNumBars entries.
	''' </summary>
	Private Function CheckDataIntegrity(ByVal tSymbol As TypeSymbol, ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal nNumBars As Integer) As Boolean
		'*************************************************************************************
		'*
		'* Entry: tSymbol - symbol being manipuating
		'*        adDate() - array of history dates
		'*        afOpen() - array of open prices
		'*        afHigh() - array of high prices
		'*        afLow() - array of low prices
		'*        afClose() - array of close prices
		'*        afVolume() - arrau of volumes
		'*        aOpenInt() - array of open interests
		'*
		'* Exit: True: check passed
		'*
		'* Mode: -
		'*
		'* Purpose: Checking history data for bar duplicates
		'*          Writing duplicate bar info into log-file
		'*
		'*************************************************************************************
		'

		For i As Integer = 1 To nNumBars - 1
			If adDate(i).Date = adDate(i - 1).Date Then
				' Placeholders 0 to 5 are the earlier bar, 6 to 11 the later bar, and 12 the
				' symbol, which matches the argument order.
				EldeLin.modOTError.Log("{12} - Found duplicate bar: {0},{1},{2},{3},{4},{5} = {6},{7},{8},{9},{10},{11}", adDate(i - 1), afOpen(i - 1), afHigh(i - 1), afLow(i - 1), afClose(i - 1), afVolume(i - 1), adDate(i), afOpen(i), afHigh(i), afLow(i), afClose(i), afVolume(i), tSymbol.sSymbol)
			End If
		Next i
	End Function

	Public Sub GetSymbols(ByVal sList As String, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef nNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As EldeLin.enuFieldType, ByRef avInfo(,) As Object)
		Dim sThisProcDesc As String = String.Empty	'used in error handling
		Dim nSymbolType As EldeLin.enuSymbolType
		Dim nFundsGroups As modGeneral.enuFundsGroups

		' **************************************************************************
		'
		' Entry:
		'
		' Exit:
		'
		' **************************************************************************

		Try

			InitializeInternal()

			' Reset before anything else so that unsupported types and filtered exceptions report
			' zero symbols.
			nNumSymbols = 0
			' The "ALL " prefix is removed case-insensitively, and only when something follows it:
			' "All Indexes" becomes "Indexes", while a bare "ALL " is left as is.
			If Len(sList) > 4 AndAlso Left(sList, 4).ToUpper() = "ALL " Then sList = sList.Substring(4)

			'get the type from the list
			nSymbolType = SymbolListToTypeEx(sList)
			Select Case nSymbolType

				' Forex base lists are ignored, leaving nNumSymbols at 0 and the other outputs
				' untouched.
				Case EldeLin.enuSymbolType.enuSymbolTypeForexBase
					' not supported

				Case EldeLin.enuSymbolType.enuSymbolTypeFuture

					' The continuous flag comes from the list name: "Continuous Contracts" selects
					' "CC" rows and "Contracts" selects the rest.
					GetFutureSymbols("US", sList.ToUpper.StartsWith("CONTINUOUS"), nNumSymbols, nNumFields, asCaption, anType, avInfo)

				Case Else
					'just return the list of all symbols and all info
					If nSymbolType = EldeLin.enuSymbolType.enuSymbolTypeFund Then
						' IndexOf must be greater than 0, so the range text has to appear after
						' the start of the name: "Funds A-L" selects AL, while a name beginning
						' with "A-L" falls through to All.
						If sList.IndexOf("A-L", StringComparison.CurrentCultureIgnoreCase) > 0 Then
							nFundsGroups = modGeneral.enuFundsGroups.AL
						ElseIf sList.IndexOf("M-Z", StringComparison.CurrentCultureIgnoreCase) > 0 Then
							nFundsGroups = modGeneral.enuFundsGroups.MZ
						Else
							nFundsGroups = modGeneral.enuFundsGroups.All
						End If
					End If

					GetRegularSymbols("US", nSymbolType, nFundsGroups, bETFFilter, nFamilyID, nCategoryID, nNumSymbols, nNumFields, asCaption, anType, avInfo)

			End Select

		Catch oExcept As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sThisProcDesc)
			EldeLin.modOTError.LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sThisProcDesc, False)
		End Try


	End Sub

	''' <summary>
	''' Pads a short "ZG" code (prefix matched case-insensitively) to five characters: "ZG7" becomes
	''' "ZG007" and "ZG12" becomes "ZG012". The rebuilt prefix is always upper case, so "zg7" also
	''' becomes "ZG007". Five-character codes, other lengths and codes without the prefix are
	''' returned unchanged.
	''' </summary>
	Private Function SymbolInfoSector(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sSector, 2)) = "ZG" Then
			If Len(tSymbolInfo.sSector) = 4 Then
				SymbolInfoSector = "ZG0" & Right(tSymbolInfo.sSector, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sSector) = 3 Then
				SymbolInfoSector = "ZG00" & Right(tSymbolInfo.sSector, 1)
				Exit Function
			End If
		End If

		SymbolInfoSector = tSymbolInfo.sSector

	End Function

	''' <summary>
	''' Builds a full group code by appending the group's trailing digits, padded to three, to the
	''' normalized sector. For example, sector "ZG3" with group "ZG12" gives "ZG003" &amp; "012" =
	''' "ZG003012". If the sector is not a "ZG" code, its raw value is used as the prefix.
	''' </summary>
	Private Function SymbolInfoGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sGroup, 2)) = "ZG" Then
			If Len(tSymbolInfo.sGroup) = 5 Then
				SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & Right(tSymbolInfo.sGroup, 3)
				Exit Function
			ElseIf Len(tSymbolInfo.sGroup) = 4 Then
				SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & "0" & Right(tSymbolInfo.sGroup, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sGroup) = 3 Then
				SymbolInfoGroup = SymbolInfoSector(tSymbolInfo) & "00" & Right(tSymbolInfo.sGroup, 1)
				Exit Function
			End If
		End If

		SymbolInfoGroup = tSymbolInfo.sGroup

	End Function

	''' <summary>
	''' Same scheme one level down, appended to the normalized group: subgroup "ZG5" under the
	''' example above gives "ZG003012005". Any other length returns the raw subgroup.
	''' </summary>
	Private Function SymbolInfoSubGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sSubGroup, 2)) = "ZG" Then
			If Len(tSymbolInfo.sSubGroup) = 5 Then
				SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & Right(tSymbolInfo.sSubGroup, 3)
				Exit Function
			ElseIf Len(tSymbolInfo.sSubGroup) = 4 Then
				SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & "0" & Right(tSymbolInfo.sSubGroup, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sSubGroup) = 3 Then
				SymbolInfoSubGroup = SymbolInfoGroup(tSymbolInfo) & "00" & Right(tSymbolInfo.sSubGroup, 1)
				Exit Function
			End If
		End If

		SymbolInfoSubGroup = tSymbolInfo.sSubGroup

	End Function

	''' <summary>
	''' Same padding as SymbolInfoSector, applied to the sZSector field.
	''' </summary>
	Private Function SymbolInfoZacksSector(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sZSector, 2)) = "ZG" Then
			If Len(tSymbolInfo.sZSector) = 4 Then
				SymbolInfoZacksSector = "ZG0" & Right(tSymbolInfo.sZSector, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sZSector) = 3 Then
				SymbolInfoZacksSector = "ZG00" & Right(tSymbolInfo.sZSector, 1)
				Exit Function
			End If
		End If

		SymbolInfoZacksSector = tSymbolInfo.sZSector

	End Function

	''' <summary>
	''' Same composition as SymbolInfoGroup, but built on the normalized sZSector and the sZGroup
	''' digits.
	''' </summary>
	Private Function SymbolInfoZacksGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sZGroup, 2)) = "ZG" Then
			If Len(tSymbolInfo.sZGroup) = 5 Then
				SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & Right(tSymbolInfo.sZGroup, 3)
				Exit Function
			ElseIf Len(tSymbolInfo.sZGroup) = 4 Then
				SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & "0" & Right(tSymbolInfo.sZGroup, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sZGroup) = 3 Then
				SymbolInfoZacksGroup = SymbolInfoZacksSector(tSymbolInfo) & "00" & Right(tSymbolInfo.sZGroup, 1)
				Exit Function
			End If
		End If

		SymbolInfoZacksGroup = tSymbolInfo.sZGroup

	End Function

	''' <summary>
	''' Same composition as SymbolInfoSubGroup, appended to the normalized sZGroup result.
	''' </summary>
	Private Function SymbolInfoZacksSubGroup(ByVal tSymbolInfo As TypeHistoryInfo) As String

		If UCase(Left(tSymbolInfo.sZSubGroup, 2)) = "ZG" Then
			If Len(tSymbolInfo.sZSubGroup) = 5 Then
				SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & Right(tSymbolInfo.sZSubGroup, 3)
				Exit Function
			ElseIf Len(tSymbolInfo.sZSubGroup) = 4 Then
				SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & "0" & Right(tSymbolInfo.sZSubGroup, 2)
				Exit Function
			ElseIf Len(tSymbolInfo.sZSubGroup) = 3 Then
				SymbolInfoZacksSubGroup = SymbolInfoZacksGroup(tSymbolInfo) & "00" & Right(tSymbolInfo.sZSubGroup, 1)
				Exit Function
			End If
		End If

		SymbolInfoZacksSubGroup = tSymbolInfo.sZSubGroup

	End Function

End Class
