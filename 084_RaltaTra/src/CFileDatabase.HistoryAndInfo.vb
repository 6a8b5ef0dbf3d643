' Reads, writes, merges and deletes per-symbol binary history files, and routes symbol metadata
' queries to a client database chosen by GetSymbolsDatabase from country and symbol type. A
' history file is a header followed by fixed-size bars whose byte size comes from TypeBar.Size for
' the header's price type, so readers and appenders find a bar by computing its byte offset. File
' access goes through OpenFile and CloseFile with the shared mbFileLocking flag and LOCK_TIMEOUT.
' Bulk edits load the whole history, merge or remove bars in memory and rewrite the file through
' SaveHistory, which then pushes fresh history info to the symbols database. Symbol lists come
' either from those databases or from scanning the History folder tree for .his files.
Imports System.IO
Imports EldeLin
Imports OSUtility
Imports OSEditor.modEditor
Imports ICSharpCode.SharpZipLib
Imports modUtils = OSUtility.modAppUtils


Partial Public Class CFileDatabase
	Inherits COmniDatabase

#Region "Members"

	' Options

#End Region

#Region "History"
	''' <summary>
	''' Returns up to nNumBarsToLoad bars ending with the bar GetBarPosition finds for dEndDate,
	''' then applies split and dividend adjustments when enabled. Example with 20-byte bars and a
	''' 64-byte header: a bar found at offset 244 gives an end of 264, so 5 bars start at 164, while
	''' 50 bars would start below the header and are clamped to 64, giving (264 - 64) / 20 = 10
	''' bars.
	''' </summary>
	Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, _
	 ByVal nNumBarsToLoad As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) _
	 As Boolean
		Dim fsHist As FileStream, msHist As MemoryStream
		Dim brFileBin As BinaryReader = Nothing
		Dim brMemoryBin As BinaryReader = Nothing
		Dim tHeader As TypeHistHeader
		Dim nEndPos As Long
		Dim sHistoryFName As String
		Dim nStartPos As Long
		Dim nFileSection As Integer

		' Outputs are reset first so every False return leaves an empty array and a zero count.
		nNumBars = 0
		atBars = New TypeBar() {}

		If nNumBarsToLoad <= 0 Then
			Return False
		End If

		If Not HistoryExists(tSymbol) Then
			Return False
		End If

		sHistoryFName = GetHistoryFileName(tSymbol)

		fsHist = OpenFile(sHistoryFName, System.IO.FileMode.Open,
		 IO.FileAccess.Read, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
		Try
			brFileBin = New BinaryReader(fsHist, System.Text.Encoding.ASCII)
			If Not GetBarPosition(sHistoryFName, brFileBin, dEndDate, tHeader, nEndPos) Then
				CloseFile(fsHist, mbFileLocking)
				brFileBin.Close()
				Return False
			End If
			' Position the pointer on the bar after Date
			nEndPos += TypeBar.Size(tHeader.nPriceType)

			' Requests of Integer.MaxValue \ 2 or more mean "from the first bar", so the bar-count
			' product below is never formed for them.
			If nNumBarsToLoad >= Integer.MaxValue \ 2 Then
				nStartPos = -1
			Else
				nStartPos = nEndPos - nNumBarsToLoad * TypeBar.Size(tHeader.nPriceType)
			End If

			' A start inside or before the header is clamped to the first bar, and the count
			' becomes the whole bars between there and the end position.
			If nStartPos < tHeader.nSize Then
				nStartPos = tHeader.nSize
				nFileSection = (nEndPos - nStartPos) / TypeBar.Size(tHeader.nPriceType)
			Else
				nFileSection = nNumBarsToLoad
			End If

			' Position the pointer to the begining pf the bars to load
			brFileBin.BaseStream.Seek(nStartPos, SeekOrigin.Begin)

			' VB array bounds are upper bounds, so the buffer holds one byte more than the count
			' read into it.
			Dim abyData(nFileSection * TypeBar.Size(tHeader.nPriceType)) As Byte
			' The whole block is read in one call and decoded from memory by the BinaryReader
			' overload of LoadHistory.
			Call brFileBin.BaseStream.Read(abyData, 0,
			 nFileSection * TypeBar.Size(tHeader.nPriceType))
			msHist = New MemoryStream(abyData)
			brMemoryBin = New BinaryReader(msHist)
			LoadHistory(brMemoryBin, nFileSection, tHeader.nPriceType,
			 atBars, nNumBars)
			CloseFile(fsHist, mbFileLocking)
			brFileBin.Close()
			brMemoryBin.Close()
		Catch oException As Exception
			' On failure the file and both readers are closed before HandleDecodingException
			' reports it; execution then continues and nNumBars decides the result.
			CloseFile(fsHist, mbFileLocking)
			If Not brFileBin Is Nothing Then
				brFileBin.Close()
			End If
			If Not brMemoryBin Is Nothing Then
				brMemoryBin.Close()
			End If

			HandleDecodingException("LoadHistory", oException, tSymbol.sCountry,
			 tSymbol.nType, sHistoryFName, enuFileType.enuHistory)
		End Try

		' Adjustments run only on a successful load, after decoding, so they act on the bars as
		' stored.
		If nNumBars <= 0 Then
			Return False
		End If

		If mbSplitsAdjustment Then
			ApplySplits(tSymbol, atBars, nNumBars)
		End If

		If mbDividendAdjustment Then
			ApplyDividends(tSymbol, atBars, nNumBars)
		End If

		Return True
	End Function

	''' <summary>
	''' A zero-bar call returns before the file name is built, so an empty save never truncates an
	''' existing file.
	''' </summary>
	Public Sub SaveHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, _
	 ByVal nNumBars As Integer, ByVal bAppend As Boolean)
		Dim sHistFile As String

		If nNumBars = 0 Then
			Exit Sub
		End If

		sHistFile = GetHistoryFileName(tSymbol)

		SaveHistory(tSymbol, sHistFile, atBars, nNumBars, bAppend)
	End Sub

	''' <summary>
	''' Non-append mode opens with FileMode.Create, which truncates the file; append mode opens
	''' read-write and keeps existing content.
	''' </summary>
	Public Sub SaveHistory(ByVal tSymbol As TypeSymbol, ByVal sHistFile As String,
	 ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bAppend As Boolean)
		Dim fsHist As FileStream
		Dim sDir As String
		Dim tHistoryInfo As TypeHistoryInfo
		Dim oSymbolsDB As CClientDatabase

		If nNumBars = 0 Then
			Exit Sub
		End If

		' The symbol's folder must exist before OpenFile can create the file in it.
		sDir = GetHistoryPath(tSymbol)
		If Not DirectoryExists(sDir) Then
			MkDir(sDir)
		End If

		If bAppend Then
			fsHist = OpenFile(sHistFile, FileMode.OpenOrCreate,
			 FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
		Else
			fsHist = OpenFile(sHistFile, FileMode.Create, FileAccess.Write,
			 FileShare.None, mbFileLocking, LOCK_TIMEOUT)
		End If
		Try
			' This overload writes the bars and fills tHistoryInfo, which is pushed to the symbols
			' database only when that database already holds the symbol.
			SaveHistory(fsHist, tSymbol, sHistFile, atBars, nNumBars, tHistoryInfo)
			' Update the infos and all clients
			oSymbolsDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
			If Not oSymbolsDB Is Nothing Then
				If oSymbolsDB.Contains(tSymbol.sSymbol) Then
					oSymbolsDB.SetHistoryInfo(tSymbol.sSymbol, tHistoryInfo, False)
				End If
			End If
		Finally
			' The Finally releases the file and its lock even if writing or the info update
			' throws.
			CloseFile(fsHist, mbFileLocking)
		End Try
	End Sub

	''' <summary>
	''' Writes one bar either over the position GetLastBarPosition reports, or at the end of the
	''' file; a bar older than the file's earliest date is instead merged through UpdateHistory,
	''' which rewrites the file.
	''' </summary>
	Public Sub AppendBar(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar)
		Dim sHistFile As String, sDir As String
		Dim fsHist As FileStream
		Dim bwFileBin As BinaryWriter = Nothing
		Dim tHeader As TypeHistHeader, dMinLetestDate As Date
		Dim nEndPos As Long
		Dim atBars(0) As TypeBar

		sDir = GetHistoryPath(tSymbol)

		If Not DirectoryExists(sDir) Then
			MkDir(sDir)
		End If

		sHistFile = GetHistoryFileName(tSymbol)

		If GetLastBarPosition(tSymbol, tBar.dDate, tHeader, dMinLetestDate, nEndPos) Then
			fsHist = OpenFile(sHistFile, FileMode.Open, IO.FileAccess.Write,
			 FileShare.None, mbFileLocking, LOCK_TIMEOUT)
		Else
			' The bar needs to be inserted in the begining of the file
			If dMinLetestDate <> #1/1/1900# AndAlso tBar.dDate < dMinLetestDate Then
				atBars(0) = tBar
				UpdateHistory(tSymbol, atBars, 1, False)
				Exit Sub
			Else
				fsHist = OpenFile(sHistFile, FileMode.Append, FileAccess.Write,
				 FileShare.None, mbFileLocking, LOCK_TIMEOUT)
			End If
		End If
		Try
			bwFileBin = New BinaryWriter(fsHist, System.Text.Encoding.ASCII)
			' A new, empty file gets a header first, and its price type sets the bar encoding;
			' otherwise the header from GetLastBarPosition is used.
			If fsHist.Length = 0 Then
				tHeader.nVersion = HIST_FILE_VERSION
				tHeader.nPriceType = SymbolTypeToPriceType(tSymbol.nType)
				tHeader.tSymbol = tSymbol
				tHeader.ToBinary(bwFileBin)
			Else
				' An end position of 0 leaves the stream where OpenFile put it, which for the
				' Append mode is the end of the file.
				If nEndPos > 0 Then
					bwFileBin.BaseStream.Seek(nEndPos, SeekOrigin.Begin)
				End If
			End If
			tBar.ToBinary(bwFileBin, tHeader.nPriceType)
		Finally
			CloseFile(fsHist, mbFileLocking)
			fsHist = Nothing

			If Not bwFileBin Is Nothing Then
				bwFileBin.Close()
				bwFileBin = Nothing
			End If
		End Try

	End Sub

	''' <summary>
	''' Writes nNumBars bars in array order, starting at the position GetBarPosition finds for the
	''' first bar's date, so later bars overwrite or extend the file from there. atBars must hold at
	''' least one element, and a first bar older than the file's earliest date sends the whole batch
	''' to UpdateHistory.
	''' </summary>
	Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, _
	 ByVal nNumBars As Integer)
		Dim sHistFile As String, sDir As String
		Dim fsHist As FileStream = Nothing
		Dim bwFileBin As BinaryWriter = Nothing
		Dim tHeader As TypeHistHeader
		Dim nEndPos As Long, i As Integer
		Dim dMinLetestDate As Date
		Dim bInsert As Boolean

		sDir = GetHistoryPath(tSymbol)

		If Not DirectoryExists(sDir) Then
			MkDir(sDir)
		End If

		sHistFile = GetHistoryFileName(tSymbol)

		' This GetBarPosition overload takes the symbol and also reports the earliest stored date,
		' unlike the reader-based one used by LoadHistory.
		If GetBarPosition(tSymbol, atBars(0).dDate, tHeader, dMinLetestDate, nEndPos) Then
			If atBars(0).dDate < dMinLetestDate Then
				bInsert = True
			Else
				fsHist = OpenFile(sHistFile, FileMode.Open, IO.FileAccess.Write,
				 FileShare.None, mbFileLocking, LOCK_TIMEOUT)
			End If
		Else
			If dMinLetestDate <> #1/1/1900# AndAlso atBars(0).dDate < dMinLetestDate Then
				bInsert = True
			Else
				fsHist = OpenFile(sHistFile, FileMode.Append, FileAccess.Write,
				 FileShare.None, mbFileLocking, LOCK_TIMEOUT)
			End If
		End If
		' On the insert path no file was opened, which is why the Finally below checks fsHist for
		' Nothing.
		If bInsert Then
			UpdateHistory(tSymbol, atBars, nNumBars, False)
			Exit Sub
		End If
		Try
			bwFileBin = New BinaryWriter(fsHist, System.Text.Encoding.ASCII)
			If fsHist.Length = 0 Then
				tHeader.nVersion = HIST_FILE_VERSION
				tHeader.nPriceType = SymbolTypeToPriceType(tSymbol.nType)
				tHeader.tSymbol = tSymbol
				tHeader.ToBinary(bwFileBin)
			Else
				If nEndPos > 0 Then
					bwFileBin.BaseStream.Seek(nEndPos, SeekOrigin.Begin)
				End If
			End If

			For i = 0 To nNumBars - 1
				atBars(i).ToBinary(bwFileBin, tHeader.nPriceType)
			Next
		Finally
			If Not fsHist Is Nothing Then
				CloseFile(fsHist, mbFileLocking)
				fsHist = Nothing
			End If

			If Not bwFileBin Is Nothing Then
				bwFileBin.Close()
				bwFileBin = Nothing
			End If
		End Try
	End Sub

	''' <summary>
	''' Wraps a single bar in a one-element array for the batch overload.
	''' </summary>
	Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar)
		Dim atBars() As TypeBar

		ReDim atBars(0)
		atBars(0) = tBar

		AppendHistory(tSymbol, atBars, 1)
	End Sub

	''' <summary>
	''' Merges bars into the stored history by date and rewrites the file only when something
	''' changed; returns whether it did. With no stored history the given bars are saved as they
	''' are. With bAppendOnly, stored bars dated before the first new bar are dropped first.
	''' Array.BinarySearch with a Date relies on TypeBar comparing itself to a date, and on both
	''' arrays being in date order.
	''' </summary>
	Public Function UpdateHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar,
	 ByVal nNumBars As Integer, ByVal bAppendOnly As Boolean) As Boolean
		Dim atDBBars() As TypeBar, nNumDBBars As Integer, nIndex As Integer, i As Integer
		Dim bInsert As Boolean
		Dim bChanged As Boolean
		Dim sDir As String

		If nNumBars = 0 Then
			Return False
		End If

		sDir = GetHistoryPath(tSymbol)
		If Not DirectoryExists(sDir) Then
			MkDir(sDir)
		End If
		If Not LoadHistory(tSymbol, atDBBars, nNumDBBars) Then
			SaveHistory(tSymbol, atBars, nNumBars, False)
			bChanged = True
		Else
			If bAppendOnly Then
				' A negative search result is the bitwise complement of the insertion point; Not
				' turns it back into that index.
				nIndex = Array.BinarySearch(atDBBars, atBars(0).dDate)
				If nIndex < 0 Then
					nIndex = Not (nIndex)
				End If
				If nIndex > 0 Then
					' Example: with stored dates at indexes 0 to 4 and the first new bar matching
					' index 2, bars 2 to 4 move to 0 to 2 and the count drops from 5 to 3.
					Array.Copy(atDBBars, nIndex, atDBBars, 0, nNumDBBars - nIndex)
					nNumDBBars -= nIndex
					ReDim Preserve atDBBars(nNumDBBars - 1)
					bChanged = True
				End If
			End If

			For i = 0 To nNumBars - 1
				' Example: stored dates 1, 2, 3, 5 and a new bar dated 4 give a search result of
				' -4, so index 3; the array grows to 5, the bar dated 5 shifts to index 4 and
				' index 3 takes the new bar.
				nIndex = Array.BinarySearch(atDBBars, atBars(i).dDate)
				If nIndex < 0 Then
					nIndex = Not (nIndex)
					If nIndex < 0 Then nIndex = 0

					' The array grows by exactly one, so its length always equals nNumDBBars and
					' later searches see every bar.
					ReDim Preserve atDBBars(nNumDBBars)
					Array.Copy(atDBBars, nIndex, atDBBars, nIndex + 1, nNumDBBars - nIndex)
					nNumDBBars += 1
					bInsert = True
				Else
					bInsert = False
				End If

				' CompareTo is converted to Boolean, so any non-zero result counts as a difference
				' and the stored bar is replaced; identical bars leave bChanged untouched.
				If bInsert OrElse atDBBars(nIndex).CompareTo(atBars(i)) Then
					atDBBars(nIndex) = atBars(i)
					bChanged = True
				End If
			Next
			If bChanged Then
				SaveHistory(tSymbol, atDBBars, nNumDBBars, False)
			End If
		End If

		Return bChanged
	End Function

	''' <summary>
	''' Removes the bars dated from dStartDate through dEndDate inclusive, rewriting the file, or
	''' deleting it without backup when no bars remain.
	''' </summary>
	Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, _
	 ByVal dEndDate As Date)
		Dim atBars() As TypeBar, nNumBars As Integer
		Dim i As Integer, nIndex As Integer
		Dim bChanged As Boolean

		If LoadHistory(tSymbol, atBars, nNumBars) Then
			nIndex = Array.BinarySearch(atBars, dStartDate)
			If nIndex < 0 Then
				nIndex = Not (nIndex)
				' An insertion point past the last bar means every bar is older than dStartDate
				' and there is nothing to remove.
				If nIndex >= nNumBars Then Exit Sub
				If nIndex < 0 Then nIndex = 0
			End If

			For i = nIndex To nNumBars - 1
				' A For loop's upper bound is evaluated once, so this guard stops the loop after
				' removals have shortened the list.
				If i >= nNumBars Then
					Exit For
				ElseIf atBars(i).dDate > dEndDate Then
					Exit For
				ElseIf atBars(i).dDate >= dStartDate Then
					If i + 1 < nNumBars Then
						' Removal shifts the tail left by one, and i is then stepped back so the
						' bar moved into slot i is tested next.
						Array.Copy(atBars, i + 1, atBars, i, nNumBars - i - 1)
					End If
					nNumBars -= 1
					i -= 1

					bChanged = True
				End If
			Next

			If bChanged Then
				If nNumBars <= 0 Then
					DeleteHistory(tSymbol, False, False)
				Else
					SaveHistory(tSymbol, atBars, nNumBars, False)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Drops the symbol from its symbols database when one exists, then deletes its history file
	''' without backup.
	''' </summary>
	Public Sub DeleteSymbol(ByVal tSymbol As TypeSymbol)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.DeleteSymbol(tSymbol)
		End If

		DeleteHistory(tSymbol, False, False)
	End Sub

	''' <summary>
	''' Returns False when there is no history file; otherwise it optionally backs up, deletes the
	''' file and returns True.
	''' </summary>
	Public Function DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal bBackupOriginal As Boolean,
	 ByVal bForceBackup As Boolean) As Boolean
		Dim sHistFile As String

		sHistFile = GetHistoryFileName(tSymbol)

		If Not File.Exists(sHistFile) Then
			Return False
		End If

		If bBackupOriginal Then
			BackupHistory(tSymbol, bForceBackup)
		End If

		File.Delete(sHistFile)

		Return True
	End Function

	''' <summary>
	''' Copies the history file to the same name plus ".bak". An existing backup is kept unless
	''' bForceBackup is set, and True is returned in both cases; False means there was no history
	''' file.
	''' </summary>
	Public Function BackupHistory(ByVal tSymbol As TypeSymbol, ByVal bForceBackup As Boolean) As Boolean
		Dim sHistFile As String, sBackupFile As String

		sHistFile = GetHistoryFileName(tSymbol)
		If Not File.Exists(sHistFile) Then
			Return False
		End If

		sBackupFile = sHistFile + ".bak"

		If File.Exists(sBackupFile) Then
			If bForceBackup Then
				File.Delete(sBackupFile)
			Else
				Return True
			End If
		End If

		File.Copy(sHistFile, sBackupFile)

		Return True
	End Function
#End Region

#Region "Binary Data"
	''' <summary>
	''' Builds the target name with GetFileName and refuses null or empty data, logging the name and
	''' returning False.
	''' </summary>
	Public Function SaveBinaryData(ByVal nFileType As enuFileType, ByVal sCountry As String,
	 ByVal nSymbolType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean,
	 ByVal abyData() As Byte) As Boolean
		Dim sFName As String

		sFName = GetFileName(nFileType, sCountry, nSymbolType, dDate, bArchive)
		If abyData Is Nothing OrElse abyData.Length = 0 Then
			' Something is wrong
			LogMsg("SaveBinaryData", "Empty file. Data not saved (" & sFName & ").")
			Return False
		End If

		Return SaveBinaryData(sFName, abyData)
	End Function

	''' <summary>
	''' Writes the data to the target name plus "TMP", then, while holding the target's lock,
	''' deletes the target and renames the temp file over it.
	''' </summary>
	Public Function SaveBinaryData(ByVal sFileName As String, ByVal abyData() As Byte) As Boolean
		Dim sTempFName As String
		Dim fsData As FileStream

		sTempFName = sFileName & "TMP"

		fsData = New FileStream(sTempFName, FileMode.Create, FileAccess.Write)
		Try
			fsData.Write(abyData, 0, abyData.Length)
			LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
			File.Delete(sFileName)
			' The temp stream must be closed before the rename; the second Close in the Finally
			' has no further effect on a closed FileStream.
			fsData.Close()
			modUtils.RenameFile(sTempFName, sFileName, 3)
		Finally
			fsData.Close()
			' A temp file still present here means the rename did not happen, so it is removed and
			' the lock is always released.
			If File.Exists(sTempFName) Then
				File.Delete(sTempFName)
			End If
			UnlockFile(sFileName)
		End Try

		Return True
	End Function

#End Region

#Region "Infos"
	''' <summary>
	''' Concatenates the unfiltered symbol lists for every type in manAllTypes, growing the output
	''' by each list's size; with no symbols the array stays Nothing and the count 0.
	''' </summary>
	Public Sub GetSymbolList(ByVal sCountry As String, ByRef atSymbols() As [TypeHistoryInfo],
	 ByRef nNumSymbols As Integer)
		Dim i As Integer, atSymbolsTemp() As TypeHistoryInfo, nNumSymbolsTemp As Integer

		nNumSymbols = 0
		atSymbols = Nothing

		For i = 0 To manAllTypes.Length - 1
			GetFilteredSymbolList(sCountry, manAllTypes(i), False, 0, 0, atSymbolsTemp,
			 nNumSymbolsTemp)
			If nNumSymbolsTemp > 0 Then
				ReDim Preserve atSymbols(nNumSymbols + nNumSymbolsTemp - 1)
				atSymbolsTemp.CopyTo(atSymbols, nNumSymbols)
				nNumSymbols += nNumSymbolsTemp
			End If
		Next
	End Sub

	''' <summary>
	''' Maps the list name to a symbol type with SymbolListToTypeEx and returns that type's list
	''' without filters.
	''' </summary>
	Public Sub GetSymbolList(ByVal sCountry As String, ByVal sList As String,
	 ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)

		GetFilteredSymbolList(sCountry, SymbolListToTypeEx(sList), False, 0, 0, atSymbols,
		 nNumSymbols)
	End Sub

	''' <summary>
	''' When no database exists for the country and type, the ByRef outputs are left as the caller
	''' passed them.
	''' </summary>
	Public Sub GetFilteredSymbolList(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer,
	 ByRef atSymbols() As [TypeHistoryInfo], ByRef nNumSymbols As Integer)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If oSymbolsDB Is Nothing Then
			Exit Sub
		End If

		' Fund queries get the current mnFundsGroups setting before the list is requested.
		If nType = enuSymbolType.enuSymbolTypeFund Then
			oSymbolsDB.FundsGroups = mnFundsGroups
		End If

		oSymbolsDB.GetFilteredSymbolList(nType, bETFFilter, nFamilyID, nCategoryID,
		 atSymbols, nNumSymbols)
	End Sub

	Public Sub GetSymbolListSQL(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sFilter As String, ByVal bCustomList As Boolean, ByVal bActiveOnly As Boolean,
	 ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.GetSymbolList(sFilter, bCustomList, bActiveOnly,
			 atSymbols, nNumSymbols)
		End If
	End Sub

	Public Sub GetSymbolListFullSQL(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sSQL As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.GetSymbolListFullSQL(sSQL, atSymbols, nNumSymbols)
		End If
	End Sub

	Public Sub GetHistoryInfoSQL(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sFilter As String, ByVal bActiveOnly As Boolean,
	 ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.GetHistoryInfoSQL(sFilter, bActiveOnly, atSymbols, nNumSymbols)
		End If
	End Sub

	''' <summary>
	''' The empty country string selects the database used for the count.
	''' </summary>
	Public Sub GetNumSymbolSQL(ByVal nType As enuSymbolType, ByVal sFilter As String,
	 ByVal bActiveOnly As Boolean, ByRef nNumSymbols As Integer)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase("", nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.GetNumberOfSymbols(sFilter, bActiveOnly, nNumSymbols)
		End If
	End Sub

	''' <summary>
	''' Tries each type in manAllTypes order and returns the first database that reports the symbol.
	''' </summary>
	Public Function GetSymbolInfo(ByVal sCountry As String, ByVal sSymbol As String,
	 ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim i As Integer, oSymbolsDB As CClientDatabase

		For i = 0 To manAllTypes.Length - 1
			oSymbolsDB = GetSymbolsDatabase(sCountry, manAllTypes(i))
			If Not oSymbolsDB Is Nothing AndAlso oSymbolsDB.GetSymbolInfo(sSymbol, tInfo) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Same search as GetSymbolInfo, but through each database's GetSymbolInfoDirect.
	''' </summary>
	Public Function GetSymbolInfoDirect(ByVal sCountry As String, ByVal sSymbol As String,
	 ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim i As Integer, oSymbolsDB As CClientDatabase

		For i = 0 To manAllTypes.Length - 1
			oSymbolsDB = GetSymbolsDatabase(sCountry, manAllTypes(i))
			If Not oSymbolsDB Is Nothing AndAlso
			 oSymbolsDB.GetSymbolInfoDirect(sSymbol, tInfo) Then
				Return True
			End If
		Next
		Return False
	End Function

	Public Function GetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If oSymbolsDB Is Nothing Then
			Return False
		End If

		Return oSymbolsDB.GetSymbolInfo(sSymbol, tInfo)
	End Function

	Public Sub SetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.SetSymbolInfo(sSymbol, tInfo, bRefresh)
		End If
	End Sub

	Public Sub SetHistoryStartDate(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sSymbol As String, ByVal dStartDate As Date)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.SetHistoryStartDate(sSymbol, dStartDate, False)
		End If
	End Sub

	Public Sub SetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal asSymbols() As String, ByVal nNumSymbols As Integer,
	 ByVal atInfo() As TypeHistoryInfo)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.SetSymbolInfo(asSymbols, nNumSymbols, atInfo)
		End If
	End Sub

	Public Function SetHistoryInfo(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean) _
	 As Boolean
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If oSymbolsDB Is Nothing Then
			Return False
		Else
			Return oSymbolsDB.SetHistoryInfo(sSymbol, tInfo, bRefresh)
		End If
	End Function

	''' <summary>
	''' Builds history info from the bars: start date from the first bar only when bStartDate is
	''' set, end date and last quote from the last bar, and previous close from the second-last bar.
	''' Example: with three bars the previous close is bar 1's close; with one bar it is
	''' Single.MinValue. Zero bars change nothing.
	''' </summary>
	Public Sub SetHistoryInfo(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar,
	 ByVal nNumBars As Integer, ByVal bStartDate As Boolean, ByVal bRefresh As Boolean)
		Dim tInfo As TypeHistoryInfo

		If nNumBars = 0 Then
			Exit Sub
		End If

		tInfo.tSymbol = tSymbol
		If bStartDate Then
			tInfo.dStartDate = atBars(0).dDate
		Else
			tInfo.dStartDate = #1/1/1900#
		End If
		tInfo.dEndDate = atBars(nNumBars - 1).dDate
		If nNumBars > 1 Then
			tInfo.fPrevClose = atBars(nNumBars - 2).tQuote.fClose
		Else
			tInfo.fPrevClose = Single.MinValue
		End If
		tInfo.tLastBar = atBars(nNumBars - 1).tQuote

		SetHistoryInfo(tSymbol.sCountry, tSymbol.nType, tSymbol.sSymbol, tInfo, bRefresh)
	End Sub

	Public Sub SetHistoryInfo(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByVal asSymbols() As String, ByVal nNumSymbols As Integer,
	 ByVal atInfo() As TypeHistoryInfo)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.SetHistoryInfo(asSymbols, nNumSymbols, atInfo)
		End If
	End Sub

	Public Function GetFieldDouble(ByVal tSymbol As TypeSymbol, ByVal sField As String,
	 ByRef dValue As Double) As Boolean
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
		If oSymbolsDB Is Nothing Then
			Return False
		Else
			Return oSymbolsDB.GetFieldDouble(tSymbol, sField, dValue)
		End If
	End Function

	Public Sub RefreshSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType)
		Dim oSymbolsDB As CClientDatabase

		oSymbolsDB = GetSymbolsDatabase(sCountry, nType)
		If Not oSymbolsDB Is Nothing Then
			oSymbolsDB.Refresh(True)
		End If
	End Sub

	''' <summary>
	''' Concatenates the file-scan results for every type in manAllTypes, growing the output by each
	''' type's count.
	''' </summary>
	Public Sub GetSymbolListFromFiles(ByVal sCountry As String,
	 ByRef atSymbols() As [TypeHistoryInfo], ByRef nNumSymbols As Integer, ByVal oThread As CThread)
		Dim i As Integer, atSymbolsTemp() As TypeHistoryInfo, nNumSymbolsTemp As Integer

		nNumSymbols = 0
		atSymbols = Nothing

		For i = 0 To manAllTypes.Length - 1

			GetSymbolListFromFiles(sCountry, manAllTypes(i), atSymbolsTemp, nNumSymbolsTemp, oThread)
			If nNumSymbolsTemp > 0 Then
				ReDim Preserve atSymbols(nNumSymbols + nNumSymbolsTemp - 1)

				atSymbolsTemp.CopyTo(atSymbols, nNumSymbols)
				nNumSymbols += nNumSymbolsTemp
			End If
		Next
	End Sub

	''' <summary>
	''' Maps the type to its History subfolder name with SymbolTypeToPath.
	''' </summary>
	Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal nType As enuSymbolType,
	 ByRef atSymbols() As [TypeHistoryInfo], ByRef nNumSymbols As Integer, ByVal oThread As CThread)
		GetSymbolListFromFiles(sCountry, SymbolTypeToPath(nType),
		 atSymbols, nNumSymbols, oThread)
	End Sub

	''' <summary>
	''' Scans with no start letter, no start symbol, no cutoff date and no stale list.
	''' </summary>
	Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal sList As String,
	 ByRef atSymbols() As [TypeHistoryInfo], ByRef nNumSymbols As Integer, ByVal oThread As CThread)
		GetSymbolListFromFiles(sCountry, sList, atSymbols, nNumSymbols, oThread, "", "", #1/1/1900#, Nothing)
	End Sub

	''' <summary>
	''' Scans root\country\History\list\&lt;folder&gt;\*.his and fills atSymbols from each readable
	''' file. The start letter or symbol lets a scan resume: earlier folders are skipped, and the
	''' folder holding sStartSymbol is read from the file after it. With a cutoff date, files whose
	''' last write time plus 5 days is still before the cutoff are left out and their symbols go to
	''' oList. The array grows by each folder's file count and is trimmed at the end.
	''' </summary>
	Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal sList As String,
		ByRef atSymbols() As [TypeHistoryInfo], ByRef nNumSymbols As Integer, ByVal oThread As CThread, ByVal sStartWithLetter As String, ByVal sStartSymbol As String, ByVal dCutOffDate As Date, ByRef oList As List(Of String))
		Dim sPath As String, oDir As DirectoryInfo
		Dim i As Integer, nType As enuSymbolType
		Dim aoDirTemp() As DirectoryInfo, aoSubDirTemp As DirectoryInfo
		Dim aoFiles() As FileInfo
		Dim nStartIndex As Integer, bStartSymbolReached As Boolean
		Dim bAddToList As Boolean
		Dim tStaleInfo As TypeHistoryInfo

		nNumSymbols = 0

		sPath = msRootPath & sCountry & "\History\" & sList
		oDir = New DirectoryInfo(sPath)
		If Not oDir.Exists Then
			Exit Sub
		End If

		nType = SymbolListToTypeEx(sList)
		aoDirTemp = oDir.GetDirectories()

		' A start symbol with no start letter implies its first character as the letter.
		If sStartWithLetter.Length = 0 AndAlso sStartSymbol.Length > 0 Then
			sStartWithLetter = Left(sStartSymbol, 1)
		End If

		For Each aoSubDirTemp In aoDirTemp

			If sStartWithLetter.Length > 0 Then

				' Folders sorting before the start letter in a case-insensitive text compare are
				' skipped.
				If StrComp(aoSubDirTemp.Name, sStartWithLetter, CompareMethod.Text) < 0 Then
					Continue For  ' ---> NEXT
				End If

				aoFiles = aoSubDirTemp.GetFiles("*.his")
				' Until the start symbol is found, nStartIndex stays 0 and a folder is read from
				' its first file; once found, later folders also start at 0.
				If sStartSymbol.Length > 0 AndAlso Not bStartSymbolReached Then
					For i = 0 To aoFiles.Length - 1
						If StrComp(Path.GetFileNameWithoutExtension(aoFiles(i).FullName), sStartSymbol, CompareMethod.Text) = 0 Then
							nStartIndex = i + 1
							bStartSymbolReached = True
							Exit For
						End If
					Next
				Else
					nStartIndex = 0
				End If

				ReDim Preserve atSymbols(nNumSymbols + aoFiles.Length - 1 - nStartIndex)
				For i = nStartIndex To aoFiles.Length - 1
					bAddToList = True
					If dCutOffDate <> #1/1/1900# Then

						' Example: a file last written 6 days before the cutoff gives a date one
						' day before it and is treated as stale, while one written 4 days before
						' is kept.
						If aoFiles(i).LastWriteTime.AddDays(5) < dCutOffDate Then

							bAddToList = False
							If oList IsNot Nothing Then
								If GetSymbolInfoFromFileInternal(aoFiles(i).FullName, nType, tStaleInfo) Then
									oList.Add(tStaleInfo.tSymbol.sSymbol)
								End If
							End If
						End If
					End If
					If bAddToList Then
						' A file that cannot be read leaves the count unchanged, so its slot is
						' reused by the next file.
						If GetSymbolInfoFromFileInternal(aoFiles(i).FullName, nType, atSymbols(nNumSymbols)) Then
							nNumSymbols += 1
						End If
					End If
					' Every 100th file the worker thread sleeps briefly so long scans yield the
					' processor.
					If Not oThread Is Nothing AndAlso i Mod 100 = 0 Then
						oThread.Sleep(1)
					End If
				Next

			Else
				aoFiles = aoSubDirTemp.GetFiles("*.his")
				ReDim Preserve atSymbols(nNumSymbols + aoFiles.Length - 1)
				For i = 0 To aoFiles.Length - 1
					bAddToList = True
					If dCutOffDate <> #1/1/1900# Then

						If aoFiles(i).LastWriteTime.AddDays(5) < dCutOffDate Then
							bAddToList = False
							If oList IsNot Nothing Then
								If GetSymbolInfoFromFileInternal(aoFiles(i).FullName, nType, tStaleInfo) Then
									oList.Add(tStaleInfo.tSymbol.sSymbol)
								End If
							End If
						End If
					End If
					If bAddToList Then
						If GetSymbolInfoFromFileInternal(aoFiles(i).FullName, nType, atSymbols(nNumSymbols)) Then
							nNumSymbols += 1
						End If
					End If
					If Not oThread Is Nothing AndAlso i Mod 100 = 0 Then
						oThread.Sleep(1)
					End If
				Next
			End If
		Next

		' Trims the spare slots left by skipped or unreadable files; when nothing was added the
		' array is left as allocated and nNumSymbols is the count to use.
		If nNumSymbols > 0 AndAlso atSymbols.Length <> nNumSymbols Then
			ReDim Preserve atSymbols(nNumSymbols - 1)
		End If
	End Sub

	''' <summary>
	''' Builds the file path from the symbol's country, type folder, SymbolToPath folder and
	''' SymbolToFile name plus HISTORY_EXT.
	''' </summary>
	Public Function GetSymbolInfoFromFile(ByVal tSymbol As TypeSymbol,
	 ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim sPath As String, sFileName As String

		sPath = msRootPath & tSymbol.sCountry & "\History\"

		sFileName = sPath & SymbolTypeToPath(tSymbol.nType) & "\" & _
		 SymbolToPath(tSymbol.sSymbol) & "\" & SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT

		Return GetSymbolInfoFromFileInternal(sFileName, tSymbol.nType, tInfo)
	End Function

	''' <summary>
	''' Looks only under the US folder and returns the first type in manAllTypes whose file for the
	''' symbol can be read.
	''' </summary>
	Public Function GetSymbolInfoFromFile(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
		Dim sPath As String, i As Integer, sFileName As String

		sPath = msRootPath & "US\History\"
		For i = 0 To manAllTypes.Length - 1
			sFileName = sPath & SymbolTypeToPath(manAllTypes(i)) & "\" & _
			 SymbolToPath(sSymbol) & "\" & SymbolToFile(sSymbol) & HISTORY_EXT
			If GetSymbolInfoFromFileInternal(sFileName, manAllTypes(i), tInfo) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Returns the latest date reported across all types for the US; it starts from Nothing, which
	''' is Date.MinValue, so that value comes back when no type reports a later date.
	''' </summary>
	Public Function GetLastQuotesDate(ByVal bCorrections As Boolean) As Date
		Dim dLast As Date, dCurrent As Date, i As Integer

		dLast = Nothing

		For i = 0 To manAllTypes.Length - 1
			dCurrent = GetLastQuotesDate(bCorrections, "US", manAllTypes(i))
			If dCurrent > dLast Then
				dLast = dCurrent
			End If
		Next

		Return dLast
	End Function

#End Region

End Class
