' Keeps cross-machine file locks in an OpenFiles.INI file next to each locked file. It also caches
' split and dividend data files for each symbol type, passes file-request and corruption records
' on to per-country symbol databases, and adjusts price bars for splits and dividends. LockFile,
' UnlockFile and UnlockAllFiles each read and rewrite one INI entry per file; BuildShareString
' builds that entry's value (machine names, a share code and a timestamp) and ParseShareString
' reads it back. LoadSplitFiles and LoadDividendFiles refresh date-keyed lists of CCachedFile
' inside the CCachedData for a symbol type. The apply methods read those lists, looked up by
' SymbolTypeToFileType of the symbol's type, and do nothing when no cache exists under that key.
Imports EldeLin
Imports OSUtility.modConstants
Imports OSUtility.modStringUtils
Imports OSUtility.modDBUtils
Imports System.IO
Imports OSUtility
Imports OSVBA.OSVBAUtils
Imports OSVendorUtils.FileLock


Partial Public Class CFileDatabase
    Inherits COmniDatabase

#Region "File lock implementations"
    ''' <summary>
    ''' Holds one loaded data file in the cache, together with the country, symbol type and file
    ''' type it was loaded for, so that it can be written back with the same keys.
    ''' </summary>
    Private Class CCachedFile
        Private msCountry As String
        Private mnSymbolType As enuSymbolType
        Private mnFileType As enuFileType
        ''' <summary>
        ''' Filled by LoadData before this object is built; its colData holds the file's entries
        ''' keyed by symbol, which the apply methods look up.
        ''' </summary>
        Private mtFileInfo As TypeFileInfo
        Public Sub New(ByVal sCountry As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByVal nFileType As enuFileType, _
                        ByVal tFileInfo As TypeFileInfo)
            msCountry = sCountry
            mnSymbolType = nSymbolType
            mnFileType = nFileType
            mtFileInfo = tFileInfo
        End Sub
        Public ReadOnly Property Data() As SortedList
            Get
                Return mtFileInfo.colData
            End Get
        End Property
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
        Public ReadOnly Property Archive() As Boolean
            Get
                Return mtFileInfo.bArchive
            End Get
        End Property
        ''' <summary>
        ''' Writes the cached contents back through SaveData, using the keys and flags captured at
        ''' construction; the caller's database supplies the storage.
        ''' </summary>
        Public Sub Save(ByVal oDB As CFileDatabase)
            oDB.SaveData(mnFileType, msCountry, mnSymbolType, mtFileInfo.dFileDate, _
                    mtFileInfo.bArchive, mtFileInfo.bTimeStamps, mtFileInfo.colData)
        End Sub
    End Class

    ''' <summary>
    ''' Polls the INI entry every 10 ms until it takes the lock or nTimeout milliseconds pass. The
    ''' loop condition is tested after the first pass, so a timeout of 0 still makes one attempt.
    ''' With nTimeout = 500 there are at most about 50 tries, then a CNSException with enuTIMEOUT
    ''' reports the last holder and the trial count.
    ''' </summary>
    Public Shared Sub LockFile(ByVal sPath As String, _
                            ByVal nShare As FileShare, _
                            ByVal nTimeout As Integer)
        Dim nTrialCount As Integer
        Dim sLockedBy As String = Nothing
        Dim dtStart As DateTime = Date.Now
        Dim tTimeout As TimeSpan = TimeSpan.FromMilliseconds(nTimeout)
        Dim oFile As New FileInfo(sPath)
        Dim dTimeStamp As Date
        Dim nPrevShareType As System.IO.FileShare
        Dim asMachines() As String
        Do
            Try
                sLockedBy = LoadStringFromIni(oFile.DirectoryName & "\OpenFiles.INI", _
                                        "OpenFiles", oFile.Name, "")
                ' An empty entry means nobody holds the file, so this machine claims it alone with
                ' the requested share mode and the current time.
                If sLockedBy.Length = 0 Then
                    ' Previously unlocked
                    WPPS("OpenFiles", oFile.Name, _
                                    BuildShareString(Nothing, nShare, Now), _
                                    oFile.DirectoryName & "\OpenFiles.INI")
                    Exit Sub
                Else
                    ' Already locked
                    ParseShareString(sLockedBy, asMachines, nPrevShareType, dTimeStamp)
                    ' An entry whose timestamp is more than 120 seconds old is taken over, so a
                    ' machine that died while holding a lock cannot block others forever.
                    If DateDiff(DateInterval.Second, dTimeStamp, Now) > 120 Then
                        ' Unlock by timeout
                        LogMsg("LockFile", "{0} unlocked because it was kept locked too long by {1}", _
                                sPath, sLockedBy)
                        WPPS("OpenFiles", oFile.Name, _
                                BuildShareString(Nothing, nShare, Now), _
                                oFile.DirectoryName & "\OpenFiles.INI")
                        Exit Sub
                    ElseIf nPrevShareType = IO.FileShare.Read AndAlso nShare = IO.FileShare.Read Then
                        ' ShareRead and it was previously locked ShareRead
                        AddThisMachineToShare(asMachines)
                        WPPS("OpenFiles", oFile.Name, _
                                        BuildShareString(asMachines, nShare, Now), _
                                        oFile.DirectoryName & "\OpenFiles.INI")
                        Exit Sub
                    Else
                        ' Any other combination, for example Write against Read or Read against
                        ' Write, counts as a failed trial and waits for the next pass.
                        nTrialCount += 1
                    End If
                End If
            Catch ioex As IOException
                NSLogException(ioex)
                nTrialCount += 1
            End Try
            System.Threading.Thread.Sleep(10)
        Loop While tTimeout >= Date.Now.Subtract(dtStart)
        Throw New CNSException(enuNSError.enuTIMEOUT, _
                        String.Format("Lock {0} timeout. Locket By={1}, NumTrials={2}", _
                                    sPath, sLockedBy, nTrialCount))
    End Sub

    ''' <summary>
    ''' Removes only this machine from the file's entry. When other readers remain, the entry is
    ''' rewritten with their names, the same share type and a fresh timestamp; if there is no entry,
    ''' nothing happens.
    ''' </summary>
    Public Shared Sub UnlockFile(ByVal sPath As String)
        Dim oFile As New FileInfo(sPath)
        Dim sPrevValue As String
        sPrevValue = LoadStringFromIni(oFile.DirectoryName & "\OpenFiles.INI", _
                                "OpenFiles", oFile.Name, "")
        If sPrevValue.Length = 0 Then Exit Sub
        Dim asMachines() As String
        Dim nShareType As System.IO.FileShare
        Dim dTimeStamp As Date
        ParseShareString(sPrevValue, asMachines, nShareType, dTimeStamp)
        RemoveThisMachineFromShare(asMachines)
        ' RemoveThisMachineFromShare leaves a zero-length array when this machine was the only
        ' holder, and that case clears the entry by writing 0 in place of a share string.
        If asMachines.Length = 0 Then
            ' Unlock the file if no machines left
            WPPS("OpenFiles", oFile.Name, 0, _
                            oFile.DirectoryName & "\OpenFiles.INI")
        Else
            WPPS("OpenFiles", oFile.Name, _
                            BuildShareString(asMachines, nShareType, Now), _
                            oFile.DirectoryName & "\OpenFiles.INI")
        End If
    End Sub

    ''' <summary>
    ''' Takes a directory, not a file, and goes through every entry in its OpenFiles.INI. It drops
    ''' this machine from each entry and clears entries left with no machines. Entries still held by
    ''' others keep their old timestamp, so the staleness check in LockFile still ages them.
    ''' </summary>
    Public Shared Sub UnlockAllFiles(ByVal sPath As String)
        Dim sFile, sLockedBy As String
        Dim lstLockedFiles As SortedList = LoadSectionFromIni(sPath & "\OpenFiles.INI", _
                        "OpenFiles")
        Dim asMachines() As String
        Dim nShare As IO.FileShare
        Dim dTimeStamp As DateTime
        For i As Integer = 0 To lstLockedFiles.Count - 1
            sFile = CStr(lstLockedFiles.GetKey(i))
            sLockedBy = CStr(lstLockedFiles.GetByIndex(i))
            ParseShareString(sLockedBy, asMachines, nShare, dTimeStamp)
            RemoveThisMachineFromShare(asMachines)
            If asMachines.Length = 0 Then
                LogMsg("UnlockAllFiles", "Unlocked the file {0}, locked by {1}", _
                        sFile, sLockedBy)
                WPPS("OpenFiles", sFile, 0, sPath & "\OpenFiles.INI")
            Else
                sLockedBy = BuildShareString(asMachines, nShare, dTimeStamp)
                WPPS("OpenFiles", sFile, sLockedBy, sPath & "\OpenFiles.INI")
                LogMsg("UnlockAllFiles", "Couldn't unlock the file {0}, locked by {1}", _
                        sFile, sLockedBy)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a single INI value into a null-filled buffer that grows by 50 characters per pass. A
    ''' result of nSize - 1 or more is treated as truncated and retried with a bigger buffer. The
    ''' text is cut at the first null by CString and then trimmed.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, _
                        ByVal sSection As String, _
                        ByVal sItem As String, _
                        ByVal sDefault As String) As String
        Dim sResult As String
        Dim nSize As Integer
        Dim nResult As Integer
        Do
            nSize += 50
            sResult = New String(Chr(0), nSize)
            nResult = GPPS(sSection, _
                            sItem, _
                            sDefault, _
                            sResult, _
                            nSize, _
                            sPath)
        Loop While nResult >= nSize - 1
        Return Trim(CString(sResult))
    End Function

    ''' <summary>
    ''' Thin wrapper that writes one INI value, with the arguments reordered so the path comes
    ''' first.
    ''' </summary>
    Public Shared Sub SaveStringToIni(ByVal sPath As String, _
                        ByVal sSection As String, _
                        ByVal sItem As String, _
                        ByVal sValue As String)
        WPPS(sSection, _
                sItem, _
                sValue, _
                sPath)
    End Sub

    ''' <summary>
    ''' Reads the names in an INI section into a SortedList mapping each name to its value. The raw
    ''' buffer grows by 256 characters while the result reaches nSize - 2, then is split on null
    ''' characters into names. Each value is fetched separately through LoadStringFromIni. An empty
    ''' section gives an empty list.
    ''' </summary>
    Public Shared Function LoadSectionFromIni(ByVal sPath As String, _
                    ByVal sSection As String) As SortedList
        Dim sResult As String
        Dim nSize As Integer
        Dim nResult As Integer
        Dim asSymbols() As String
        Dim sValue As String
        Dim i As Integer
        Dim oListSymbols As New SortedList
        Do
            nSize += 256
            sResult = New String(Chr(0), nSize)
            nResult = GPPS(sSection, Nothing, "", sResult, nSize, sPath)
        Loop While nResult >= (nSize - 2)
        If nResult > 0 Then
            ' Drops the last character counted in nResult before splitting, so that a trailing
            ' separator does not produce an extra empty name.
            sResult = Left(sResult, nResult - 1)
            asSymbols = Split(sResult, vbNullChar)
            For i = 0 To asSymbols.GetLength(0) - 1
                sValue = LoadStringFromIni(sPath, sSection, asSymbols(i), "")
                oListSymbols.Add(asSymbols(i), sValue)
            Next
        End If
        Return oListSymbols
    End Function

    ''' <summary>
    ''' Cuts a string at its first null character, for example "ABC" followed by nulls gives "ABC".
    ''' A string with no null comes back unchanged.
    ''' </summary>
    Public Shared Function CString(ByVal sz As String) As String
        Dim nNullPos As Integer
        nNullPos = InStr(sz, vbNullChar)
        If nNullPos > 0 Then
            Return Left(sz, nNullPos - 1)
        Else
            Return sz
        End If
    End Function

    ''' <summary>
    ''' Builds an entry value from three parts joined by SHARE_SEPARATOR: the machine names joined
    ''' by MACHINE_SEPARATOR, the share code, and the timestamp in US format. Nothing for asMachines
    ''' means this machine alone. For {"A","B"} with Read, the value is A, MACHINE_SEPARATOR, B,
    ''' then SHARE_SEPARATOR, "R", SHARE_SEPARATOR and the date.
    ''' </summary>
    Private Shared Function BuildShareString(ByVal asMachines() As String, _
                            ByVal nShare As FileShare, _
                            ByVal dTimeStamp As Date) As String
        Dim sResult As String = Nothing
        If asMachines Is Nothing Then
            sResult = Environment.MachineName
        Else
            For i As Integer = 0 To asMachines.Length - 1
                sResult = sResult & asMachines(i) & MACHINE_SEPARATOR
            Next
            ' Strips the separator appended after the last name; this removes exactly one
            ' character.
            sResult = sResult.Substring(0, sResult.Length - 1)
        End If
        Return sResult & SHARE_SEPARATOR & _
                FileShareToString(nShare) & SHARE_SEPARATOR & _
                DateFormatToUS(dTimeStamp)
    End Function

    ''' <summary>
    ''' Inverse of BuildShareString. It expects at least three SHARE_SEPARATOR fields and returns
    ''' the machine list, the share mode and the timestamp through the ByRef arguments.
    ''' </summary>
    Private Shared Sub ParseShareString(ByVal sShare As String, _
                                ByRef asMachines() As String, _
                                ByRef nShare As IO.FileShare, _
                                 ByRef dTimestamp As Date)
        Dim asSplit() As String
        asSplit = sShare.Split(SHARE_SEPARATOR)
        asMachines = asSplit(0).Split(MACHINE_SEPARATOR)
        nShare = StringToFileShare(asSplit(1))
        dTimestamp = DateStringToUS(asSplit(2))
    End Sub

    ''' <summary>
    ''' Appends this machine's name unless FindString already finds it, so repeated Read locks from
    ''' one machine do not duplicate it. A Nothing or empty array becomes a one-element array.
    ''' </summary>
    Private Shared Sub AddThisMachineToShare(ByRef asMachines() As String)
        If asMachines Is Nothing OrElse asMachines.Length = 0 Then
            ReDim asMachines(0)
            asMachines(0) = Environment.MachineName
        Else
            Dim sMachine As String = Environment.MachineName
            If FindString(asMachines, sMachine, True) < 0 Then
                ReDim Preserve asMachines(asMachines.Length)
                asMachines(asMachines.Length - 1) = Environment.MachineName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes this machine by shifting the later names down one slot and shrinking the array by
    ''' one. A single-element array becomes zero-length, which callers test to decide whether to
    ''' clear the entry. If the name is absent, the array is left as is.
    ''' </summary>
    Private Shared Sub RemoveThisMachineFromShare(ByRef asMachines() As String)
        If asMachines Is Nothing OrElse asMachines.Length = 0 Then Exit Sub
        Dim nIndex As Integer
        Dim sMachine As String = Environment.MachineName
        nIndex = FindString(asMachines, sMachine, True)
        If nIndex < 0 Then Exit Sub
        For i As Integer = nIndex To asMachines.Length - 2
            asMachines(i) = asMachines(i + 1)
        Next
        ReDim Preserve asMachines(asMachines.Length - 2)
    End Sub

    ''' <summary>
    ''' Only the five single values listed have their own code. Any other value, such as a
    ''' combination of flags, is stored as "NONE".
    ''' </summary>
    Private Shared Function FileShareToString(ByVal nShare As FileShare) As String
        Select Case nShare
            Case IO.FileShare.Read : Return "R"
            Case IO.FileShare.ReadWrite : Return "RW"
            Case IO.FileShare.Write : Return "W"
            Case IO.FileShare.None : Return "NONE"
            Case IO.FileShare.Inheritable : Return "I"
            Case Else : Return "NONE"
        End Select
    End Function

    ''' <summary>
    ''' Reverses FileShareToString for the five codes; an unknown code reads back as None, which
    ''' LockFile never treats as shareable.
    ''' </summary>
    Private Shared Function StringToFileShare(ByVal sShare As String) As FileShare
        Select Case sShare
            Case "R" : Return IO.FileShare.Read
            Case "RW" : Return IO.FileShare.ReadWrite
            Case "W" : Return IO.FileShare.Write
            Case "NONE" : Return IO.FileShare.None
            Case "I" : Return IO.FileShare.Inheritable
            Case Else : Return IO.FileShare.None
        End Select
    End Function
#End Region

#Region "Rename symbol code"
    ''' <summary>
    ''' Copies the old symbol's history, up to the day before dRenameDate and limited to 1000000
    ''' bars, into the new symbol. Nothing is written if LoadHistory fails, and the old symbol's
    ''' data is not deleted here.
    ''' </summary>
    Public Sub RenameSymbol(ByVal sCountry As String, _
                        ByVal nType As enuSymbolType, _
                                ByVal sOldSymbol As String, _
                                ByVal sNewSymbol As String, _
                                ByVal dRenameDate As Date)
        Dim tBars() As TypeBar
        Dim nNumBars As Integer
        Dim dEndDate As Date = dRenameDate.AddDays(-1)
        Dim tOldSymbol As New TypeSymbol(sOldSymbol, sCountry, "", nType)
        Dim tNewSymbol As New TypeSymbol(sNewSymbol, sCountry, "", nType)
        If LoadHistory(tOldSymbol, dEndDate, 1000000, tBars, nNumBars) Then
            SaveHistory(tNewSymbol, tBars, nNumBars, False)
        End If
    End Sub
