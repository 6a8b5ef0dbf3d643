' Stores and merges per-country, per-symbol-type binary corrections and splits files, reads and
' writes the text corporate-actions and fundamentals files, hands update files to the symbols
' database, and builds the header lines of fundamentals export files. The binary merges share one
' pattern. Open the file through OpenFile with mbFileLocking and LOCK_TIMEOUT, read it whole into
' a MemoryStream, and parse it with the stream overload of LoadCorrections or LoadSplits. Then
' merge with the list overload of UpdateCorrections or UpdateSplits and write back through
' SaveCorrections or SaveSplits on the same open handle. Table updates depend on
' GetSymbolsDatabase returning a CClientDatabase; most of them still report True when it returns
' Nothing.
Option Strict Off
Option Explicit On

Imports System.Collections.Specialized
Imports System.IO
Imports EldeLin
Imports OSUtility

Partial Public Class CFileDatabase
    Inherits COmniDatabase

#Region "Corrections file"
    ''' <summary>
    ''' Groups the incoming corrections by symbol type and country and merges each group into its
    ''' own corrections file. A group ends whenever an item's type or country differs from the
    ''' previous item's, in the list's key order. For example, with items A(US, stock), B(US,
    ''' stock), C(CA, stock), the US file is written with A and B when C arrives, and the CA file is
    ''' written after the loop. If the key order splits a group, that file is opened, reloaded and
    ''' merged again for each run.
    ''' </summary>
    Public Sub UpdateCorrections(ByVal bCacheCorr As Boolean, ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal oCorrections As SortedList(Of String, CSymbolCorrection))
        Dim sCorrFile As String
        Dim tFile As System.IO.FileStream = Nothing
        Dim tStream As MemoryStream
        Dim abData() As Byte
        Dim nIndex As Integer
        Dim listCorrections As New SortedList
        Dim listCorrFile As SortedList = Nothing
        Dim bExistingTimeStamps As Boolean
        Dim sCountry As String = ""
        ' The -1 starting value makes the first correction always differ from the current group,
        ' so a file is opened before anything is added.
        Dim nSymbolType As EldeLin.enuSymbolType = -1
        Dim ePriceType As enuPriceType
        Dim oCorrection As CSymbolCorrection

        ' With no corrections, the method returns without creating or touching any file.
        If oCorrections Is Nothing OrElse oCorrections.Count = 0 Then Exit Sub

        Try
            For Each oCorrection In oCorrections.Values
                If oCorrection.tSymbol.nType <> nSymbolType Or oCorrection.tSymbol.sCountry <> sCountry Then
                    ' Flushes the previous group. The list overload merges it into the file's
                    ' entries, and the file is rewritten only when that merge reports a change.
                    ' The file keeps timestamps if either the caller asked for them or the file
                    ' already had them.
                    If listCorrections.Count > 0 Then

                        Try
                            If UpdateCorrections(listCorrections, listCorrFile, False, Now) Then SaveCorrections(tFile, ePriceType, bTimeStamps Or bExistingTimeStamps, listCorrFile)
                            listCorrections.Clear()
                        Finally
                            ' The file is closed even if the merge or save throws. Clearing tFile
                            ' stops the outer Catch from closing it a second time.
                            CloseFile(tFile, mbFileLocking) : tFile = Nothing
                        End Try

                    End If

                    nSymbolType = oCorrection.tSymbol.nType
                    ePriceType = SymbolTypeToPriceType(nSymbolType)
                    sCountry = oCorrection.tSymbol.sCountry

                    sCorrFile = GetCorrectionsFileName(sCountry, nSymbolType, bCacheCorr, dDate)
                    ' OpenOrCreate with FileShare.None holds an exclusive lock on the group's file
                    ' for the whole read-merge-write. A missing file is created empty.
                    tFile = OpenFile(sCorrFile, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None, mbFileLocking, LOCK_TIMEOUT)

                    listCorrFile = New SortedList
                    bExistingTimeStamps = False

                    ' A new or empty file skips parsing, so the group merges into an empty list
                    ' and the existing-timestamps flag stays False.
                    If tFile.Length > 0 Then
                        ' The whole file is copied into memory so parsing works on a MemoryStream
                        ' while the locked handle stays open for the later save.
                        ReDim abData(CInt(tFile.Length) - 1)
                        tFile.Read(abData, 0, abData.Length)
                        tStream = New MemoryStream(abData)

                        Try
                            bExistingTimeStamps = False
                            ' Fills listCorrFile with the file's entries and reports through the
                            ' ByRef flag whether the file stores posting timestamps.
                            LoadCorrections(tStream, sCorrFile, sCountry, nSymbolType, bExistingTimeStamps, listCorrFile)
                        Finally
                            tStream.Close() : tStream = Nothing
                        End Try
                    End If
                End If

                ' When the file is timestamped but the caller's data is not, each entry dated on
                ' or before 1 Jan 1900 is given dDate's date, so it can be written in the
                ' timestamped format. This changes the caller's CSymbolCorrection objects in
                ' place.
                If bExistingTimeStamps And Not bTimeStamps Then
                    For nIndex = 0 To oCorrection.nNumCorrections - 1
                        If (oCorrection.atCorrections(nIndex).dDatePosted <= #1/1/1900#) Then
                            oCorrection.atCorrections(nIndex).dDatePosted = dDate.Date
                        End If
                    Next
                End If

                ' Entries are keyed by symbol. SortedList.Add throws if two corrections in one
                ' group share a symbol. The list is cleared after each flush.
                listCorrections.Add(oCorrection.tSymbol.sSymbol, oCorrection)
            Next
        Catch
            If Not tFile Is Nothing Then CloseFile(tFile, mbFileLocking) : tFile = Nothing
            Throw
        End Try

        ' The loop never flushes the last group. tFile, ePriceType and listCorrFile still describe
        ' that group here.
        If listCorrections.Count > 0 Then
            Try
                If UpdateCorrections(listCorrections, listCorrFile, False, Now) Then SaveCorrections(tFile, ePriceType, bTimeStamps Or bExistingTimeStamps, listCorrFile)
            Finally
                CloseFile(tFile, mbFileLocking) : tFile = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads only the corrections file header to report whether the file stores posting timestamps,
    ''' returning False when no file exists. The file is opened directly rather than through
    ''' OpenFile, so no mbFileLocking lock is taken.
    ''' </summary>
    Public Function CorrectionsTimeStamps(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date) As Boolean
        Dim sCorrFile As String
        Dim tFile As System.IO.FileStream
        Dim tReader As System.IO.BinaryReader
        Dim tCorrHeader As TypeCorrectionsHeader

        If Not CorrectionsExists(sCountry, nType, bCacheCorr, dDate) Then
            Return False
        Else
            sCorrFile = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
            tFile = New IO.FileStream(sCorrFile, FileMode.Open)
            tReader = New BinaryReader(tFile, System.Text.Encoding.ASCII)

            Try
                tCorrHeader.FromBinary(tReader)

                ' Headers newer than CORR_FILE_VERSION are rejected. Older versions are accepted.
                If tCorrHeader.nVersion > CORR_FILE_VERSION Then
                    Throw New ApplicationException(sCorrFile & ": Invalid file version (" & CInt(tCorrHeader.nVersion) & "). Possible corrupted file.")
                End If

                Return tCorrHeader.bTimeStamps
            Finally
                tFile.Close() : tFile = Nothing
                tReader.Close() : tReader = Nothing
            End Try
        End If
    End Function
#End Region

    ''' <summary>
    ''' Loads the whole splits file for the symbol's country and type and picks out that symbol's
    ''' entry. The timestamp flag is passed as a literal and discarded. A missing file returns
    ''' False. A symbol absent from the file also returns False, because the non-generic SortedList
    ''' indexer yields Nothing for an unknown key.
    ''' </summary>
    Public Function LoadSplit(ByVal dDate As Date, ByVal bArchive As Boolean, ByVal tSymbol As TypeSymbol, ByVal bDividend As Boolean, ByRef oSplit As CSymbolSplit) As Boolean
        Dim listSplits As SortedList = Nothing

        If Not LoadSplits(tSymbol.sCountry, tSymbol.nType, dDate, bArchive, bDividend, False, listSplits) Then
            Return False
        End If

        oSplit = listSplits(tSymbol.sSymbol)

        Return Not oSplit Is Nothing
    End Function

    ' Save a split
    Public Sub SaveSplit(ByVal dDate As Date, ByVal bArchive As Boolean, ByVal oSplit As CSymbolSplit, ByVal bDividend As Boolean)
        Dim listSplits As SortedList = Nothing
        Dim bTimeStamps As Boolean

        Dim sSplitsFile As String = GetSplitsFileName(oSplit.tSymbol.sCountry, oSplit.tSymbol.nType, dDate, bArchive, bDividend)
        Dim tFile As System.IO.FileStream = OpenFile(sSplitsFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Try
            If tFile.Length > 0 Then
                Dim abData(CInt(tFile.Length) - 1) As Byte
                tFile.Read(abData, 0, abData.Length)
                Dim tStream As New MemoryStream(abData)

                Try
                    LoadSplits(tStream, sSplitsFile, oSplit.tSymbol.sCountry, oSplit.tSymbol.nType, bTimeStamps, listSplits)
                Finally
                    tStream.Close() : tStream = Nothing
                End Try

                ' The old entry is removed first because SortedList.Add throws on a duplicate key.
                If listSplits.Contains(oSplit.tSymbol.sSymbol) Then listSplits.Remove(oSplit.tSymbol.sSymbol)
            Else
                ' A new or empty file is always written with timestamps on.
                bTimeStamps = True
                listSplits = New SortedList(1)
            End If

            listSplits.Add(oSplit.tSymbol.sSymbol, oSplit)
            SaveSplits(tFile, bTimeStamps, listSplits)
        Finally
            CloseFile(tFile, mbFileLocking) : tFile = Nothing
        End Try

    End Sub

#Region "Splits file"
    ''' <summary>
    ''' Returns the file's splits and its timestamp flag. When the file is missing, it hands back an
    ''' empty list and False, so callers never receive Nothing from this path. The file is locked
    ''' for shared reading only while its bytes are copied. Parsing runs from memory after the file
    ''' is closed.
    ''' </summary>
    Public Function LoadSplits(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean, ByRef bTimeStamps As Boolean, _
                               ByRef listSplits As SortedList) As Boolean
        Dim sSplitsFile As String
        Dim tFile As System.IO.FileStream
        Dim tStream As MemoryStream
        Dim abData() As Byte

        If Not SplitsExists(sCountry, nType, dDate, bArchive, bDividends) Then
            listSplits = New SortedList
            Return False
        Else
            sSplitsFile = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
            tFile = OpenFile(sSplitsFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, mbFileLocking, LOCK_TIMEOUT)

            Try
                ' For a zero-length file this allocates an empty array, and the stream overload
                ' decides the result.
                ReDim abData(CInt(tFile.Length) - 1)
                tFile.Read(abData, 0, abData.Length)
            Finally
                CloseFile(tFile, mbFileLocking) : tFile = Nothing
            End Try

            tStream = New MemoryStream(abData)

            Try
                Return LoadSplits(tStream, sSplitsFile, sCountry, nType, bTimeStamps, listSplits)
            Finally
                tStream.Close() : tStream = Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Rewrites a whole splits file from listSplits, creating the country/type folder first if
    ''' needed. The content is built in memory, written to a temporary file, and then moved over the
    ''' target.
    ''' </summary>
    Public Sub SaveSplits(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean, ByVal bTimeStamps As Boolean, ByVal listSplits As SortedList)
        Dim sSplitsPath As String
        Dim sSplitsFile As String
        Dim sTempFile As String
        Dim tFile As System.IO.FileStream
        Dim tStream As MemoryStream

        sSplitsPath = GetSplitsPath(sCountry, nType)
        If Not DirectoryExists(sSplitsPath) Then
            MkDir(sSplitsPath)
        End If

        ' This is only an initial capacity: a header plus one record and 8 extra bytes per symbol.
        ' The MemoryStream grows if the real output is larger.
        tStream = New MemoryStream(TypeSplitsHeader.Size + listSplits.Count * (TypeSplit.Size(bTimeStamps) + 8))
        SaveSplits(tStream, bTimeStamps, listSplits)

        sSplitsFile = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
        ' The temporary file sits beside the target, with "TMP" appended to the full file name.
        sTempFile = sSplitsFile + "TMP"

        tFile = New System.IO.FileStream(sTempFile, FileMode.Create, FileAccess.Write)
        Try
            ' GetBuffer can return an array longer than the content, so only Length bytes are
            ' written.
            tFile.Write(tStream.GetBuffer, 0, CInt(tStream.Length))

            ' The target is locked and deleted, then the temporary file is closed so it can be
            ' renamed into place.
            LockFile(sSplitsFile, FileShare.None, LOCK_TIMEOUT)
            IO.File.Delete(sSplitsFile)
            tFile.Close()
            RenameFile(sTempFile, sSplitsFile, 3)
        Finally
            ' Closing an already closed FileStream does nothing. If the rename did not happen, the
            ' leftover temporary file is removed, and the lock on the target is always released.
            tFile.Close()
            If IO.File.Exists(sTempFile) Then IO.File.Delete(sTempFile)
            UnlockFile(sSplitsFile)
            tStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Merges newSplits into the existing splits file while holding an exclusive lock. The file is
    ''' rewritten only when the list overload of UpdateSplits reports a change.
    ''' </summary>
    Public Sub UpdateSplits(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean, ByVal bTimeStamps As Boolean, ByVal newSplits As SortedList)
        Dim listSplits As SortedList = Nothing
        Dim bExistingTimeStamps As Boolean
        Dim sSplitsFile As String = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
        Dim tFile As System.IO.FileStream = OpenFile(sSplitsFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Try
            If tFile.Length > 0 Then
                Dim abData(CInt(tFile.Length) - 1) As Byte
                tFile.Read(abData, 0, abData.Length)
                Dim tStream As New MemoryStream(abData)

                Try
                    If LoadSplits(tStream, sSplitsFile, sCountry, nType, bExistingTimeStamps, listSplits) Then
                        ' As with corrections, undated entries (on or before 1 Jan 1900) in the
                        ' caller's splits get dDate's date when the file is timestamped and the
                        ' caller's data is not. This changes the caller's objects.
                        If bExistingTimeStamps And Not bTimeStamps Then
                            For Each oSplit As CSymbolSplit In newSplits.Values
                                For nIndex As Integer = 0 To oSplit.nNumSplits - 1
                                    If (oSplit.atSplits(nIndex).dDatePosted <= #1/1/1900#) Then
                                        oSplit.atSplits(nIndex).dDatePosted = dDate.Date
                                    End If
                                Next
                            Next
                        End If

                        ' After a successful parse, the file's own flag overrides the caller's, so
                        ' the rewrite keeps the format already on disk.
                        bTimeStamps = bExistingTimeStamps
                    End If
                Finally
                    tStream.Close() : tStream = Nothing
                End Try
            Else
                ' A new or empty file starts from an empty list and keeps the caller's timestamp
                ' flag.
                listSplits = New SortedList
            End If

            If UpdateSplits(newSplits, listSplits, False, Now) Then SaveSplits(tFile, bTimeStamps, listSplits)
        Finally
            CloseFile(tFile, mbFileLocking) : tFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the splits file header to report its timestamp flag, returning False when the
    ''' file does not exist. No mbFileLocking lock is taken.
    ''' </summary>
    Public Function SplitsTimeStamps(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As Boolean
        Dim sSplitsFile As String
        Dim tFile As System.IO.FileStream
        Dim tReader As System.IO.BinaryReader
        Dim tSplitsHeader As TypeSplitsHeader

        If Not SplitsExists(sCountry, nType, dDate, bArchive, bDividends) Then
            Return False
        Else
            sSplitsFile = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
            tFile = New IO.FileStream(sSplitsFile, FileMode.Open)
            tReader = New BinaryReader(tFile, System.Text.Encoding.ASCII)

            Try
                tSplitsHeader.FromBinary(tReader)

                ' Headers newer than SPLITS_FILE_VERSION are rejected. Older versions are
                ' accepted.
                If tSplitsHeader.nVersion > SPLITS_FILE_VERSION Then
                    Throw New ApplicationException(sSplitsFile & ": Invalid file version (" & CInt(tSplitsHeader.nVersion) & "). Possible corrupted file.")
                End If

                Return tSplitsHeader.bTimeStamps
            Finally
                tFile.Close() : tFile = Nothing
                tReader.Close() : tReader = Nothing
            End Try
        End If
    End Function
#End Region

    ''' <summary>
    ''' Returns the whole corporate-actions text for the date. A missing file gives an empty string
    ''' and False, and an existing but empty file also returns False.
    ''' </summary>
    Public Function LoadCorporateActions(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByRef sCAData As String) As Boolean
        Dim sCAFile As String = GetCorporateActionsFileName(sCountry, nType, dDate)
        Dim tReader As StreamReader

        If Not IO.File.Exists(sCAFile) Then
            sCAData = String.Empty
            Return False
        Else
            tReader = New StreamReader(sCAFile)
            Try
                sCAData = tReader.ReadToEnd()
            Finally
                tReader.Close()
            End Try
            Return Not sCAData Is Nothing AndAlso sCAData.Length > 0
        End If
    End Function

    ''' <summary>
    ''' Replaces the corporate-actions file for the date with sCAData, deleting any previous file
    ''' first.
    ''' </summary>
    Public Sub SaveCorporateActions(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal sCAData As String)
        Dim sCAFile As String = GetCorporateActionsFileName(sCountry, nType, dDate)
        If IO.File.Exists(sCAFile) Then IO.File.Delete(sCAFile)
        Dim tWriter = New StreamWriter(sCAFile)
        Try
            tWriter.Write(sCAData)
        Finally
            tWriter.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Same replacement as SaveCorporateActions, but it targets the file name given by
    ''' GetCorporateActionsFileNameV2.
    ''' </summary>
    Public Sub SaveCorporateActionsV2(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal sCAData As String)
        Dim sCAFile As String = GetCorporateActionsFileNameV2(sCountry, nType, dDate)
        If IO.File.Exists(sCAFile) Then IO.File.Delete(sCAFile)
        Dim tWriter = New StreamWriter(sCAFile)
        Try
            tWriter.Write(sCAData)
        Finally
            tWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Applies the date's corporate-actions file as a symbol-information update. Any rename records
    ''' produced are thrown away.
    ''' </summary>
    Public Function UpdateCorporateActions(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal dUpdateDate As Date, ByVal bRemoveProcessedCommand As Boolean) As Boolean
        Dim sInfoFile As String = GetCorporateActionsFileName(sCountry, nType, dDate)
        Dim atRenameRecs() As TypeRenameRec = Nothing
        Dim nNumRenameRecs As Integer = 0
        Return UpdateSymbolInformation(sCountry, nType, sInfoFile, dUpdateDate, bRemoveProcessedCommand, atRenameRecs, nNumRenameRecs)
    End Function

    ''' <summary>
    ''' Returns False when the info file is missing. When no symbols database is found, the function
    ''' reaches its end without a Return, so it yields False. Otherwise it returns the database's
    ''' own result.
    ''' </summary>
    Public Function UpdateDatabaseDefinition(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sInfoFile As String, ByVal bCheckOnly As Boolean) As Boolean
        If Not IO.File.Exists(sInfoFile) Then Return False

        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            Return oDB.UpdateDatabaseDefinition(sInfoFile, bCheckOnly)
        End If
    End Function

    ''' <summary>
    ''' Returns True whenever the SQL file exists, whether or not a database was found to run it.
    ''' </summary>
    Public Function ProcessSQLCommands(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sSQLFile As String) As Boolean
        If Not IO.File.Exists(sSQLFile) Then Return False

        Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            oDB.ProcessSQLCommands(sSQLFile)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the fundamentals file for the date to the symbols table.
    ''' </summary>
    Public Function UpdateFundamentals(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date) As Boolean
        Dim sInfoFile As String
        sInfoFile = GetFundamentalsFileName(sCountry, nType, dDate)
        Return UpdateFundamentalInformation(sCountry, nType, sInfoFile)
    End Function

    ''' <summary>
    ''' Loads the info file into the "Symbols" table with the flag False. The names of the updated
    ''' fields are collected into a local collection and then discarded. The call is timed from the
    ''' start ticks through TraceTiming.
    ''' </summary>
    Public Function UpdateFundamentalInformation(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sInfoFile As String) As Boolean
        Dim tColFieldsUpdated As New StringCollection
        Dim oDB As CClientDatabase
        Dim lStartTime As Long

        If Not IO.File.Exists(sInfoFile) Then Return False
        oDB = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            lStartTime = Now.Ticks
            oDB.UpdateTableDataDAO(sInfoFile, "Symbols", False, tColFieldsUpdated)
            TraceTiming(lStartTime, "UpdateTableData for Fundamentals took ")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies a fundamentals history file through the generic table loader and times the call. It
    ''' returns True once the file exists, even without a database.
    ''' </summary>
    Public Function UpdateFundamentalHistory(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sHistoryFile As String) As Boolean
        Dim tColFieldsUpdated As New StringCollection
        Dim oDB As CClientDatabase
        Dim lStartTime As Long

        If Not IO.File.Exists(sHistoryFile) Then Return False
        oDB = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            lStartTime = Now.Ticks
            oDB.UpdateTableDataGenericDAO(sHistoryFile, tColFieldsUpdated)
            TraceTiming(lStartTime, "UpdateTableDataDAO for Fundamentals History took ")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Same as the fundamentals update, except that the flag is True and the updated field names
    ''' are passed back to the caller in colFieldsUpdated.
    ''' </summary>
    Public Function UpdateSubscriptionsData(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sInfoFile As String, ByRef colFieldsUpdated As StringCollection) As Boolean
        Dim oDB As CClientDatabase
        Dim lStartTime As Long

        If Not IO.File.Exists(sInfoFile) Then Return False
        oDB = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            lStartTime = Now.Ticks
            oDB.UpdateTableDataDAO(sInfoFile, "Symbols", True, colFieldsUpdated)
            TraceTiming(lStartTime, "Update pattern scans data took ")
        End If

        Return True
    End Function

    ''' <summary>
    ''' Loads an arbitrary update file through the generic loader, returns the updated field names,
    ''' and traces the timing with the file name.
    ''' </summary>
    Public Function UpdateGenericData(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sUpdateFile As String, ByRef colFieldsUpdated As StringCollection) As Boolean
        Dim oDB As CClientDatabase
        Dim lStartTime As Long

        If Not IO.File.Exists(sUpdateFile) Then Return False
        oDB = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            lStartTime = Now.Ticks
            oDB.UpdateTableDataGeneric(sUpdateFile, colFieldsUpdated)
            TraceTiming(lStartTime, String.Format("{0}: Update generic data took ", sUpdateFile))
        End If

        Return True
    End Function

    ''' <summary>
    ''' Lets the symbols database apply the info file. Rename records and their count come back
    ''' through the ByRef arguments. It returns True once the file exists, even if no database was
    ''' found.
    ''' </summary>
    Public Function UpdateSymbolInformation(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal sInfoFile As String, ByVal dUpdateDate As Date, ByVal bRemoveProcessedCommand As Boolean, ByRef atRenameRecs() As TypeRenameRec, ByRef nNumRenameRecs As Integer) As Boolean
        Dim oDB As CClientDatabase

        If Not IO.File.Exists(sInfoFile) Then Return False
        oDB = GetSymbolsDatabase(sCountry, nType)
        If Not oDB Is Nothing Then
            oDB.UpdateSymbolInfo(sInfoFile, dUpdateDate, bRemoveProcessedCommand, atRenameRecs, nNumRenameRecs)
        End If

        Return True
    End Function

    Public Function LoadFundamentals(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean
        Dim sFunData As String = Nothing
        LoadFundamentals(sCountry, nType, dDate, sFunData)
    End Function

    ''' <summary>
    ''' Reads the date's fundamentals file as text through LoadDataFile.
    ''' </summary>
    Public Function LoadFundamentals(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByRef sFunData As String) As Boolean
        Dim sFunFile As String
        sFunFile = GetFundamentalsFileName(sCountry, nType, dDate)
        Return LoadDataFile(sFunFile, sFunData)
    End Function

    ''' <summary>
    ''' Reads the date's fundamentals history file as text through LoadDataFile.
    ''' </summary>
    Public Function LoadFundamentalsHistory(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByRef sFunHistData As String) As Boolean
        Dim sFunFile As String
        sFunFile = GetFundamentalsHistoryFileName(sCountry, nType, dDate)
        Return LoadDataFile(sFunFile, sFunHistData)
    End Function

    ''' <summary>
    ''' Returns the whole file as text. A missing file is logged and gives an empty string and
    ''' False. An existing but empty file also returns False.
    ''' </summary>
    Public Function LoadDataFile(ByVal sFileName As String, ByRef sData As String) As Boolean
        Dim tReader As StreamReader

        If Not System.IO.File.Exists(sFileName) Then
            sData = ""
            LogMsg("LoadDataFile", " {0}: No Data File for this date.", sFileName)
            Return False
        Else
            tReader = New StreamReader(sFileName)
            Try
                sData = tReader.ReadToEnd()
            Finally
                tReader.Close()
            End Try
            Return Not sData Is Nothing AndAlso sData.Length > 0
        End If
    End Function

    ''' <summary>
    ''' Copies an external file into the fundamentals folder, naming it from the date and
    ''' FUNDAMENTAL_EXT under msRootPath. If the source file is missing, the old target is still
    ''' deleted and nothing replaces it.
    ''' </summary>
    Public Sub SaveFundamentalsFile(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal sFundamentalFile As String)

        Dim sFunFile As String

        sFunFile = GetFundamentalsPath(msRootPath, sCountry, nType) + "\" + DateToFile(dDate) + FUNDAMENTAL_EXT

        If System.IO.File.Exists(sFunFile) Then IO.File.Delete(sFunFile)
        If System.IO.File.Exists(sFundamentalFile) Then IO.File.Copy(sFundamentalFile, sFunFile)

    End Sub

    ''' <summary>
    ''' Replaces the date's fundamentals file with the given text, deleting any previous file first.
    ''' </summary>
    Public Sub SaveFundamentals(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, ByVal dDate As Date, ByVal sFunData As String)
        Dim sFunFile As String = GetFundamentalsFileName(sCountry, nType, dDate)
        If System.IO.File.Exists(sFunFile) Then IO.File.Delete(sFunFile)
        Dim tWriter = New StreamWriter(sFunFile)
        Try
            tWriter.Write(sFunData)
        Finally
            tWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Compares two field values by their string forms, so 5 as an Int32 and "5" count as equal.
    ''' When exactly one side is DBNull the values differ, and when both are DBNull they match.
    ''' </summary>
    Public Function AreDifferentDBValues(ByVal oNewField As Object, ByVal oOldField As Object) As Boolean
        Dim sNewValue As String = oNewField.ToString
        Dim sOldValue As String = oOldField.ToString

        If IsDBNull(oNewField) Or IsDBNull(oOldField) Then
            Return IsDBNull(oNewField) Xor IsDBNull(oOldField)
        Else
            Return (sNewValue.CompareTo(sOldValue) <> 0)
        End If
    End Function

    ''' <summary>
    ''' Replaces a DBNull new value with a placeholder chosen by the old value's type. Dates become
    ''' 1 Jan 1900 via ServerDateFormatToUS. Strings, or an old value that is also DBNull, become
    ''' "*". Boolean and the listed numeric types become Integer 0. Any other type, Double included,
    ''' throws. Non-null values are left unchanged.
    ''' </summary>
    Public Sub ConvertNullToDefaultValue(ByRef oNewField As Object, ByVal oOldField As Object)
        If IsDBNull(oNewField) Then
            Select Case True
                Case oOldField.GetType().Equals(GetType(System.DateTime))
                    oNewField = ServerDateFormatToUS(Convert.ToDateTime("1/1/1900"))

                Case oOldField.GetType().Equals(GetType(System.String)) OrElse oOldField.GetType().Equals(GetType(System.DBNull))
                    oNewField = "*"

                Case oOldField.GetType().Equals(GetType(System.Boolean)) OrElse _
                    oOldField.GetType().Equals(GetType(System.Int64)) OrElse _
                    oOldField.GetType().Equals(GetType(System.Int32)) OrElse _
                    oOldField.GetType().Equals(GetType(System.Int16)) OrElse _
                    oOldField.GetType().Equals(GetType(System.Single)) OrElse _
                    oOldField.GetType().Equals(GetType(System.Decimal))
                    oNewField = 0

                Case Else
                    Throw New ApplicationException(TL("ConvertNullToValue: Data type not handled [%1]", oOldField.GetType().ToString()))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Applies the same placeholders but picks them from the column's declared DataType, so a
    ''' DBNull old value plays no part. Unlisted types throw.
    ''' </summary>
    Public Sub ConvertNullToDefaultValue(ByRef oNewField As Object, ByVal oColumn As DataColumn)
        If IsDBNull(oNewField) Then
            Select Case True
                Case oColumn.DataType.Equals(GetType(System.DateTime))
                    oNewField = ServerDateFormatToUS(Convert.ToDateTime("1/1/1900"))

                Case oColumn.DataType.Equals(GetType(System.String))
                    oNewField = "*"

                Case oColumn.DataType.Equals(GetType(System.Boolean)) OrElse _
                    oColumn.DataType.Equals(GetType(System.Int64)) OrElse _
                    oColumn.DataType.Equals(GetType(System.Int32)) OrElse _
                    oColumn.DataType.Equals(GetType(System.Int16)) OrElse _
                    oColumn.DataType.Equals(GetType(System.Single)) OrElse _
                    oColumn.DataType.Equals(GetType(System.Decimal))
                    oNewField = 0

                Case Else
                    Throw New ApplicationException(TL("ConvertNullToValue: Data type not handled [%1]", oColumn.DataType.ToString()))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writable string columns get "*" for Nothing, DBNull or an empty string. Read-only and
    ''' non-string columns are left as they are.
    ''' </summary>
    Public Sub CheckEmptyStringField(ByVal oColumn As System.Data.DataColumn, ByRef oDBField As Object)
        If Not oColumn.ReadOnly Then
            If oColumn.DataType Is GetType(System.String) Then
                If oDBField Is Nothing OrElse IsDBNull(oDBField) OrElse CType(oDBField, String).Length = 0 Then
                    oDBField = "*"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a fundamentals export header: a version line ("2010.1" for generic files, "2005.1"
    ''' otherwise), the table info line for generic files, then one pipe-separated descriptor per
    ''' column. The name, SQL type and length arrays are read in the same order as dccColumns. Codes
    ''' come from the runtime type of the row's value. For example, a 10-character string Symbol and
    ''' a Double Price give "Operation:S:1|Symbol:S:10|Price:N:".
    ''' </summary>
    Public Sub SaveFundamentalsHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal oWriter As StreamWriter, ByVal asColumnNames() As String, ByVal asColumnTypes() As String, ByVal asColumnLen() As Integer, ByVal drRow As DataRow, ByVal dccColumns As DataColumnCollection)
        Dim nCol As Integer
        Dim sBuffer As String = ""
        Dim dcColumn As DataColumn

        oWriter.WriteLine("Version=" & IIf(bGenericFile, "2010.1", "2005.1"))
        If bGenericFile Then oWriter.WriteLine(sTableInfo)

        sBuffer = sBuffer & "Operation:S:1|"

        For Each dcColumn In dccColumns
            sBuffer = sBuffer & asColumnNames(nCol).ToString

            Select Case True
                Case drRow(dcColumn).GetType().Equals(GetType(System.Boolean))
                    sBuffer = sBuffer & ":B:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.DateTime))
                    sBuffer = sBuffer & ":D:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.String))
                    sBuffer = sBuffer & ":S:" + asColumnLen(nCol).ToString
                Case drRow(dcColumn).GetType().Equals(GetType(System.Int64))
                    sBuffer = sBuffer & ":L:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.Int32))
                    sBuffer = sBuffer & ":I:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.Int16))
                    sBuffer = sBuffer & ":I:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.Double))
                    sBuffer = sBuffer & ":N:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.Single))
                    sBuffer = sBuffer & ":F:"
                Case drRow(dcColumn).GetType().Equals(GetType(System.Decimal))
                    sBuffer = sBuffer & ":N:"
                ' A null value has no usable runtime type, so the code falls back to the SQL type
                ' name. Only "bigint", "int" and "real" map to a code, and any other type is
                ' logged and written as X.
                Case drRow(dcColumn).GetType().Equals(GetType(System.DBNull))
                    If asColumnTypes(nCol).CompareTo("bigint") = 0 Then
                        sBuffer = sBuffer & ":L:"
                    ElseIf asColumnTypes(nCol).CompareTo("int") = 0 Then
                        sBuffer = sBuffer & ":I:"
                    ElseIf asColumnTypes(nCol).CompareTo("real") = 0 Then
                        sBuffer = sBuffer & ":F:"
                    Else
                        LogMsg("SaveFundamentalsHeader", TL("[%1] Not valid type", asColumnTypes(nCol)))
                        sBuffer = sBuffer & ":X:"
                    End If
                Case Else
                    LogMsg("SaveFundamentalsHeader", TL("[%1] Not valid type", asColumnTypes(nCol)))
                    sBuffer = sBuffer & ":X:"
            End Select

            sBuffer = sBuffer & "|"
            nCol = nCol + 1
        Next

        ' Removes the trailing pipe. The buffer always holds at least the Operation descriptor, so
        ' it is never empty here.
        sBuffer = sBuffer.Substring(0, sBuffer.Length - 1)
        oWriter.WriteLine(sBuffer)
    End Sub

    ''' <summary>
    ''' Writes the header from the key list and the column definitions: the key descriptors first,
    ''' then every non-key column. String keys and columns take their length from the column's
    ''' MaxLength. For example, key Symbol of type "S" with MaxLength 12 and a Single column Eps
    ''' give "Operation:S:1|Symbol:S:12|Eps:F:". Unlike the row overload, unknown types throw
    ''' instead of being logged.
    ''' </summary>
    Public Sub SaveFundamentalsHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal asKeys() As String, ByVal asKeyType() As String, ByVal oWriter As StreamWriter, ByVal dccColumns As DataColumnCollection)
        Dim sBuffer As String = ""
        Dim dcColumn As DataColumn
        Dim nKeyCol As Integer

        oWriter.WriteLine("Version=" & IIf(bGenericFile, "2010.1", "2005.1"))
        If bGenericFile Then oWriter.WriteLine(sTableInfo)

        sBuffer = "Operation:S:1|"

        ' Without key types, only the first key is written, always as a string. Any other keys are
        ' still left out of the column pass below.
        If Not asKeyType Is Nothing Then
            For nKeyCol = 0 To asKeys.Length - 1
                If asKeyType(nKeyCol) = "S" Then
                    sBuffer = sBuffer & asKeys(nKeyCol) & ":S:" & dccColumns(asKeys(nKeyCol)).MaxLength & "|"
                Else
                    sBuffer = sBuffer & asKeys(nKeyCol) & ":" & asKeyType(nKeyCol) & "|"
                End If
            Next
        Else
            sBuffer = sBuffer & asKeys(0) & ":S:" & dccColumns(asKeys(0)).MaxLength & "|"
        End If

        For Each dcColumn In dccColumns
            ' Key columns were already written above, so they are skipped here to avoid listing
            ' them twice.
            If Not IsKeyColumn(dcColumn.ColumnName, asKeys) Then
                sBuffer = sBuffer & dcColumn.ColumnName
                Select Case True
                    Case dcColumn.DataType.Equals(GetType(System.Boolean))
                        sBuffer = sBuffer & ":B:"
                    Case dcColumn.DataType.Equals(GetType(System.DateTime))
                        sBuffer = sBuffer & ":D:"
                    Case dcColumn.DataType.Equals(GetType(System.String))
                        sBuffer = sBuffer & ":S:" + dcColumn.MaxLength.ToString
                    Case dcColumn.DataType.Equals(GetType(System.Int64))
                        sBuffer = sBuffer & ":N:"
                    Case dcColumn.DataType.Equals(GetType(System.Int32))
                        sBuffer = sBuffer & ":I:"
                    Case dcColumn.DataType.Equals(GetType(System.Int16))
                        sBuffer = sBuffer & ":I:"
                    Case dcColumn.DataType.Equals(GetType(System.Single))
                        sBuffer = sBuffer & ":F:"
                    Case dcColumn.DataType.Equals(GetType(System.Decimal))
                        sBuffer = sBuffer & ":F:"
                    Case dcColumn.DataType.Equals(GetType(System.Double))
                        sBuffer = sBuffer & ":N:"
                    Case dcColumn.DataType.Equals(GetType(System.DBNull))
                        Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString()))
                    Case Else
                        Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString()))
                End Select
                sBuffer = sBuffer & "|"
            End If
        Next

        ' Removes the trailing pipe. The Operation descriptor guarantees the buffer is not empty.
        sBuffer = sBuffer.Substring(0, sBuffer.Length - 1)
        oWriter.WriteLine(sBuffer)
    End Sub
End Class
