' Reads and writes per-date market data files for a country and symbol type, mainly end-of-day
' quotes and corrections, and checks whether those files or an installed database exist. LoadData,
' SaveData and UpdateData switch on the file type and pass each request to a type-specific
' routine; several types are only logged and left to the client database. Quote and correction
' writes follow one of two patterns. Whole-list saves serialize to a memory stream, write a "TMP"
' sibling file, then lock, delete and rename it over the target. Single-item and update paths hold
' the target open through OpenFile with mbFileLocking for the whole read, merge and write cycle.
' Two shared helpers write DataTable rows as records through SaveDataRecord or UpdateDataRecord.
Option Strict On

Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports EldeLin
Imports OSUtility.modAppUtils


Partial Public Class CFileDatabase
    Inherits COmniDatabase

    ' ********************************************************************************
    ' Database maintenance functions
    ' ********************************************************************************

    Public Shared Function IsDatabaseInstalled(ByVal sPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFromCD As Boolean) As Boolean
        ' Counts as installed when the working symbols database file exists; when bFromCD is set,
        ' the history folder must also contain an "A" subdirectory holding at least one .his file.
        Dim sFile As String, sDir As String, sSubDir As String

        ' Checking the database file
        sFile = GetSymbolsDatabaseName(sPath, sCountry, nSymbolType, enuDatabaseType.enuWorking)
        ' The result is set through the function name, and the later checks can only turn it from
        ' True to False.
        IsDatabaseInstalled = File.Exists(sFile)

        ' For distribution CD check the history directory
        If IsDatabaseInstalled Then
            If bFromCD Then
                sDir = GetHistoryPath(sPath, sCountry, nSymbolType)
                ' Only the first history subdirectory is checked, as a sample of whether history
                ' was copied at all.
                sSubDir = sDir & "\" & "A"

                ' Check if the first sub directory is there
                If Not Directory.Exists(sSubDir) Then
                    IsDatabaseInstalled = False
                Else
                    ' Dir$ returns the first matching file name, or an empty string when nothing
                    ' matches, so a zero length means no .his files were found.
                    sFile = Dir$(sSubDir & "\" & "*.his")
                    IsDatabaseInstalled = sFile IsNot Nothing AndAlso sFile.Length <> 0
                End If
            End If
        End If
    End Function

    ' ********************************************************************************
    ' Market data functions
    ' ********************************************************************************

    ' Checks if a file with quote data exists

    Public Function QuotesExists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
        ' Existence is judged purely by the file at the path GetQuotesFileName builds for that
        ' country, type and date; the contents are not inspected.
        QuotesExists = FileExists(GetQuotesFileName(sCountry, nType, dDate))
    End Function

    ' Checks if a file with corrections data exists

    Public Function CorrectionsExists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date) As Boolean
        ' bCacheCorr selects the cache-corrections file instead of the regular one, matching how
        ' LoadData maps enuCacheCorrections to True.
        CorrectionsExists = FileExists(GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate))
    End Function

    ' Checks if a file with historical data exists

    Public Function HistoryExists(ByVal tSymbol As TypeSymbol) As Boolean
        HistoryExists = FileExists(GetHistoryFileName(tSymbol))
    End Function

    Public Function SplitsExists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As Boolean
        ' bDividends picks the dividends file over the splits file, and bArchive is passed through
        ' to the name builder; LoadData passes True only for enuDividends.
        SplitsExists = FileExists(GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends))
    End Function

    ' ********************************************************************************
    ' Market data functions
    ' ********************************************************************************

    ' Loads market data from file
    ' Returns False if data file on the specified date is not found

    Public Function LoadData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
                        ByRef bTimeStamps As Boolean, ByRef oData As SortedList) As Boolean

        ' Quotes, both kinds of corrections, splits, dividends and fundamentals are read from
        ' files; the client-database types only log and return True with oData unchanged, so
        ' callers see success without new data; any other value throws.
        Select Case nFileType

            Case enuFileType.enuQuote
                LoadData = LoadQuotes(sCountry, nType, dDate, bTimeStamps, oData)

            Case enuFileType.enuCorrections
                LoadData = LoadCorrections(sCountry, nType, False, dDate, bTimeStamps, oData)

            Case enuFileType.enuCacheCorrections
                LoadData = LoadCorrections(sCountry, nType, True, dDate, bTimeStamps, oData)

            Case enuFileType.enuSplits
                LoadData = LoadSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oData)

            Case enuFileType.enuDividends
                LoadData = LoadSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oData)

            Case enuFileType.enuFundamental
                LoadData = LoadFundamentals(sCountry, nType, dDate, bTimeStamps, oData)

            Case enuFileType.enuDatabaseUpdate
                'DatabaseSave is not Loaded from Client DB
                Log(TL("DatabaseUpgrade is not loaded from Client DB"))
                LoadData = True

            Case enuFileType.enuFunCriteria
                'FundamentalCriteria is not Loaded from Client DB
                Log(TL("FunCriteria is not loaded from Client DB"))
                LoadData = True

            Case enuFileType.enuFunIndustryGroup
                ' Fundamental Criteria data is not saved as binary, it is not loaded from files but from ClientDB
                Log(TL("FundamentalGroup data not loaded from Client DB"))
                LoadData = True
            Case enuFileType.enuFunFolders
                ' Fundamental Folder data is not saved as binary, it is not loaded from files but from ClientDB
                Log(TL("Fundamental Folder data not loaded from Client DB"))
                LoadData = True

            Case enuFileType.enuFunLists
                ' FundamentalList data is not saved as binary, it is not loaded from files but from ClientDB
                Log(TL("FundamentalList data not loaded from Client DB"))
                LoadData = True

            Case enuFileType.enuGroupTrader
                'GroupTrader database is not saved as binary Its content is saved in an SQL database
                Log(TL("GroupTrader data not binary, included into client DB database"))
                LoadData = True

            Case Else
                ' CStr on an enum value gives its underlying number, so the message shows the
                ' numeric file type.
                Throw New ApplicationException("Invalid file type: " & CStr(nFileType))
        End Select
    End Function

    ' Saves data to file
    Public Sub SaveData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
                        ByRef bTimeStamps As Boolean, ByRef oNewData As SortedList)

        ' Mirrors LoadData, with one difference: enuFundamental is loaded from file there but only
        ' logged here, so saving fundamentals through this method writes nothing.
        Select Case nFileType

            Case enuFileType.enuQuote
                SaveQuotes(sCountry, nType, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuCorrections
                SaveCorrections(sCountry, nType, False, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuCacheCorrections
                SaveCorrections(sCountry, nType, True, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuSplits
                SaveSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oNewData)

            Case enuFileType.enuDividends
                SaveSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oNewData)

            ' These client-database types return normally without writing, so callers cannot tell
            ' from the call alone that nothing was stored.
            Case enuFileType.enuDatabaseUpdate
                'DatabaseSave is not Saved from Client DB
                Log(TL("DatabaseSave not Saved from Client DB"))

            Case enuFileType.enuFunCriteria
                'FundamentalCriteria is not Saved from Client DB
                Log(TL("FundamentalCriteria not Saved from Client DB"))

            Case enuFileType.enuFunIndustryGroup
                ' Fundamental Criteria data is not saved as binary, it is not saved from files but from ClientDB
                Log(TL("Fundamental IndustryGroup data not Saved from Client DB"))
            Case enuFileType.enuFunFolders
                ' Fundamental Folder data is not saved as binary, it is not saved from files but from ClientDB
                Log(TL("Fundamental Folder data not Saved from Client DB"))

            Case enuFileType.enuFunLists
                ' FundamentalList data is not saved as binary, it is not saved from files but from ClientDB
                Log(TL("FundamentalList data not Saved from Client DB"))

            Case enuFileType.enuFundamental
                'Fundamentals data is not Saved from Client DB
                Log(TL("Fundamentals data not Saved from Client DB"))

            Case enuFileType.enuGroupTrader
                'GroupTrader database is not saved as binary Its content is saved in an SQL database
                Log(TL("Group trader data not saved as binary, it is included into client DB"))

            Case Else
                Throw New ApplicationException("Invalid file type: " & CStr(nFileType))

        End Select
    End Sub


    Public Sub UpdateData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
                      ByRef bTimeStamps As Boolean, ByRef oNewData As SortedList)

        ' Routes to the merge routines, which combine new items with what is already in the file,
        ' unlike SaveData, which replaces the whole file; fundamentals are not updated here
        ' either.
        Select Case nFileType

            Case enuFileType.enuQuote
                UpdateQuotes(sCountry, nType, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuCorrections
                UpdateCorrections(sCountry, nType, False, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuCacheCorrections
                UpdateCorrections(sCountry, nType, True, dDate, bTimeStamps, oNewData)

            Case enuFileType.enuSplits
                UpdateSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oNewData)

            Case enuFileType.enuDividends
                UpdateSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oNewData)

            Case enuFileType.enuDatabaseUpdate
                'DatabaseUpdate is not updated from Client DB
                Log(TL("DatabaseUpdate not updated from Client DB"))

            Case enuFileType.enuFunCriteria
                'FundamentalCriteria is not updated from Client DB
                Log(TL("FundamentalCriteria not updated from Client DB"))

            Case enuFileType.enuFunIndustryGroup
                ' Fundamental Criteria data is not saved as binary, it is not updated from files but from ClientDB
                Log(TL("Fundamental IndustryGroup data not updated from Client DB"))
            Case enuFileType.enuFunFolders
                ' Fundamental Folder data is not saved as binary, it is not saving from files but from ClientDB
                Log(TL("Fundamental Folder data not updated from Client DB"))

            Case enuFileType.enuFunLists
                ' FundamentalList data is not saved as binary, it is not updated from files but from ClientDB
                Log(TL("FundamentalList data not updated from Client DB"))

            Case enuFileType.enuFundamental
                'Fundamentals data is not Updated from Client DB
                Log(TL("Fundamentals data not updated from Client DB"))

            Case enuFileType.enuGroupTrader
                'GroupTrader database is not updated as binary Its content is saved in an SQL database
                Log(TL("Group trader data not updated as binary, it is included in the Client DB"))

            Case Else
                Throw New ApplicationException("Invalid file type: " & CStr(nFileType))

        End Select
    End Sub

    ''' <summary>
    ''' Every row of the table is written as one record through SaveDataRecord, with each column up
    ''' to the last client field position appended to the record string in column order.
    ''' </summary>
    Shared Sub SaveInitialDataSet(dtDataRows As DataTable, ByVal oWriter As StreamWriter)
        'save the table content as icdata file

        Dim nBlock As Integer
        Dim sData As String
        Dim nLastFieldPos As Integer

        Dim row As DataRow
        ' Columns past this position are skipped. For example, with 10 columns and a last client
        ' field position of 6, columns 0 to 6 are written and 7 to 9 are left out.
        nLastFieldPos = CFileDatabase.GetLastClientFieldPosition(dtDataRows.Columns)
        For Each row In dtDataRows.Rows
            sData = ""
            For nBlock = 0 To dtDataRows.Columns.Count - 1
                If nBlock <= nLastFieldPos Then
                    CFileDatabase.SaveFundamentalsInfoField(row(nBlock), sData)
                End If
            Next
            SaveDataRecord(oWriter, sData)
        Next row
    End Sub


    ''' <summary>
    ''' Writes only the listed columns, padding with "|" so that each saved field keeps its place in
    ''' the record; anSortedColumns must be ascending, because the padding only ever moves forward.
    ''' </summary>
    Shared Sub SaveChangedDataSet(dtDataRows As DataTable, ByVal oWriter As StreamWriter, _
                           anSortedColumns As Integer())
        'dtDataRows - datatable with edited columns
        'oWriter - set for edited column positions
        'anSortedColumns - sorted array of columns for update  without blocked columns

        Dim nBlock As Integer
        Dim sData As String
        Dim nBlockRaw As Integer
        Dim nIndex As Integer

        Dim row As DataRow
        ' The highest column index; trailing padding stops here instead of at the column count.
        nBlockRaw = dtDataRows.Columns.Count - 1
        For Each row In dtDataRows.Rows
            sData = ""
            nIndex = 0
            For nBlock = 0 To anSortedColumns.Length - 1
                ' Example: with columns {1, 3} in a 5-column table, one "|" comes before column
                ' 1's field and one before column 3's, nIndex reaches 4, and no trailing padding
                ' is added; SaveFundamentalsInfoField may add separators of its own.
                While nIndex < anSortedColumns(nBlock)
                    sData = sData & "|"
                    nIndex += 1
                End While
                CFileDatabase.SaveFundamentalsInfoField(row(anSortedColumns(nBlock)), sData)
                nIndex += 1
            Next
            ' Pads unwritten trailing positions up to the last column index, so records keep the
            ' same field count however few columns changed.
            While nIndex < nBlockRaw
                sData = sData & "|"
                nIndex += 1
            End While
            ' Changed records go through UpdateDataRecord, while the full dump in
            ' SaveInitialDataSet uses SaveDataRecord.
            UpdateDataRecord(oWriter, sData)
        Next row
    End Sub

    ' ********************************************************************************
    ' Market data objects
    ' ********************************************************************************

    ' Loads a quote from the data file on the specified folder
    Public Function LoadQuote(ByVal dDate As Date, ByVal tSymbol As TypeSymbol, ByRef oQuote As CSymbolQuote) As Boolean

        Dim bTimeStamps As Boolean
        Dim oQuotes As SortedList

        ' Loads the whole day file and then picks out one symbol; a SortedList indexer returns
        ' Nothing for an absent key, which produces False.
        If LoadQuotes(tSymbol.sCountry, tSymbol.nType, dDate, bTimeStamps, oQuotes) Then
            oQuote = CType(oQuotes(tSymbol.sSymbol), CSymbolQuote)
            LoadQuote = Not (oQuote Is Nothing)
        Else
            ' Clears the output on a missing file, whereas LoadCorrection leaves its output
            ' argument as the caller passed it.
            oQuote = Nothing
            LoadQuote = False
        End If
    End Function


    ' Saves a quote
    Public Sub SaveQuote(ByVal dDate As Date, ByVal oQuote As CSymbolQuote)
        ' The method 1. Load data. 2. Remove the old quote. 3. Add the quote. 4. Save data
        Dim oFile As FileStream, sFileName As String, nPriceType As enuPriceType
        Dim oStream As MemoryStream, oBuf() As Byte
        Dim bTimeStamps As Boolean, oQuotes As SortedList

        ' Loading
        sFileName = GetQuotesFileName(oQuote.tSymbol.sCountry, oQuote.tSymbol.nType, dDate)
        ' OpenOrCreate with FileShare.None keeps other writers out from the read through the
        ' rewrite, so two callers cannot both load, change and overwrite the same file.
        oFile = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(oQuote.tSymbol.nType)
        Try
            ' An empty file, such as one that OpenOrCreate has just created, gets a fresh one-slot
            ' list with timestamps turned on.
            If oFile.Length > 0 Then
                ' The buffer's upper bound is Length - 1, so it holds exactly the file's bytes;
                ' CInt limits this path to files that fit in an Integer.
                ReDim oBuf(CInt((oFile.Length - 1)))
                oFile.Read(oBuf, 0, oBuf.Length)
                oStream = New MemoryStream(oBuf)
                Try
                    LoadQuotes(oStream, sFileName, oQuote.tSymbol.sCountry, oQuote.tSymbol.nType, bTimeStamps, oQuotes)
                Finally
                    oStream.Close()
                    oStream = Nothing
                End Try

                ' The old entry is removed first because SortedList.Add throws on a duplicate key.
                If oQuotes.Contains(oQuote.tSymbol.sSymbol) Then
                    oQuotes.Remove(oQuote.tSymbol.sSymbol)
                End If
            Else
                bTimeStamps = True
                oQuotes = New SortedList(1)
            End If

            oQuotes.Add(oQuote.tSymbol.sSymbol, oQuote)
            ' Writes back through the same locked handle instead of the temp-and-rename path used
            ' by the list-level SaveQuotes.
            SaveQuotes(oFile, nPriceType, bTimeStamps, oQuotes)
        Finally
            ' Runs even when parsing or writing throws, so the file handle and its lock are always
            ' released.
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing
        End Try
    End Sub

    ' Loads end-of-day market data from a file in the specified folder
    ' Returns False if data file on the specified date is not found
    Public Function LoadQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef bTimeStamps As Boolean, ByRef listQuotes As SortedList) As Boolean

        ' A missing file yields an empty list rather than Nothing, so callers can use listQuotes
        ' either way; only the return value signals absence.
        If Not QuotesExists(sCountry, nType, dDate) Then
            listQuotes = New SortedList
            LoadQuotes = False
        Else
            Dim sFileName As String, oFile As FileStream, oBuf() As Byte

            sFileName = GetQuotesFileName(sCountry, nType, dDate)
            oFile = OpenFile(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)

            Try
                ' The whole file is copied into memory and the file is closed before parsing, so
                ' the shared read lock is held only for the raw read.
                ReDim oBuf(CInt((oFile.Length - 1)))
                oFile.Read(oBuf, 0, oBuf.Length)
            Finally
                CloseFile(oFile, mbFileLocking)
                oFile = Nothing
            End Try

            Dim oStream = New MemoryStream(oBuf)
            ' Drops this method's reference to the array; the MemoryStream keeps its own reference
            ' until it is closed.
            oBuf = Nothing

            Try
                ' Parsing is left to the stream overload, which also receives the ByRef timestamp
                ' flag and list.
                LoadQuotes = LoadQuotes(oStream, sFileName, sCountry, nType, bTimeStamps, listQuotes)
            Finally
                oStream.Close()
                oStream = Nothing
            End Try
        End If
    End Function

    ' Saves end-of-day market data to a file in the specified folder
    Public Sub SaveQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)
        Dim sPath As String, sFileName As String, sTmpFile As String
        Dim nPriceType As enuPriceType, nLen As Integer

        sPath = GetQuotesPath(sCountry, nType)
        ' The quotes folder is created on demand, so the first save for a new country or type does
        ' not fail.
        If Not DirectoryExists(sPath) Then MkDir(sPath)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        ' Initial capacity estimate: each quote takes TypeQuote.Size plus 4 bytes, and 8 more (the
        ' size of a Double) with timestamps. For example, 100 quotes of size 40 give 4400, plus
        ' 800, for 5200 bytes. The MemoryStream grows past this if needed.
        nLen = listQuotes.Count * (TypeQuote.Size(nPriceType) + 4)
        If bTimeStamps Then nLen += listQuotes.Count * Len(CDbl(0))
        Dim oStream = New MemoryStream(nLen)
        SaveQuotes(oStream, modPrilaVikStorage.SymbolTypeToPriceType(nType), bTimeStamps, listQuotes)

        sFileName = GetQuotesFileName(sCountry, nType, dDate)
        ' The temp file sits beside the target, so the final rename stays within one folder.
        sTmpFile = sFileName & "TMP"

        ' The full payload is written to the temp file first, so the real file is replaced only
        ' after the new content is on disk.
        Dim oFile = New FileStream(sTmpFile, FileMode.Create, FileAccess.Write)
        Try
            ' GetBuffer returns the whole internal array, which can be larger than the data, so
            ' the count is limited to the stream's length.
            oFile.Write(oStream.GetBuffer(), 0, CInt(oStream.Length))

            ' The target is locked and deleted, and the temp file is closed before the rename,
            ' because an open handle would block renaming it.
            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            oFile.Close()
            RenameFile(sTmpFile, sFileName, enuRenameErrorReaction.AutoRetry)
        Finally
            ' Closing again is harmless once the stream is closed; a temp file still present here
            ' means the rename did not happen, so it is removed before the target is unlocked.
            oFile.Close()
            If File.Exists(sTmpFile) Then
                File.Delete(sTmpFile)
            End If
            UnlockFile(sFileName)
            oStream.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Writes straight to the given path: FileMode.Create truncates any existing file, and no temp
    ''' file or lock is used.
    ''' </summary>
    Public Sub SaveQuotes(ByVal sFile As String, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)
        Dim nLen As Integer

        nLen = listQuotes.Count * (TypeQuote.Size(nPriceType) + 4)
        If bTimeStamps Then nLen += listQuotes.Count * Len(CDbl(0))

        Dim oStream = New MemoryStream(nLen)
        SaveQuotes(oStream, nPriceType, bTimeStamps, listQuotes)
        Dim oFile As New FileStream(sFile, FileMode.Create, FileAccess.Write)

        Try
            oFile.Write(oStream.GetBuffer(), 0, CInt(oStream.Length))
        Catch ex As Exception
            Throw ex
        Finally
            oFile.Close()
            oStream.Close()
        End Try
    End Sub

    Public Sub UpdateQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                                            ByVal dDate As Date, ByVal bTimeStamps As Boolean, _
                                            ByVal newQuotes As SortedList)
        Dim sFileName As String, oFile As FileStream, nPriceType As enuPriceType
        Dim oQuotes As SortedList, bCurTimeStamps As Boolean

        ' Loading
        sFileName = GetQuotesFileName(sCountry, nType, dDate)
        ' Holds the file exclusively across load, merge and save, like SaveQuote.
        oFile = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        Try
            ' If DatePosted field is not set, assign it to the current date otherwise it is not saved.
            bCurTimeStamps = bTimeStamps
            If oFile.Length > 0 Then
                Dim oBuf(CInt((oFile.Length - 1))) As Byte, oStream As MemoryStream
                oFile.Read(oBuf, 0, oBuf.Length)
                oStream = New MemoryStream(oBuf)
                Try
                    ' When the file carries timestamps but the incoming data does not, each new
                    ' quote dated on or before 1/1/1900 gets dDate's date, so it is written with a
                    ' real posting date; this changes the caller's quote objects.
                    If LoadQuotes(oStream, sFileName, sCountry, nType, bCurTimeStamps, oQuotes) AndAlso (bCurTimeStamps And Not bTimeStamps) Then
                        For Each oQuote As CSymbolQuote In newQuotes.Values
                            If oQuote.dDatePosted <= #1/1/1900# Then
                                oQuote.dDatePosted = dDate.Date
                            End If
                        Next
                    End If
                Finally
                    oStream.Close()
                    oStream = Nothing
                End Try
            Else
                ' For an empty or new file, the caller's timestamp flag stays in effect for the
                ' save.
                oQuotes = New SortedList
            End If

            ' The merge overload receives the flag taken from the file, and the result is saved
            ' with that same flag, so the file's format is kept.
            UpdateQuotes(newQuotes, oQuotes, bCurTimeStamps)
            SaveQuotes(oFile, nPriceType, bCurTimeStamps, oQuotes)
        Finally
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing
        End Try
    End Sub

    Public Function QuotesTimeStamps(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
        Dim sFileName As String, oFile As FileStream, oReader As BinaryReader, tHead As TypeQuotesHeader

        If Not QuotesExists(sCountry, nType, dDate) Then
            QuotesTimeStamps = False
        Else
            sFileName = GetQuotesFileName(sCountry, nType, dDate)
            ' Opened directly instead of through OpenFile, so the class's lock handling is not
            ' applied to this header read.
            oFile = New FileStream(sFileName, FileMode.Open)
            oReader = New BinaryReader(oFile, System.Text.Encoding.ASCII)
            Try
                tHead.FromBinary(oReader)
                ' Versions newer than QUOTES_FILE_VERSION are rejected; the current and older
                ' versions are read.
                If tHead.nVersion > QUOTES_FILE_VERSION Then Throw New ApplicationException(sFileName & ": Invalid file version (" & tHead.nVersion & "). Possible corrupted file.")
                ' Only the header is read to answer the question; the quote records are never
                ' parsed.
                QuotesTimeStamps = tHead.bTimeStamps
            Finally
                oFile.Close()
                oFile = Nothing
                oReader.Close()
                oReader = Nothing
            End Try
        End If
    End Function

    Public Function LoadCorrection(ByVal dDate As Date, ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByRef oCorrection As CSymbolCorrection) As Boolean
        Dim bTimeStamps As Boolean, oCorrections As SortedList

        ' Same lookup pattern as LoadQuote: load the day's corrections file and index by symbol,
        ' where an absent key gives Nothing and so False.
        If LoadCorrections(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dDate, bTimeStamps, oCorrections) Then
            oCorrection = CType(oCorrections(tSymbol.sSymbol), CSymbolCorrection)
            LoadCorrection = Not (oCorrection Is Nothing)
        Else
            LoadCorrection = False
        End If
    End Function

    Public Sub SaveCorrection(ByVal dDate As Date, ByVal bCacheCorr As Boolean, ByVal oCorrection As CSymbolCorrection)
        ' The method 1. Load data. 2. Remove the old quote. 3. Add the quote. 4. Save data
        Dim oFile As FileStream, sFileName As String, nPriceType As enuPriceType
        Dim oStream As MemoryStream, oBuf() As Byte
        Dim bTimeStamps As Boolean, oCorrections As SortedList

        ' Loading
        sFileName = GetCorrectionsFileName(oCorrection.tSymbol.sCountry, oCorrection.tSymbol.nType, bCacheCorr, dDate)
        ' Exclusive open for the whole load, replace and save cycle, as in SaveQuote.
        oFile = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(oCorrection.tSymbol.nType)
        Try
            If oFile.Length > 0 Then
                ReDim oBuf(CInt((oFile.Length - 1)))
                oFile.Read(oBuf, 0, oBuf.Length)
                oStream = New MemoryStream(oBuf)
                Try
                    LoadCorrections(oStream, sFileName, oCorrection.tSymbol.sCountry, oCorrection.tSymbol.nType, bTimeStamps, oCorrections)
                Finally
                    oStream.Close()
                    oStream = Nothing
                End Try

                ' Any existing entry for the symbol is removed so that Add does not throw on the
                ' duplicate key.
                If oCorrections.Contains(oCorrection.tSymbol.sSymbol) Then
                    oCorrections.Remove(oCorrection.tSymbol.sSymbol)
                End If
            Else
                ' A new or empty corrections file defaults to timestamps on, the same as new quote
                ' files.
                bTimeStamps = True
                oCorrections = New SortedList(1)
            End If

            oCorrections.Add(oCorrection.tSymbol.sSymbol, oCorrection)
            SaveCorrections(oFile, nPriceType, bTimeStamps, oCorrections)
        Finally
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing
        End Try
    End Sub

    ' Loads corrections data from a file in the specified folder
    ' Returns False if data file on the specified date is not found

    Public Function LoadCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                                    ByVal bCacheCorr As Boolean, ByVal dDate As Date, _
                                    ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean

        ' A missing file gives an empty list and False, so callers always receive a usable list.
        If Not CorrectionsExists(sCountry, nType, bCacheCorr, dDate) Then
            listCorrections = New SortedList
            LoadCorrections = False
        Else
            Dim sFileName As String, oFile As FileStream, oBuf() As Byte

            sFileName = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
            oFile = OpenFile(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)
            Try
                ' The file is read fully into memory and closed before parsing, keeping the read
                ' lock short.
                ReDim oBuf(CInt(oFile.Length - 1))
                oFile.Read(oBuf, 0, oBuf.Length)
            Finally
                CloseFile(oFile, mbFileLocking)
                oFile = Nothing
            End Try
            Dim oStream = New MemoryStream(oBuf)
            Try
                LoadCorrections = LoadCorrections(oStream, sFileName, sCountry, nType, bTimeStamps, listCorrections)
            Finally
                oStream.Close()
                oStream = Nothing
            End Try
        End If
    End Function

    ' Saves end-of-day corrections to a file in the specified folder
    Public Sub SaveCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, _
                                ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)
        Dim sPath As String, sFileName As String, sTmpFile As String
        Dim nPriceType As enuPriceType

        sPath = GetCorrectionsPath(sCountry, nType)
        ' The corrections folder is created on demand before anything is written.
        If Not DirectoryExists(sPath) Then MkDir(sPath)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        ' The capacity is the header size plus TypeCorrection.Size plus 8 bytes per symbol, where
        ' the size already depends on bTimeStamps; it is only an initial allocation.
        Dim oStream = New MemoryStream(CInt(TypeCorrectionsHeader.Size() + listCorrections.Count * (TypeCorrection.Size(nPriceType, bTimeStamps) + 8)))
        SaveCorrections(oStream, modPrilaVikStorage.SymbolTypeToPriceType(nType), bTimeStamps, listCorrections)


        sFileName = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        sTmpFile = sFileName & "TMP"

        ' Uses the same temp file, lock, delete and rename sequence as the list-level SaveQuotes,
        ' so the target is never left half-written by this method.
        Dim oFile = New FileStream(sTmpFile, FileMode.Create, FileAccess.Write)
        Try
            oFile.Write(oStream.GetBuffer(), 0, CInt(oStream.Length))

            LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFileName)
            oFile.Close()
            RenameFile(sTmpFile, sFileName, enuRenameErrorReaction.AutoRetry)
        Finally
            ' Cleans up a leftover temp file and releases the lock whether or not the rename
            ' succeeded.
            oFile.Close()
            If File.Exists(sTmpFile) Then
                File.Delete(sTmpFile)
            End If
            UnlockFile(sFileName)
            oStream.Close()
        End Try

    End Sub


    Public Sub SaveCorrections(ByVal sFile As String, ByVal nPriceType As enuPriceType, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)
        Dim nLen As Integer

        ' Unlike the path-based overload above, this one adds another 8 bytes per entry when
        ' timestamps are on; the difference affects only the starting buffer size.
        nLen = CInt(TypeCorrectionsHeader.Size() + listCorrections.Count * (TypeCorrection.Size(nPriceType, bTimeStamps) + 8))
        If bTimeStamps Then nLen += listCorrections.Count * Len(CDbl(0))
        Dim oStream As MemoryStream
        oStream = New MemoryStream(nLen)
        SaveCorrections(oStream, nPriceType, bTimeStamps, listCorrections)
        Dim oFile As FileStream
        ' FileMode.Create truncates an existing file; no temp file or lock is used on this path.
        oFile = New FileStream(sFile, FileMode.Create, FileAccess.Write)
        Try
            oFile.Write(oStream.GetBuffer(), 0, CInt(oStream.Length))
        Catch ex As Exception
            Throw ex
        Finally
            oFile.Close()
            oStream.Close()
        End Try
    End Sub


    Public Sub UpdateCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, _
                                                         ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal newCorrections As SortedList)
        Dim sFileName As String, oFile As FileStream, nPriceType As enuPriceType
        Dim oCorrections As SortedList, bCurTimeStamps As Boolean

        ' Loading
        sFileName = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        ' The exclusive open keeps the merge consistent with what is on disk while it runs.
        oFile = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        Try
            ' If DatePosted field is not set, assign it to the current date otherwise it is not saved.
            If oFile.Length > 0 Then
                Dim abBuf(CInt(oFile.Length - 1)) As Byte, oStream As MemoryStream
                oFile.Read(abBuf, 0, abBuf.Length)
                oStream = New MemoryStream(abBuf)
                Try
                    ' bCurTimeStamps starts False here and is set by the load from the file's own
                    ' format.
                    If LoadCorrections(oStream, sFileName, sCountry, nType, bCurTimeStamps, oCorrections) Then
                        ' When the file uses timestamps and the incoming data does not, every
                        ' entry up to nNumCorrections with a posting date on or before 1/1/1900
                        ' takes dDate's date; the caller's correction objects are changed.
                        If bCurTimeStamps And Not bTimeStamps Then
                            For Each oCorrection As CSymbolCorrection In newCorrections.Values
                                Dim nIndex As Integer

                                For nIndex = 0 To oCorrection.nNumCorrections - 1
                                    If oCorrection.atCorrections(nIndex).dDatePosted <= #1/1/1900# Then
                                        oCorrection.atCorrections(nIndex).dDatePosted = dDate.Date
                                    End If
                                Next
                            Next
                        End If
                        ' After a successful load, the file's timestamp flag replaces the
                        ' caller's, so the save keeps the existing format; otherwise the caller's
                        ' flag stands.
                        bTimeStamps = bCurTimeStamps
                    End If
                Finally
                    oStream.Close()
                    oStream = Nothing
                End Try
            Else
                oCorrections = New SortedList
            End If

            ' The file is rewritten only when the merge overload returns True; otherwise it is
            ' left as it was. The current time is passed to the merge.
            If UpdateCorrections(newCorrections, oCorrections, False, Now) Then SaveCorrections(oFile, nPriceType, bTimeStamps, oCorrections)
        Finally
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing
        End Try
    End Sub

End Class