#End Region

#Region "File Requests Code"
    ''' <summary>
    ''' Each request and corruption method below looks up the CClientDatabase for the country and
    ''' symbol type and passes the call on. When there is none, it does nothing, or returns a count
    ''' of 0.
    ''' </summary>
    Public Sub AddFileRequest(ByVal sCountry As String, _
                            ByVal nType As enuSymbolType, _
                                ByVal nFileType As enuFileType, _
                                ByVal sFileName As String, _
                                ByVal sReason As String)
        Dim oSymbolsDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If oSymbolsDB Is Nothing Then Exit Sub
        oSymbolsDB.AddFileRequest(nFileType, sFileName, sReason)
    End Sub

    Public Function GetFileRequests(ByVal sCountry As String, _
                            ByVal nType As enuSymbolType, _
                                ByRef adDateRecorded() As Date, _
                                    ByRef asFileNames() As String, _
                                    ByRef anFileTypes() As enuFileType, _
                                    ByRef asReasons() As String) As Integer
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If oSymbolDB Is Nothing Then Return 0
        Return oSymbolDB.GetFileRequests(adDateRecorded, asFileNames, anFileTypes, asReasons)
    End Function

    Public Function GetFileRequests(ByVal sCountry As String, _
                                ByVal nType As enuSymbolType, _
                            ByVal nFileType As enuFileType, _
                            ByRef adDateRecorded() As Date, _
                            ByRef asFileNames() As String, _
                            ByRef asReasons() As String) As Integer
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If oSymbolDB Is Nothing Then Return 0
        Return oSymbolDB.GetFileRequests(nFileType, adDateRecorded, asFileNames, asReasons)
    End Function

    Public Sub DeleteFileRequests(ByVal sCountry As String, _
                            ByVal nType As enuSymbolType)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.DeleteFileRequests()
    End Sub

    Public Sub DeleteFileRequests(ByVal sCountry As String, _
                        ByVal nType As enuSymbolType, _
                            ByVal nFileType As enuFileType)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.DeleteFileRequests(nFileType)
    End Sub

    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.DeleteFileRequest(tSymbol)
    End Sub

    Public Sub SetSymbolCacheCorrupted(ByVal tSymbol As TypeSymbol, _
                                    ByVal nCorrupted As enuCorruptedData, _
                                    ByVal sDescription As String)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.SetSymbolCacheCorrupted(tSymbol, nCorrupted, sDescription)
    End Sub

    Public Function GetSymbolCorruptedRecords(ByVal sCountry As String, _
                                ByVal nSymbolType As enuSymbolType, _
                        ByRef adDateRecorded() As Date, _
                                ByRef atSymbol() As TypeSymbol, _
                                    ByRef anCorruptedFlag() As enuCorruptedData, _
                                    ByRef asDescription() As String) As Integer
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        If oSymbolDB Is Nothing Then Return 0
        Return oSymbolDB.GetSymbolCorruptedRecords(adDateRecorded, atSymbol, anCorruptedFlag, asDescription)
    End Function

    Public Sub DeleteSymbolCorruptedRecords(ByVal sCountry As String, _
                                ByVal nSymbolType As enuSymbolType)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.DeleteSymbolCorruptedRecords()
    End Sub

    Public Sub DeleteSymbolCorruptedRecord(ByVal tSymbol As TypeSymbol)
        Dim oSymbolDB As CClientDatabase = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If oSymbolDB Is Nothing Then Exit Sub
        oSymbolDB.DeleteSymbolCorruptedRecord(tSymbol)
    End Sub
#End Region

#Region "File info code"
    ''' <summary>
    ''' Lists the files in sPath that have the extension for nFileType and whose date is later than
    ''' dStartDate. The date comes from the modification time when bModifiedDate is set, otherwise
    ''' from the file name through FileToDate. Returns False when the directory is missing or no
    ''' file qualifies.
    ''' </summary>
    Private Function GetFileInfoInternal(ByVal sPath As String, _
                            ByVal nFileType As enuFileType, _
                                ByVal sCountry As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByVal dStartDate As Date, _
                                ByVal bModifiedDate As Boolean, _
                                ByRef atFileInfo() As TypeFileInfo, _
                                ByRef nNumFiles As Integer) As Boolean
        Dim sExt As String
        Dim oDirInfo As DirectoryInfo
        Dim aoFiles() As FileInfo
        Dim i As Integer
        nNumFiles = 0
        Dim dFileDate As Date = Date.MinValue
        oDirInfo = New DirectoryInfo(sPath)
        If Not oDirInfo.Exists Then Return False
        sExt = GetFileExt(nFileType)
        aoFiles = oDirInfo.GetFiles("*" & sExt)
        ReDim atFileInfo(aoFiles.Length - 1)
        For i = 0 To aoFiles.Length - 1
            ' The wildcard in GetFiles can also return files whose extension only begins with
            ' sExt, so an exact, case-insensitive comparison keeps only true matches.
            If String.Compare(aoFiles(i).Extension, sExt, True) = 0 Then
                If bModifiedDate Then
                    dFileDate = aoFiles(i).LastWriteTime
                Else
                    dFileDate = FileToDate(aoFiles(i).Name)
                End If
                ' Date.MinValue from FileToDate marks a name that did not parse as a date, and
                ' such files are skipped.
                If dFileDate <> Date.MinValue And _
                        CompareDates(dFileDate, dStartDate) > 0 Then
                    atFileInfo(nNumFiles).sFileName = aoFiles(i).FullName
                    ' A file counts as archive when its name without the final extension ends in
                    ' ".ARC", for example X.ARC plus the data extension.
                    atFileInfo(nNumFiles).bArchive = Path.GetFileNameWithoutExtension(aoFiles(i).FullName).ToUpper.EndsWith(".ARC")
                    atFileInfo(nNumFiles).dFileDate = dFileDate
                    atFileInfo(nNumFiles).nFileSize = aoFiles(i).Length
                    atFileInfo(nNumFiles).dLastUpdated = aoFiles(i).LastWriteTime
                    nNumFiles += 1
                End If
            End If
        Next i
        ' Trims the array to the files actually kept; with none kept it becomes zero-length.
        ReDim Preserve atFileInfo(nNumFiles - 1)
        Array.Sort(atFileInfo)
        Return nNumFiles > 0
    End Function

    ''' <summary>
    ''' For a decoding error it logs the error, records a file request with the exception text, and
    ''' moves the file into an ERRFILES! folder under the country root. Whether or not the error was
    ''' a decoding one, it then throws an ApplicationException that wraps e.
    ''' </summary>
    Friend Overrides Sub HandleDecodingException(ByVal sSource As String, _
                            ByVal e As System.Exception, _
                            ByVal sCountry As String, _
                            ByVal nSymbolType As enuSymbolType, _
                            ByVal sFileName As String, _
                            ByVal nFileType As enuFileType)
        If (IsDecodingException(e)) Then
            LogMsg(sSource, "Failed to load the file {0}. Possible corrupted file. Backing up the file...", sFileName)
            AddFileRequest(sCountry, nSymbolType, nFileType, sFileName, _
                            "DECODING ERROR: " & e.ToString)
            If File.Exists(sFileName) Then
                Dim sBackupDir As String = msRootPath & sCountry & "\ERRFILES!\"
                If Not OSUtility.modAppUtils.DirectoryExists(sBackupDir) Then
                    MkDir(sBackupDir)
                End If
                Dim sNewFile As String = sBackupDir & Path.GetFileName(sFileName)
                ' The file is copied (overwriting an earlier backup) before the delete, so a
                ' failed copy leaves the original in place.
                File.Copy(sFileName, sNewFile, True)
                File.Delete(sFileName)
                LogMsg(sSource, "{0} file successfully backed up.", sFileName)
            Else
                LogMsg(sSource, "{0} file not found !!!.", sFileName)
            End If
        End If
        Throw New ApplicationException("DECODING FILE ERROR: " & e.Message, e)
    End Sub

