' Finds, names and summarises the dated files of the file database, in folders built from the root
' path msRootPath, a country, a section folder (Quotes, Fundamentals, History) and a symbol-type
' folder. Data file names start with an eight-digit year-month-day stamp: the DateTo builders
' write it and FileToDate reads it back, so listings can filter on either the name date or the
' last write time. Listing methods fill a ByRef TypeFileInfo array and a running count, so several
' folders can add to one array that is re-sorted after each folder adds entries. Other members
' find the newest date in a set of folders, copy or parse history files, summarise a history file
' from its header and end bars, and rewrite the corporate-actions file through a temporary copy.
Imports System.IO
Imports OSUtility
Imports System.Text
Imports System.Data.SqlClient
Imports EldeLin.Utils
Imports EldeLin
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Drawing
Imports RaltaTra.modPrilaVikStorage


Partial Public Class CFileDatabase
    Inherits COmniDatabase



    ''' <summary>
    ''' Lists fundamentals files for the country; the folder comes from GetFundamentalsPath, which
    ''' ignores the symbol type, so every symbol type of a country shares this folder.
    ''' </summary>
    Public Function GetFundamentalFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        Return GetFileInfoInternal(GetFundamentalsPath(sCountry, nSymbolType), nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
    End Function

    ''' <summary>
    ''' Lists files of one subscription folder; with bInitialUpdate the InitialUpdate subfolder is
    ''' searched instead of the subscription folder itself.
    ''' </summary>
    Public Function GetSubscriptionFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String, ByVal bInitialUpdate As Boolean, ByVal dStartDate As DateTime, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        Dim sPath As String

        sPath = GetSubscriptionsPath(sCountry, nSymbolType, sSubscription)

        If bInitialUpdate Then
            sPath &= "\InitialUpdate\"
        End If

        Return GetFileInfoInternal(sPath, nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
    End Function

    ''' <summary>
    ''' Lists files in the quotes folder of the given country and symbol type; filtering and sorting
    ''' are left to GetFileInfoInternal.
    ''' </summary>
    Public Function GetFileInfo(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        Return GetFileInfoInternal(GetQuotesPath(sCountry, nSymbolType), nFileType, sCountry, nSymbolType, dStartDate, bModifiedDate, atFileInfo, nNumFiles)
    End Function

    ''' <summary>
    ''' Collects ZIP files from four folders into one array: generic downloads, then those for the
    ''' protocol version, then those for the product in any version, then those for the exact
    ''' product version. Each later folder adds its files after the earlier ones, so the result
    ''' holds every match from all four folders.
    ''' </summary>
    Public Function GetSpecialDownloadsFileInfo(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sProtocolVersion As String, ByVal sProductName As String, ByVal sProductVersion As String, ByVal dStartDate As DateTime, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        Dim sPath As String

        ' Only the count is reset; GetDirectoryFileInfo writes from index nNumFiles onward, so any
        ' old entries in atFileInfo are overwritten or trimmed off.
        nNumFiles = 0

        'Get Generic Product Downloads
        sPath = GetSpecialDownloadsPath(sCountry, nSymbolType)
        ' The Boolean result is ignored here; a missing or empty folder simply adds nothing and
        ' leaves the array and count as they were.
        GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)

        'Get For Protocol
        sPath = GetSpecialDownloadsPathForProtocol(sCountry, nSymbolType, sProtocolVersion)
        GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)

        'Get For Product (All Versions)
        sPath = GetSpecialDownloadsPathForProduct(sCountry, nSymbolType, sProductName, "")
        GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)

        'Get for Product (Specified Version)
        sPath = GetSpecialDownloadsPathForProduct(sCountry, nSymbolType, sProductName, sProductVersion)
        GetDirectoryFileInfo(sPath, ".ZIP", dStartDate, bModifiedDate, atFileInfo, nNumFiles)

        ' True when at least one of the four folders gave a file newer than dStartDate.
        Return nNumFiles > 0
    End Function


    ''' <summary>
    ''' Adds the files of one folder with extension sExt, dated after dStartDate, to atFileInfo
    ''' starting at index nNumFiles, and advances nNumFiles. The date is the last write time when
    ''' bModifiedDate is set, otherwise the date in the file name. It returns False without touching
    ''' the array when the folder is missing or has no matching files. Otherwise it also returns
    ''' False when no file passes the date filter, though the array is still trimmed and sorted.
    ''' </summary>
    Public Function GetDirectoryFileInfo(ByVal sPath As String, ByVal sExt As String, ByVal dStartDate As DateTime, ByVal bModifiedDate As Boolean, ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        Dim nIndex As Integer
        Dim dt As DateTime = DateTime.MinValue

        Dim oDirInfo As New DirectoryInfo(sPath)

        If Not oDirInfo.Exists() Then
            Return False
        End If

        ' The wildcard can also match longer extensions that begin with sExt, so the exact,
        ' case-insensitive Extension test below filters them out again.
        Dim oSubDirInfos() As FileInfo = oDirInfo.GetFiles("*" & sExt)

        If oSubDirInfos.Length = 0 Then
            Return False
        End If

        ' Grows the array enough for every candidate; the loop may fill fewer slots, and the array
        ' is trimmed back to the real count afterwards.
        ReDim Preserve atFileInfo(nNumFiles + oSubDirInfos.Length - 1)
        For nIndex = 0 To oSubDirInfos.Length - 1
            If String.Compare(oSubDirInfos(nIndex).Extension, sExt, True) = 0 Then
                If bModifiedDate Then
                    dt = oSubDirInfos(nIndex).LastWriteTime
                Else
                    ' Name dating uses the first eight characters; a name not starting with a
                    ' digit gives MinValue and is skipped by the test below.
                    dt = FileToDate(oSubDirInfos(nIndex).Name)
                End If

                ' Only dates that CompareDates ranks after dStartDate are kept, so a file dated
                ' exactly dStartDate is left out when CompareDates returns 0 for equal dates.
                If dt <> [DateTime].MinValue AndAlso CompareDates(dt, dStartDate) > 0 Then
                    atFileInfo(nNumFiles).sFileName = oSubDirInfos(nIndex).FullName
                    atFileInfo(nNumFiles).dFileDate = dt
                    atFileInfo(nNumFiles).nFileSize = oSubDirInfos(nIndex).Length
                    ' dFileDate holds the date used for filtering, while dLastUpdated always holds
                    ' the write time, whichever mode was chosen.
                    atFileInfo(nNumFiles).dLastUpdated = oSubDirInfos(nIndex).LastWriteTime
                    nNumFiles += 1
                End If
            End If
        Next

        ' Drops the unused slots; when the count is still zero this leaves an empty array.
        ReDim Preserve atFileInfo(nNumFiles - 1)

        ' Sorts the whole array, including entries added by earlier calls, using TypeFileInfo's
        ' own ordering.
        Array.Sort(atFileInfo)

        Return nNumFiles > 0
    End Function

    ''' <summary>
    ''' Returns the newest quote-file write time across every symbol type in manAllTypes, always for
    ''' the "US" folders. dReturnDate starts at the Date default (MinValue), so types whose folders
    ''' are missing contribute nothing.
    ''' </summary>
    Public Function GetQuoteUpdateTime() As DateTime
        Dim nIndex As Integer
        Dim dt As DateTime
        Dim dReturnDate As DateTime

        For nIndex = 0 To manAllTypes.Length - 1
            dt = GetQuoteUpdateTime("US", manAllTypes(nIndex))
            If dt > dReturnDate Then
                dReturnDate = dt
            End If
        Next

        Return dReturnDate
    End Function

    ''' <summary>
    ''' Newest last write time among the quote files of one country and type; MinValue when the
    ''' folder is missing or holds no quote file.
    ''' </summary>
    Public Function GetQuoteUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType) As DateTime
        Dim nIndex As Integer
        Dim asFiles() As FileInfo
        Dim sPath As String
        Dim dReturnDate As DateTime = DateTime.MinValue

        sPath = GetQuotesPath(sCountry, nType)

        Dim oDirInfo As New DirectoryInfo(sPath)

        If Not oDirInfo.Exists() Then
            Return DateTime.MinValue
        End If

        asFiles = oDirInfo.GetFiles("*.quo")

        For nIndex = 0 To asFiles.Length - 1
            ' Only files whose extension equals QUOTES_EXT, ignoring case, count; other files
            ' returned by the wildcard are skipped.
            If String.Compare(asFiles(nIndex).Extension, QUOTES_EXT, True) = 0 Then
                If asFiles(nIndex).LastWriteTime > dReturnDate Then
                    dReturnDate = asFiles(nIndex).LastWriteTime
                End If
            End If
        Next

        Return dReturnDate
    End Function

    ''' <summary>
    ''' Latest date encoded in the file names, not write times, of the quote files or, when
    ''' bCorrections is set, of the correction files. Both kinds are looked up in the quotes folder.
    ''' </summary>
    Public Function GetLastQuotesDate(ByVal bCorrections As Boolean, ByVal sCountry As String, ByVal nType As enuSymbolType) As DateTime
        Dim nIndex As Integer
        Dim dDate As Date
        Dim asFiles() As FileInfo
        Dim sPath As String
        Dim dReturnDate As DateTime = DateTime.MinValue
        Dim sExt As String

        sPath = GetQuotesPath(sCountry, nType)

        Dim oDirInfo As New DirectoryInfo(sPath)

        If Not oDirInfo.Exists() Then
            Return DateTime.MinValue
        End If

        sExt = IIf(bCorrections, CORRECTIONS_EXT, QUOTES_EXT)

        asFiles = oDirInfo.GetFiles("*" & sExt)

        For nIndex = 0 To asFiles.Length - 1
            If String.Compare(asFiles(nIndex).Extension, sExt, True) = 0 Then
                dDate = FileToDate(asFiles(nIndex).Name)
                ' Names not starting with a digit give MinValue and are ignored; a name starting
                ' with a digit but lacking a valid eight-digit date makes FileToDate throw.
                If dDate <> DateTime.MinValue And dDate > dReturnDate Then
                    dReturnDate = dDate
                End If
            End If
        Next

        Return dReturnDate
    End Function
    ''' <summary>
    ''' Newest write time of any file across the update folders a client can download from: quotes,
    ''' the three special-download folders and, when bFundamentals is set, fundamentals. The result
    ''' is MinValue if none of them exist or hold files.
    ''' </summary>
    Public Function GetLastUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                                      ByVal bFundamentals As Boolean, ByVal sProtocolVersion As String, _
                                      ByVal sProductName As String, ByVal sProductVersion As String) As DateTime
        Dim nIndex As Integer
        ' Room for eleven paths, though at most six are filled; only the first nPaths entries are
        ' scanned.
        Dim sPaths(10) As String
        Dim nPaths As Integer
        Dim dt As DateTime
        Dim dReturnDate As DateTime

        sPaths(0) = GetQuotesPath(sCountry, nType)
        sPaths(1) = GetSpecialDownloadsPath(sCountry, nType)
        sPaths(2) = GetSpecialDownloadsPathForProtocol(sCountry, nType, sProtocolVersion)
        sPaths(3) = GetSpecialDownloadsPathForProduct(sCountry, nType, sProductName, "")                'All Versions
        sPaths(4) = GetSpecialDownloadsPathForProduct(sCountry, nType, sProductName, sProductVersion)  'Specified Version

        nPaths = 5

        If bFundamentals Then
            sPaths(nPaths) = GetFundamentalsPath(sCountry, nType)
            nPaths += 1
        End If

        dReturnDate = DateTime.MinValue

        For nIndex = 0 To nPaths - 1
            dt = GetDirectoryLastUpdateTime(sPaths(nIndex), "*.*")
            If dt > dReturnDate Then
                dReturnDate = dt
            End If
        Next

        Return dReturnDate
    End Function
    ''' <summary>
    ''' Newest write time of the files of one file type in the quotes folder. The mask comes from
    ''' GetFileExt, which throws for an unmapped type. nFileType only chooses the extension, not the
    ''' folder.
    ''' </summary>
    Public Function GetLastUpdateTime(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType) As DateTime
        Dim nIndex As Integer
        Dim sPaths(10) As String
        Dim nPaths As Integer
        Dim dt As DateTime
        Dim dReturnDate As DateTime

        sPaths(0) = GetQuotesPath(sCountry, nType)

        nPaths = 1

        dReturnDate = DateTime.MinValue

        For nIndex = 0 To nPaths - 1
            dt = GetDirectoryLastUpdateTime(sPaths(nIndex), "*" & GetFileExt(nFileType))
            If dt > dReturnDate Then
                dReturnDate = dt
            End If
        Next

        Return dReturnDate
    End Function

    ''' <summary>
    ''' Newest write time of any file in a subscription folder, or in its InitialUpdate subfolder
    ''' when bInitialUpdate is set; MinValue if the folder does not exist.
    ''' </summary>
    Public Function GetSubscriptionFilesLastUpdated(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSubscription As String, ByVal bInitialUpdate As Boolean) As Date
        Dim sPath As String

        sPath = GetSubscriptionsPath(sCountry, nType, sSubscription)

        If bInitialUpdate Then
            sPath &= "\InitialUpdate\"
        End If

        Return GetDirectoryLastUpdateTime(sPath, "*.*")
    End Function

    ''' <summary>
    ''' Scans one folder with a search mask and returns the latest LastWriteTime, starting from
    ''' MinValue so a missing or empty folder returns MinValue.
    ''' </summary>
    Public Function GetDirectoryLastUpdateTime(ByVal sDir As String, ByVal sMask As String) As DateTime
        Dim nIndex As Integer
        Dim dReturnDate As DateTime = DateTime.MinValue

        Dim oDirInfo As New DirectoryInfo(sDir)

        If Not oDirInfo.Exists() Then
            Return DateTime.MinValue
        End If

        Dim oSubDirInfos() As FileInfo = oDirInfo.GetFiles(sMask)

        For nIndex = 0 To oSubDirInfos.Length - 1
            ' With a wildcard in the mask every returned file counts; with no wildcard a file
            ' counts only when its extension equals the whole mask, ignoring case.
            If sMask.IndexOfAny("*?".ToCharArray()) >= 0 OrElse _
                    String.Compare(oSubDirInfos(nIndex).Extension, sMask, True) = 0 Then
                If oSubDirInfos(nIndex).LastWriteTime > dReturnDate Then
                    dReturnDate = oSubDirInfos(nIndex).LastWriteTime
                End If
            End If
        Next

        Return dReturnDate
    End Function

    ''' <summary>
    ''' Reads a date from the first eight characters: characters 0 to 3 are the year, 4 to 5 the
    ''' month and 6 to 7 the day, so a name beginning 00050307 gives year 5, month 3, day 7. Any
    ''' text after the eighth character is ignored.
    ''' </summary>
    Public Shared Function FileToDate(ByVal sFile As String) As DateTime
        Dim dYear As Int32
        Dim dMonth As Int32
        Dim dDay As Int32

        'Check For Non Date Format.
        If Not Char.IsDigit(sFile(0)) Then
            Return [DateTime].MinValue
        End If

        dYear = Int32.Parse(sFile.Substring(0, 4))
        dMonth = Int32.Parse(sFile.Substring(4, 2))
        dDay = Int32.Parse(sFile.Substring(6, 2))

        Return New DateTime(dYear, dMonth, dDay)
    End Function

    ''' <summary>
    ''' Builds the quote file name: year padded to four digits, month and day to two, then
    ''' QUOTES_EXT, so month 3 becomes 03. FileToDate reads the same eight digits back.
    ''' </summary>
    Public Shared Function DateToQuoteFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & QUOTES_EXT
    End Function
    Public Shared Function DateToSplitsFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & SPLITS_EXT
    End Function
    Public Shared Function DateToFundamentalFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNDAMENTAL_EXT
    End Function
    Public Shared Function DateToFunCriteriaFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNCRITERIA_EXT
    End Function
    Public Shared Function DateToFundamentalListFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & FUNLISTS_EXT
    End Function

    ''' <summary>
    ''' Same eight-digit stamp with no extension, for callers that add their own suffix.
    ''' </summary>
    Public Shared Function DateToFile(ByVal dDate As DateTime) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00")
    End Function

    ''' <summary>
    ''' Stamp plus the extension GetFileExt maps to the file type; an unmapped type throws from
    ''' GetFileExt.
    ''' </summary>
    Public Shared Function DateToFileName(ByVal dDate As DateTime, ByVal nFileType As enuFileType) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & GetFileExt(nFileType)
    End Function

    ''' <summary>
    ''' Stamp, a dot, the subscription name, then SUBSCRIPTIONS_EXT; the name is inserted as given,
    ''' so it must not contain path characters.
    ''' </summary>
    Public Shared Function DateToSubscriptionsFile(ByVal dDate As DateTime, ByVal sSubscription As String) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & "." & sSubscription & SUBSCRIPTIONS_EXT
    End Function

    ''' <summary>
    ''' Stamp, a dot and sName, then a space and sItem only when sItem is not empty, then
    ''' GENERIC_UPDATE_EXT. For example name "A" with item "B" gives stamp &amp; ".A B" &amp;
    ''' extension, and with an empty item stamp &amp; ".A" &amp; extension.
    ''' </summary>
    Public Shared Function DateToGenericUpdateFile(ByVal dDate As DateTime, ByVal sName As String, ByVal sItem As String) As String
        Return Format(dDate.Year, "0000") & Format(dDate.Month, "00") & Format(dDate.Day, "00") & "." & sName & CType(IIf(sItem <> String.Empty, " " & sItem, ""), String) & GENERIC_UPDATE_EXT
    End Function

    ''' <summary>
    ''' Maps a subscription type to its text name; any value without a case throws CNSException with
    ''' enuInvalidArgument.
    ''' </summary>
    Public Shared Function SubscriptionsTypeToString(ByVal nSubscriptionType As enuSubscriptionType) As String
        Select Case nSubscriptionType
            Case enuSubscriptionType.enuNone
                Return "NONE"
            Case enuSubscriptionType.enuSqueezeTrigger
                Return "SqueezeTrigger"
            Case enuSubscriptionType.enuPatternScans
                Return "PatternScans"
            Case Else
                Throw New CNSException(enuNSError.enuInvalidArgument, "Invalid Subscription Type.")
        End Select
    End Function

    ''' <summary>
    ''' Maps a subscription term to NONE, ALL, LONG or SHORT; any other value throws CNSException.
    ''' </summary>
    Public Shared Function SubscriptionsTermToString(ByVal nTerm As enuSubscriptionTerm) As String
        Select Case nTerm
            Case enuSubscriptionTerm.enuNone
                Return "NONE"
            Case enuSubscriptionTerm.enuAll
                Return "ALL"
            Case enuSubscriptionTerm.enuLongTerm
                Return "LONG"
            Case enuSubscriptionTerm.enuShortTerm
                Return "SHORT"
            Case Else
                Throw New CNSException(enuNSError.enuInvalidArgument, "Invalid  Subscription Term.")
        End Select
    End Function
    ''' <summary>
    ''' Formats a date as month/day/year with zero padding, adding hours:minutes:seconds only when
    ''' the value has a time part.
    ''' </summary>
    Public Shared Function DateFormatToUS(ByVal dDate As DateTime) As String
        Dim sDate As String

        sDate = Format(Month(dDate), "00") & "/" & Format(dDate.Day, "00") & "/" & Format(dDate.Year, "0000")

        ' Ticks converts to True whenever it is non-zero, so a time of a fraction of a second past
        ' midnight still appends " 00:00:00", while exact midnight appends nothing.
        If dDate.TimeOfDay.Ticks Then
            sDate &= " " & Format(dDate.Hour, "00") & ":" & Format(dDate.Minute, "00") & ":" & Format(dDate.Second, "00")
        End If

        Return sDate
    End Function
    ''' <summary>
    ''' Single mapping from file type to file extension, used for building names and search masks;
    ''' types without a case throw CNSException.
    ''' </summary>
    Public Shared Function GetFileExt(ByVal nFileType As enuFileType) As String
        Select Case nFileType
            Case enuFileType.enuQuote
                Return QUOTES_EXT
            Case enuFileType.enuCorrections
                Return CORRECTIONS_EXT
            Case enuFileType.enuCacheCorrections
                Return CACHE_CORRECTIONS_EXT
            Case enuFileType.enuSplits
                Return SPLITS_EXT
            Case enuFileType.enuDividends
                Return DIVIDENDS_EXT
            Case enuFileType.enuHistory
                Return HISTORY_EXT
            Case enuFileType.enuSymbolInfo
                Return SYMUPD_EXT
            Case enuFileType.enuSymbolInfoV2
                Return SYMUPDV2_EXT
            Case enuFileType.enuFundamental
                Return FUNDAMENTAL_EXT
            Case enuFileType.enuFunCriteria
                Return FUNCRITERIA_EXT
            Case enuFileType.enuFunIndustryGroup
                Return FUNINDGROUP_EXT
            Case enuFileType.enuFunLists
                Return FUNLISTS_EXT
            Case enuFileType.enuFunFolders
                Return FUNLISTCAT_EXT
            Case enuFileType.enuDatabaseUpdate
                Return DBUPGRADE_EXT
            Case enuFileType.enuSQLCommands
                Return SQLCMD_EXT
            Case enuFileType.enuFileCommands
                Return FILECMD_EXT
            Case enuFileType.enuGroupTrader
                Return GROUPTRADER_EXT
            Case enuFileType.enuSubscriptions
                Return SUBSCRIPTIONS_EXT
            Case enuFileType.enuGenericUpdate
                Return GENERIC_UPDATE_EXT
            Case enuFileType.enuFundamentalsHistory
                Return FUNDAMENTALS_HISTORY_EXT
            Case Else
                Throw New CNSException(enuNSError.enuInvalidArgument, "Invalid file type.")
        End Select
    End Function

    ''' <summary>
    ''' Adds one record to the dated corporate-actions file without editing the live file in place.
    ''' The existing file is copied to a TMP file, the record is appended to the copy, the original
    ''' is locked and deleted, and the copy is renamed into its place.
    ''' </summary>
    Public Sub SaveCorporateActionsRecord(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As DateTime, ByVal oRow As DataRow, ByVal sExceptColumns As String)
        Dim oWriter As StreamWriter
        Dim sPath As String
        Dim sOrgFile As String
        Dim sTmpFile As String

        sPath = GetQuotesPath(sCountry, nType)
        ' The quotes folder is created on demand, so the first record for a country and type can
        ' be written to a new folder.
        If Not DirectoryExists(sPath) Then
            MkDir(sPath)
        End If

        sOrgFile = GetCorporateActionsFileName(sCountry, nType, dDate)
        sTmpFile = sOrgFile & "TMP"

        ' With no existing file the TMP file starts empty and the StreamWriter creates it.
        If File.Exists(sOrgFile) Then
            File.Copy(sOrgFile, sTmpFile)
        End If

        oWriter = New StreamWriter(sTmpFile, True)

        Try
            SaveCorporateActionsRecord(oWriter, oRow, sExceptColumns)
            ' The lock on the original is taken before deleting it, so the delete and rename
            ' happen while the lock is held.
            LockFile(sOrgFile, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sOrgFile)
            ' The writer is closed before the rename because the TMP file cannot be renamed while
            ' still open; closing it again in Finally does no harm.
            oWriter.Close()
            RenameFile(sTmpFile, sOrgFile, 3)
        Finally
            oWriter.Close()
            ' The TMP file only survives when an error happened before the rename; deleting it
            ' keeps a failed attempt from leaving a partial copy behind.
            If File.Exists(sTmpFile) Then
                File.Delete(sTmpFile)
            End If
            UnlockFile(sOrgFile)
        End Try
    End Sub
    ''' <summary>
    ''' Summarises one history file without reading all bars: it reads the header, the first bar for
    ''' the start date, the last bar for the end date and last quote, and the bar before it for the
    ''' previous close. It returns False only when the file does not exist; a header version above
    ''' HIST_FILE_VERSION throws ApplicationException.
    ''' </summary>
    Private Function GetSymbolInfoFromFileInternal(ByVal sFile As String, ByVal nSymbolType As enuSymbolType, ByRef tInfo As TypeHistoryInfo) As Boolean
        Dim oReader As BinaryReader
        Dim oStream As Stream

        If Not FileExists(sFile) Then
            Return False
        End If

        Dim tHeader As TypeHistHeader
        Dim tBar As TypeBar

        oStream = New FileStream(sFile, FileMode.Open, FileAccess.Read)
        oReader = New BinaryReader(oStream, System.Text.Encoding.ASCII)
        Try
            tHeader.FromBinary(oReader)
            If tHeader.nVersion > HIST_FILE_VERSION Then
                Throw New ApplicationException(sFile & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
            End If

            tInfo.tSymbol = tHeader.tSymbol

            'Always Assign Symbol Type from the History Directory
            tInfo.tSymbol.nType = nSymbolType

            ' Names starting with "$" are treated as indexes; names starting with ZG or MG, in any
            ' case, followed by a digit are treated as commodities, so "ZG5..." is a commodity but
            ' "ZGX..." keeps the folder type.
            If tInfo.tSymbol.sSymbol(0) = "$"c Then
                tInfo.tSymbol.nType = enuSymbolType.enuSymbolTypeIndex
            ElseIf (tInfo.tSymbol.sSymbol.Length > 2) Then
                If tInfo.tSymbol.sSymbol.Substring(0, 2).ToUpper = "ZG" OrElse tInfo.tSymbol.sSymbol.Substring(0, 2).ToUpper = "MG" Then
                    If Char.IsDigit(tInfo.tSymbol.sSymbol(2)) Then
                        tInfo.tSymbol.nType = enuSymbolType.enuSymbolTypeCommodity
                    End If
                End If
            End If

            tInfo.sFile = sFile
            ' Bar count is the bytes after the header divided by the bar size for the header's
            ' price type; for example 1000 bytes, a 100-byte header and 30-byte bars give 30 bars.
            tInfo.nNumBars = (oStream.Length - tHeader.nSize) / TypeBar.Size(tHeader.nPriceType)

            ' An empty history still counts as found; both dates are set to 1/1/1900 and the
            ' Finally block still closes the reader.
            If tInfo.nNumBars = 0 Then
                tInfo.dStartDate = #1/1/1900#
                tInfo.dEndDate = #1/1/1900#

                Return True
            End If

            ' The reader sits just after the header, so this first read is the oldest bar.
            tBar.FromBinary(oReader, tHeader.nPriceType)
            tInfo.dStartDate = tBar.dDate

            ' Seeks back one bar size from the end, so the last bar is read no matter how many
            ' bars lie between.
            oReader.BaseStream.Seek(-TypeBar.Size(tHeader.nPriceType), SeekOrigin.End)
            tBar.FromBinary(oReader, tHeader.nPriceType)
            tInfo.dEndDate = tBar.dDate
            tInfo.tLastBar = tBar.tQuote

            'Read Previous Bar Info.
            If tInfo.nNumBars > 1 Then
                ' Two bar sizes from the end is the bar before the last one; with a single bar
                ' there is none, so the previous close is 0.
                oReader.BaseStream.Seek(-2 * TypeBar.Size(tHeader.nPriceType), SeekOrigin.End)
                tBar.FromBinary(oReader, tHeader.nPriceType)
                tInfo.fPrevClose = tBar.tQuote.fClose
            Else
                tInfo.fPrevClose = 0
            End If
        Finally
            ' Closing the BinaryReader also closes the FileStream beneath it.
            oReader.Close()
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Copies every history file of a country and type into another database root, keeping the same
    ''' relative folder layout, and returns the number of files copied. An empty sDstDbDir throws at
    ''' the trailing-backslash check.
    ''' </summary>
    Public Function CopyHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDstDbDir As String) As Integer
        Dim sSrcFiles() As String
        Dim nNumFiles As Integer
        Dim nIndex As Integer
        Dim oFile As FileInfo
        Dim sPath As String
        Dim sDstFile As String

        'Check For Trailing '\'.
        If sDstDbDir.Chars(sDstDbDir.Length - 1) <> "\" Then
            sDstDbDir &= "\"
        End If

        GetHistoryFiles(sCountry, nType, sSrcFiles, nNumFiles)
        For nIndex = 0 To nNumFiles - 1
            oFile = New FileInfo(sSrcFiles(nIndex))
            'Store File Folder.
            sPath = sDstDbDir & oFile.DirectoryName.Substring(msRootPath.Length)
            'Check If DB Folder Exists. Create It.
            If Not DirectoryExists(sPath) Then
                MkDir(sPath)
            End If

            sDstFile = sPath & "\" & oFile.Name

            ' Existing destination files are overwritten.
            oFile.CopyTo(sDstFile, True)
        Next

        Return nNumFiles
    End Function
    ''' <summary>
    ''' Replaces the history of tDstSym with a copy of tSrcSym's history; it does nothing if the
    ''' source has no history.
    ''' </summary>
    Public Sub CopyHistory(ByVal tSrcSym As TypeSymbol, ByVal tDstSym As TypeSymbol)
        Dim sSrcHistFile As String
        Dim sDstHistFile As String

        If Not HistoryExists(tSrcSym) Then
            Exit Sub
        End If

        sSrcHistFile = GetHistoryFileName(tSrcSym)
        sDstHistFile = GetHistoryFileName(tDstSym)

        ' The old destination file is deleted first because File.Copy without the overwrite flag
        ' throws when the target exists.
        If File.Exists(sDstHistFile) Then
            File.Delete(sDstHistFile)
        End If

        File.Copy(sSrcHistFile, sDstHistFile)
    End Sub
    ''' <summary>
    ''' Copies an update file over the history file of the symbol named in its file name, for the
    ''' given country and type. The parsed date is not used.
    ''' </summary>
    Public Sub CopyHistoryUpdateFile(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sHistFile As String)
        Dim sDstFile As String
        Dim dDate As DateTime = [DateTime].MinValue
        Dim sSym As String
        Dim sSrcFile As String
        Dim tSym As TypeSymbol

        sSrcFile = sHistFile

        ParseHistoryUpdateFile(sSrcFile, dDate, sSym)

        tSym = New TypeSymbol(sSym, sCountry, "", nType)

        sDstFile = GetHistoryFileName(tSym)

        File.Copy(sHistFile, sDstFile, True)
    End Sub
    ''' <summary>
    ''' Splits a file name on dots and treats the last part as the extension. "stamp.ABC.ext" gives
    ''' the stamp date and symbol "ABC". "BRK.A.ext" gives MinValue from FileToDate, so every part
    ''' but the last is rejoined as "BRK.A". A name with only two parts gets 1/1/1900 and the first
    ''' part as symbol.
    ''' </summary>
    Public Shared Sub ParseHistoryUpdateFile(ByVal sFile As String, ByRef dDate As DateTime, ByRef sSymbol As String)
        Dim sParts() As String
        Dim oFileInfo As FileInfo
        Dim nIndex As Integer

        oFileInfo = New FileInfo(sFile)

        sParts = oFileInfo.Name.Split(".")

        If sParts.Length > 2 Then
            dDate = FileToDate(sParts(0))
            ' When the first part is not a date it belongs to the symbol, so rebuilding starts at
            ' part 0 instead of part 1.
            If dDate = [DateTime].MinValue Then
                sSymbol = sParts(0)
                For nIndex = 1 To sParts.Length - 2
                    sSymbol &= "." & sParts(nIndex)
                Next
            Else
                sSymbol = sParts(1)
                For nIndex = 2 To sParts.Length - 2
                    sSymbol &= "." & sParts(nIndex)
                Next
            End If
        Else
            dDate = #1/1/1900#
            sSymbol = sParts(0)
        End If
    End Sub

    ''' <summary>
    ''' Futures names may contain two dots in a row after the first character; such a name minus its
    ''' extension is taken whole as the symbol, with the 1/1/1900 date, instead of being split on
    ''' dots.
    ''' </summary>
    Public Shared Sub ParseHistoryUpdateFileFutures(ByVal sFile As String, ByRef dDate As DateTime, ByRef sSymbol As String)
        Dim oFileInfo As FileInfo
        Dim sFileName As String

        oFileInfo = New FileInfo(sFile)
        sFileName = System.IO.Path.GetFileNameWithoutExtension(sFile)

        If sFileName.IndexOf("..") > 0 Then
            dDate = #1/1/1900#
            sSymbol = sFileName

            Return
        End If

        ParseHistoryUpdateFile(sFile, dDate, sSymbol)
    End Sub

    ''' <summary>
    ''' Maps the symbol type to its list folder name and defers to the folder-based overload.
    ''' </summary>
    Public Sub GetHistoryFiles(ByVal sCountry As String, ByVal nType As enuSymbolType, ByRef asFiles() As String, ByRef nNumFiles As Integer)
        GetHistoryFiles(sCountry, SymbolTypeToPath(nType), asFiles, nNumFiles)
    End Sub
    ''' <summary>
    ''' Lists the full paths of the .his files in each direct subfolder of root\country\History\list
    ''' and sets nNumFiles to their count. Files directly in the list folder and deeper subfolders
    ''' are not searched. A missing list folder leaves nNumFiles at 0 and asFiles unchanged.
    ''' </summary>
    Public Sub GetHistoryFiles(ByVal sCountry As String, ByVal sList As String, ByRef asFiles() As String, ByRef nNumFiles As Integer)
        Dim sPath As String
        Dim oDirInfo As DirectoryInfo
        Dim nIndex As Integer
        Dim asFilesInfo() As FileInfo

        nNumFiles = 0

        sPath = msRootPath & "\" & sCountry & "\History\" & sList

        oDirInfo = New DirectoryInfo(sPath)

        If Not oDirInfo.Exists() Then
            Exit Sub
        End If

        For Each o As DirectoryInfo In oDirInfo.GetDirectories()
            asFilesInfo = o.GetFiles("*.his")
            ' Grows the array per subfolder by that subfolder's file count; a subfolder with no
            ' files leaves the size unchanged.
            ReDim Preserve asFiles(nNumFiles + asFilesInfo.Length - 1)
            For nIndex = 0 To asFilesInfo.Length - 1
                asFiles(nNumFiles) = asFilesInfo(nIndex).FullName
                nNumFiles += 1
            Next
        Next

        ' When no subfolder existed asFiles may still be Nothing, and trimming to nNumFiles minus
        ' one then gives an empty array.
        If asFiles Is Nothing OrElse asFiles.Length <> nNumFiles Then
            ReDim Preserve asFiles(nNumFiles - 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns the folder that holds a given file type. Corrections, symbol info, SQL and file
    ''' command files all resolve to the quotes folder, and splits and dividends share the splits
    ''' folder. sSymbol matters only for history files, whose folder depends on the symbol. An
    ''' unmapped type throws ApplicationException.
    ''' </summary>
    Public Function GetPath(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType, ByVal sSymbol As String) As String
        Dim tSym As TypeSymbol

        Select Case nFileType
            Case enuFileType.enuQuote
                Return GetQuotesPath(sCountry, nType)
            Case enuFileType.enuCorrections
                Return GetCorrectionsPath(sCountry, nType)
            Case enuFileType.enuCacheCorrections
                Return GetCorrectionsPath(sCountry, nType)
            Case enuFileType.enuSplits, enuFileType.enuDividends
                Return GetSplitsPath(sCountry, nType)
            Case enuFileType.enuSymbolInfo
                Return GetQuotesPath(sCountry, nType)
            Case enuFileType.enuSymbolInfoV2
                Return GetQuotesPath(sCountry, nType)
            Case enuFileType.enuSQLCommands
                Return GetQuotesPath(sCountry, nType)
            Case enuFileType.enuFileCommands
                Return GetQuotesPath(sCountry, nType)
            Case enuFileType.enuFundamental
                Return GetFundamentalsPath(sCountry, nType)
            Case enuFileType.enuGroupTrader
                Return GetFundamentalsPath(sCountry, nType)
            Case enuFileType.enuSubscriptions
                ' An empty subscription name is passed, giving the base subscriptions folder
                ' rather than one subscription's folder.
                Return GetSubscriptionsPath(sCountry, nType, "")
            Case enuFileType.enuHistory
                tSym = New TypeSymbol(sSymbol, sCountry, "", nType)
                Return GetHistoryPath(tSym)
            Case enuFileType.enuFundamentalsHistory
                tSym = New TypeSymbol(sSymbol, sCountry, "", nType)
                Return GetFundamentalsPath(sCountry, nType)
            Case Else
                Throw New ApplicationException("Invalid file type: " & nFileType)
        End Select
    End Function
    Public Function GetQuotesPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetQuotesPath(msRootPath, sCountry, nType)
    End Function
    ''' <summary>
    ''' Quotes folder is root\country\Quotes\ followed by the folder name SymbolTypeToPath gives for
    ''' the type.
    ''' </summary>
    Public Shared Function GetQuotesPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return sRootPath & "\" & sCountry & "\Quotes\" & SymbolTypeToPath(nType)
    End Function
    Public Function GetFundamentalsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetFundamentalsPath(msRootPath, sCountry, nType)
    End Function
    ''' <summary>
    ''' Built without the type and with a trailing backslash, so the fundamentals folder is the same
    ''' for all symbol types of a country.
    ''' </summary>
    Public Shared Function GetFundamentalsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return sRootPath & "\" & sCountry & "\Fundamentals" & "\"
    End Function
    ''' <summary>
    ''' Corrections live in the same folder as quotes; the two kinds are told apart only by
    ''' extension.
    ''' </summary>
    Public Function GetCorrectionsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetQuotesPath(sCountry, nType)
    End Function
    Public Shared Function GetCorrectionsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetQuotesPath(sRootPath, sCountry, nType)
    End Function
End Class