#End Region

#Region "File loading"
    ''' <summary>
    ''' Gets, or creates, the cache for the symbol type and refreshes its split file list from disk.
    ''' </summary>
    Public Sub LoadSplitFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim oCache As CCachedData = GetCacheDataObject(nSymbolType)
        LoadDataFiles(sCountry, nSymbolType, enuFileType.enuSplits, oCache.SplitFiles)
    End Sub

    Public Sub LoadDividendFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim oCache As CCachedData = GetCacheDataObject(nSymbolType)
        LoadDataFiles(sCountry, nSymbolType, enuFileType.enuDividends, oCache.DividendFiles)
    End Sub

    ''' <summary>
    ''' Calls LoadSplits for every weekday from dStartDate to dEndDate inclusive, passing True where
    ''' GetSplitsHistory passes False. Only dates for which LoadSplits succeeds are added. The first
    ''' date is used as given even if it is a weekend, and a start date after the end date gives an
    ''' empty list.
    ''' </summary>
    Public Sub GetDividendsHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal bArchive As Boolean, ByVal dStartDate As Date, _
                            ByVal dEndDate As Date, ByRef colDividendsHistory As SortedList)
        Dim dDate As Date
        Dim colSplits As SortedList
        colDividendsHistory = New SortedList(50)
        dDate = dStartDate
        Do While Date.Compare(dDate, dEndDate) <= 0
            If LoadSplits(sCountry, nSymbolType, dDate, bArchive, True, False, colSplits) Then
                colDividendsHistory.Add(dDate, colSplits)
            End If
            dDate = OSUtility.modDateTimeUtils.NextWeekdayDate(dDate)
        Loop
    End Sub

    ''' <summary>
    ''' Same weekday walk as GetDividendsHistory, with the fifth LoadSplits argument False.
    ''' </summary>
    Public Sub GetSplitsHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal bArchive As Boolean, ByVal dStartDate As Date, _
                             ByVal dEndDate As Date, _
                             ByRef colSplitsHistory As SortedList)
        Dim dDate As Date
        Dim colSplits As SortedList
        colSplitsHistory = New SortedList(50)
        dDate = dStartDate
        Do While Date.Compare(dDate, dEndDate) <= 0
            If LoadSplits(sCountry, nSymbolType, dDate, bArchive, False, False, colSplits) Then
                colSplitsHistory.Add(dDate, colSplits)
            End If
            dDate = OSUtility.modDateTimeUtils.NextWeekdayDate(dDate)
        Loop
    End Sub

#End Region

#Region "Caching code"

    ''' <summary>
    ''' Brings a date-keyed cache of data files up to date with the files on disk.
    ''' </summary>
    Private Sub LoadDataFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal nFileType As enuFileType, _
                            ByVal lstCachedFiles As SortedList)
        Dim tFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim dLastLoadedDate As Date
        If lstCachedFiles.Count > 0 Then
            ' The list is sorted by date, so its last key is the newest file date already cached.
            dLastLoadedDate = DirectCast(lstCachedFiles.GetKey(lstCachedFiles.Count - 1), Date)
        Else
            dLastLoadedDate = Date.MinValue
        End If
        GetFileInfo(nFileType, sCountry, nSymbolType, Nothing, False, tFileInfo, nNumFiles)
        ' Drops cache entries whose date no longer matches any file on disk before new files are
        ' loaded.
        CleanupNotFoundFiles(lstCachedFiles, tFileInfo, nNumFiles)
        Dim bReloadMostRecent As Boolean
        Dim bForceReload As Boolean
        ' Each file falls into one of four cases. Not cached: it is loaded. Cached but with a
        ' different LastUpdated: it is removed and reloaded. Cached and unchanged: it is skipped,
        ' unless its date equals the newest cached date, which is always reloaded in place.
        For i As Integer = 0 To nNumFiles - 1
            bReloadMostRecent = (tFileInfo(i).dFileDate = dLastLoadedDate)
            bForceReload = lstCachedFiles.Contains(tFileInfo(i).dFileDate)
            If bForceReload AndAlso _
                    CType(lstCachedFiles(tFileInfo(i).dFileDate), CCachedFile).LastUpdated <> tFileInfo(i).dLastUpdated Then
                ' File has been modified
                lstCachedFiles.Remove(tFileInfo(i).dFileDate)
                bForceReload = False
            End If
            If bReloadMostRecent OrElse Not bForceReload Then
                AddFilesToCache(lstCachedFiles, sCountry, nSymbolType, _
                            nFileType, tFileInfo(i), bReloadMostRecent)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Loads a file's data into tFileInfo and adds it to the cache under its file date. If LoadData
    ''' fails, the cache is left unchanged, so a failed reload keeps the previous copy of the newest
    ''' file.
    ''' </summary>
    Private Sub AddFilesToCache(ByVal lstCachedFiles As SortedList, _
                        ByVal sCountry As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByVal nFileType As enuFileType, _
                        ByVal tFileInfo As TypeFileInfo, _
                        ByVal bRemoveOld As Boolean)
        If LoadData(nFileType, sCountry, nSymbolType, _
                        tFileInfo.dFileDate, tFileInfo.bArchive, _
                        tFileInfo.bTimeStamps, tFileInfo.colData) Then
            ' The old entry is removed only after a successful load, because Add would fail on a
            ' key that already exists. Callers pass False only for dates not in the list.
            If bRemoveOld Then lstCachedFiles.Remove(tFileInfo.dFileDate)
            lstCachedFiles.Add(tFileInfo.dFileDate, _
                        New CCachedFile(sCountry, nSymbolType, nFileType, tFileInfo))
        End If
    End Sub

    ''' <summary>
    ''' Returns the CCachedData for a symbol type, creating and registering an empty one the first
    ''' time that type is requested.
    ''' </summary>
    Private Function GetCacheDataObject(ByVal nSymbolType As enuSymbolType) As CFileDatabase.CCachedData
        Dim oCachedData As CFileDatabase.CCachedData = CType(moListCachedTypes(nSymbolType), CFileDatabase.CCachedData)
        If oCachedData Is Nothing Then
            oCachedData = New CFileDatabase.CCachedData
            moListCachedTypes.Add(nSymbolType, oCachedData)
        End If
        Return oCachedData
    End Function

    ''' <summary>
    ''' Removes every cached date that has no matching dFileDate among the first nNumFiles entries
    ''' of atFileInfo. Here bRemove is True when a match is found, meaning the entry is kept.
    ''' </summary>
    Public Sub CleanupNotFoundFiles(ByVal oListFiles As SortedList, _
                            ByVal atFileInfo() As TypeFileInfo, _
                             ByVal nNumFiles As Integer)
        Dim i As Integer, j As Integer
        Dim dFileDate As Date
        Dim bRemove As Boolean
        ' Dates to drop are collected first and removed after the scan, because removing during
        ' the index loop would shift the remaining keys.
        Dim anListOfFilesToRemove(oListFiles.Count - 1) As Object
        Dim nListSize As Integer
        For i = 0 To oListFiles.Count - 1
            dFileDate = DirectCast(oListFiles.GetKey(i), Date)
            bRemove = False
            For j = 0 To nNumFiles - 1
                If atFileInfo(j).dFileDate = dFileDate Then
                    bRemove = True
                    Exit For
                End If
            Next j
            If Not bRemove Then
                anListOfFilesToRemove(nListSize) = dFileDate
                nListSize += 1
            End If
        Next i
        For i = 0 To nListSize - 1
            oListFiles.Remove(anListOfFilesToRemove(i))
        Next i
    End Sub
#End Region

#Region "Corporate actions code"
    ''' <summary>
    ''' Applies every split recorded for the symbol, in every cached split file, to all nNumBars
    ''' bars through AdjustForSplit. Files without the symbol are skipped, and nothing happens with
    ''' no bars or no cache for the mapped type.
    ''' </summary>
    Private Sub ApplySplits(ByVal tSymbol As TypeSymbol, _
                            ByVal atBars() As TypeBar, _
                            ByVal nNumBars As Integer)
        Dim i As Integer, j As Integer
        Dim oSplits As CSymbolSplit
        Dim oCache As CCachedData
        Dim nType As enuSymbolType = SymbolTypeToFileType(tSymbol.nType)
        Dim dSplitFileDate As Date
        If nNumBars = 0 Then Exit Sub
        oCache = CType(moListCachedTypes(nType), CCachedData)
        If oCache Is Nothing Then Exit Sub
        For i = 0 To oCache.SplitFiles.Count - 1
            oSplits = CType(CType(oCache.SplitFiles.GetByIndex(i), CCachedFile).Data(tSymbol.sSymbol), CSymbolSplit)
            dSplitFileDate = DirectCast(oCache.SplitFiles.GetKey(i), Date)
            If oSplits Is Nothing Then Continue For
            For j = 0 To oSplits.nNumSplits - 1
                modSplitUtils.AdjustForSplit(atBars, 0, nNumBars, _
                            oSplits.atSplits(j).dDate, _
                            oSplits.atSplits(j).fRatio, _
                            False, False, tSymbol.nType)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Adjusts the bars for each cached dividend of the symbol, passing True as the sixth
    ''' AdjustForSplit argument where ApplySplits passes False.
    ''' </summary>
    Private Sub ApplyDividends(ByVal tSymbol As TypeSymbol, _
                                ByVal atBars() As TypeBar, _
                                ByVal nNumBars As Integer)
        Dim oSplitsList As SortedList
        Dim i As Integer, j As Integer, k As Integer, l As Integer
        Dim lstDividends As CSymbolSplit
        Dim sngRatio As Single
        Dim oCache As CCachedData
        Dim nType As enuSymbolType = SymbolTypeToFileType(tSymbol.nType)
        Dim tSplitInfo As CSymbolSplit
        Dim dDividendFileDate As Date
        If nNumBars = 0 Then Exit Sub
        oCache = CType(moListCachedTypes(nType), CCachedData)
        If oCache Is Nothing Then Exit Sub
        For i = 0 To oCache.DividendFiles.Count - 1
            lstDividends = CType(CType(oCache.DividendFiles.GetByIndex(i), CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolSplit)
            dDividendFileDate = DirectCast(oCache.DividendFiles.GetKey(i), Date)
            If lstDividends Is Nothing Then Continue For
            For j = 0 To lstDividends.nNumSplits - 1
                sngRatio = lstDividends.atSplits(j).fRatio
                ' When mbSplitsAdjustment is set, the dividend ratio is multiplied by the ratio of
                ' every split dated strictly after it, across all cached split files. For example,
                ' ratio 0.98 with one later split of ratio 0.5 becomes 0.49, while a split on the
                ' same day is not counted.
                If mbSplitsAdjustment Then
                    For k = 0 To oCache.SplitFiles.Count - 1
                        oSplitsList = CType(oCache.SplitFiles.GetByIndex(k), CCachedFile).Data
                        If oSplitsList.ContainsKey(tSymbol.sSymbol) Then
                            tSplitInfo = CType(oSplitsList(tSymbol.sSymbol), CSymbolSplit)
                            For l = 0 To tSplitInfo.nNumSplits - 1
                                ' Only accumulate the splits that come after the dividend
                                If Date.Compare(lstDividends.atSplits(j).dDate, tSplitInfo.atSplits(l).dDate) < 0 Then
                                    sngRatio *= tSplitInfo.atSplits(l).fRatio
                                End If
                            Next l
                        End If
                    Next k
                End If
                modSplitUtils.AdjustForSplit(atBars, 0, nNumBars, _
                            lstDividends.atSplits(j).dDate, sngRatio, _
                            True, False, tSymbol.nType)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Same as ApplyDividends except that the later-split accumulation always runs, whatever
    ''' mbSplitsAdjustment holds; it is also callable from outside the class.
    ''' </summary>
    Public Sub ApplyDividendsEx(ByVal tSymbol As TypeSymbol, _
                                ByVal atBars() As TypeBar, _
                                ByVal nNumBars As Integer)
        Dim oSplitsList As SortedList
        Dim j As Integer, k As Integer, l As Integer
        Dim tDividends As CSymbolSplit
        Dim sngRatio As Single
        Dim oCache As CCachedData
        Dim nType As enuSymbolType = SymbolTypeToFileType(tSymbol.nType)
        Dim tSplitInfo As CSymbolSplit
        If nNumBars = 0 Then Exit Sub
        oCache = CType(moListCachedTypes(nType), CCachedData)
        If oCache Is Nothing Then Exit Sub
        For j = 0 To oCache.DividendFiles.Count - 1
            tDividends = CType(CType(oCache.DividendFiles.GetByIndex(j), CCachedFile).Data(tSymbol.sSymbol), CSymbolSplit)
            If tDividends Is Nothing Then Continue For
            For k = 0 To tDividends.nNumSplits - 1
                sngRatio = tDividends.atSplits(k).fRatio
                ' Looks through every cached split file for the symbol, so splits held in
                ' different files all contribute to the ratio.
                For l = 0 To oCache.SplitFiles.Count - 1
                    oSplitsList = CType(oCache.SplitFiles.GetByIndex(l), CCachedFile).Data
                    If oSplitsList.ContainsKey(tSymbol.sSymbol) Then
                        tSplitInfo = CType(oSplitsList(tSymbol.sSymbol), CSymbolSplit)
                        For i As Integer = 0 To tSplitInfo.nNumSplits - 1
                            ' Only accumulate the splits that come after the dividend
                            If Date.Compare(tDividends.atSplits(k).dDate, tSplitInfo.atSplits(i).dDate) < 0 Then
                                sngRatio *= tSplitInfo.atSplits(i).fRatio
                            End If
                        Next i
                    End If
                Next l
                modSplitUtils.AdjustForSplit(atBars, 0, nNumBars, _
                                tDividends.atSplits(k).dDate, sngRatio, _
                                True, False, tSymbol.nType)
            Next k
        Next j
    End Sub
#End Region
End Class
