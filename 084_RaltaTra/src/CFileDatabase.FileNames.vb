' Builds every folder and file path of a file-based quote database laid out per root, country and
' symbol type, and reads the tail of binary history files to locate bars by date. Instance
' overloads pass msRootPath to shared overloads, so callers without an instance can build the same
' paths from any root. Dated files are named as the folder, DateToFile of the date and an
' extension constant; per-symbol files go under a one-character folder from SymbolToPath and carry
' a name escaped by SymbolToFile. Each file opened through OpenFile must be closed through
' CloseFile with the same locking flag, so that a lock taken on open is released.
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Threading
Imports EldeLin
Imports EldeLin.Data
Imports EldeLin.Enums
Imports OSUtility

Partial Public Class CFileDatabase
    Inherits COmniDatabase

    '  Returns the upgrade directory
    Public Function GetDBUpgradePath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Uses the instance root; upgrade files share the fundamentals folder, since the shared
        ' overload returns GetFundamentalsPath unchanged.
        Return GetDBUpgradePath(msRootPath, sCountry, nType)
    End Function

    Public Shared Function GetDBUpgradePath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType)
    End Function

    ' Returns the history directory
    Public Function GetHistoryPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Joins msRootPath and sCountry with no separator, unlike the shared overload below, so
        ' the two give the same result only when msRootPath ends in a backslash.
        Return msRootPath & sCountry & "\History\" & SymbolTypeToPath(nType)
    End Function

    ''' <summary>
    ''' Result is root\country\History\ followed by the folder name for the symbol type; per-symbol
    ''' files sit one folder deeper.
    ''' </summary>
    Public Shared Function GetHistoryPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return sRootPath & "\" & sCountry & "\History\" & SymbolTypeToPath(nType)
    End Function

    ''' <summary>
    ''' Adds the one-character bucket folder for the symbol; the bucket comes from the symbol
    ''' itself, except for stock spreads, where it comes from the part after the separator.
    ''' </summary>
    Public Function GetHistoryPath(ByVal tSymbol As TypeSymbol) As String
        Dim sSymbol As String = tSymbol.sSymbol
        Dim nIndex As Integer

        ' For a stock spread such as "AAA:BBB" the bucket is chosen from "BBB", giving folder "B",
        ' while GetHistoryFileName still names the file after the whole escaped symbol.
        If tSymbol.nType = enuSymbolType.enuSymbolTypeStockSpread Then
            nIndex = tSymbol.sSymbol.IndexOf(":")
            If nIndex >= 0 Then
                ' Keeps everything after the first ':'; the length Length-nIndex-1 runs exactly to
                ' the end of the string.
                sSymbol = sSymbol.Substring(nIndex + 1, sSymbol.Length - nIndex - 1)
            Else
                ' Falls back to the brace-escaped token "{58}" and skips its four characters; if
                ' neither form is present the whole symbol picks the bucket.
                nIndex = sSymbol.IndexOf("{58}")
                If nIndex >= 0 Then
                    sSymbol = sSymbol.Substring(nIndex + 4, sSymbol.Length - nIndex - 4)
                End If
            End If
        End If
        Return GetHistoryPath(tSymbol.sCountry, tSymbol.nType) & "\" & SymbolToPath(sSymbol)
    End Function

    ' Returns the splits directory
    Public Function GetSplitsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Instance form; the shared overload inserts a backslash between root and country.
        Return GetSplitsPath(msRootPath, sCountry, nType)
    End Function

    Public Shared Function GetSplitsPath(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        ' Split and dividend files live in the Quotes folder, the same folder GetQuotesPath is
        ' used for by the other dated files.
        Return sRootPath & "\" & sCountry & "\Quotes\" & SymbolTypeToPath(nType)
    End Function

    Public Function GetSpecialDownloadsPath(ByVal sCountry As String, ByVal nType As enuSymbolType) As String
        Return msRootPath & "\" & sCountry & "\SpecialDownloads\" & SymbolTypeToPath(nType)
    End Function

    ''' <summary>
    ''' Appends a protocol subfolder only when one is given; an empty version returns the plain
    ''' special-downloads folder.
    ''' </summary>
    Public Function GetSpecialDownloadsPathForProtocol(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sProtocolVersion As String) As String
        Dim sPath As String

        sPath = GetSpecialDownloadsPath(sCountry, nType)
        If sProtocolVersion.Length <> 0 Then
            sPath &= "\" & sProtocolVersion
        End If

        Return sPath
    End Function

    ''' <summary>
    ''' The product version subfolder is added only under a product name: ("P","") gives ...\P,
    ''' ("","2") gives the plain folder, ("P","2") gives ...\P\2.
    ''' </summary>
    Public Function GetSpecialDownloadsPathForProduct(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sProductName As String, ByVal sProductVersion As String) As String
        Dim sPath As String

        sPath = GetSpecialDownloadsPath(sCountry, nType)
        If sProductName.Length <> 0 Then
            sPath &= "\" & sProductName
            If sProductVersion.Length <> 0 Then
                sPath &= "\" & sProductVersion
            End If
        End If

        Return sPath
    End Function

    '  Returns the quotes file 
    Public Function GetQuotesFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' Name is the quotes folder, DateToFile of the date and QUOTES_EXT, so there is one quotes
        ' file per date.
        Return GetQuotesPath(sCountry, nType) & "\" & DateToFile(dDate) & QUOTES_EXT
    End Function

    '  Returns the corrections file 
    Public Function GetCorrectionsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType,
                                           ByVal bCacheCorr As Boolean, ByVal dDate As Date) As String
        ' IIf returns Object and Option Strict forbids implicit narrowing, hence the CType; both
        ' extensions are constants, so evaluating both IIf arguments has no side effect.
        Return GetQuotesPath(sCountry, nType) & "\" & DateToFile(dDate) & CType(IIf(bCacheCorr, CACHE_CORRECTIONS_EXT, CORRECTIONS_EXT), String)
    End Function

    '  Returns a history file name 
    Public Function GetHistoryFileName(ByVal tSymbol As TypeSymbol) As String
        ' Folder comes from GetHistoryPath, with its spread handling, while the file name escapes
        ' the full symbol.
        Return GetHistoryPath(tSymbol) & "\" & SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT
    End Function

    Public Function GetInfoFileName(ByVal tSymbol As TypeSymbol) As String
        ' Same folder and escaped name as the history file, differing only in the extension, so
        ' the two files of a symbol always sit side by side.
        Return GetHistoryPath(tSymbol) & "\" & SymbolToFile(tSymbol.sSymbol) & INFO_EXT
    End Function

    Public Function GetHistoryUpdateFileName(ByVal dDate As Date, ByVal tSymbol As TypeSymbol) As String
        ' Per-symbol history update file in the quotes folder: date, a dot, the escaped symbol,
        ' then HISTORY_EXT.
        Return GetQuotesPath(tSymbol.sCountry, tSymbol.nType) & "\" & DateToFile(dDate) & "." & SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT
    End Function

    Public Function GetCorporateActionsFileName(ByVal sCountry As String,
                                                ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetCorporateActionsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetCorporateActionsFileName(ByVal sRootPath As String,
                                                       ByVal sCountry As String,
                                                       ByVal nType As enuSymbolType,
                                                       ByVal dDate As Date) As String
        ' Corporate actions files are dated files in the quotes folder.
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SYMUPD_EXT
    End Function

    Public Function GetCorporateActionsFileNameV2(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetCorporateActionsFileNameV2(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetCorporateActionsFileNameV2(ByVal sRootPath As String,
                                                         ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' Same location and date prefix as the first corporate actions file, with only the
        ' extension changed.
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SYMUPDV2_EXT
    End Function

    '  Returns the DB upgrade file name
    Public Shared Function GetDBUpgradeFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' Lives in the fundamentals folder, the same one GetDBUpgradePath returns.
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & DBUPGRADE_EXT
    End Function

    Public Function GetDBUpgradeFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetDBUpgradeFileName(msRootPath, sCountry, nType, dDate)
    End Function

    '''  Returns the fundamentals file name
    Public Shared Function GetFundamentalCriteriaFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                          ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' Each fundamentals-related name below follows the same form: fundamentals folder,
        ' DateToFile, then its own extension constant.
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNCRITERIA_EXT
    End Function

    Public Function GetFundamentalCriteriaFileName(ByVal sCountry As String,
                                                   ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalCriteriaFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Function GetFundamentalFoldersFileName(ByVal sCountry As String,
                                                  ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalFoldersFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalFoldersFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                         ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNLISTCAT_EXT
    End Function

    Public Function GetFundamentalListsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalListsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalListsFileName(ByVal sRootPath As String,
                                                       ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNLISTS_EXT
    End Function

    Public Shared Function GetIndustryGroupFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                    ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNINDGROUP_EXT
    End Function

    Public Function GetIndustryGroupFileName(ByVal sCountry As String,
                                             ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetIndustryGroupFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalsFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                   ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNDAMENTAL_EXT
    End Function

    Public Function GetFundamentalsFileName(ByVal sCountry As String,
                                            ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFundamentalsHistoryFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                   ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNDAMENTALS_HISTORY_EXT
    End Function

    Public Function GetFundamentalsHistoryFileName(ByVal sCountry As String,
                                            ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsHistoryFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetGroupTraderFileName(ByVal sRootPath As String, ByVal sCountry As String,
                                                  ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFundamentalsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & GROUPTRADER_EXT
    End Function

    Public Function GetGroupTraderFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetGroupTraderFileName(msRootPath, sCountry, nType, dDate)
    End Function

    '  Returns the splits file 
    Public Shared Function GetSplitsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bArchive As Boolean, ByVal dDate As Date, ByVal bDividends As Boolean) As String
        ' Parameter order differs from the instance overload (bArchive before dDate here, after it
        ' there); both are positional Date/Boolean pairs, so a swapped call can still compile. An
        ' archived dividends file is date & ".arc" & DIVIDENDS_EXT, and a live splits file is date
        ' & SPLITS_EXT.
        Return GetSplitsPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & CType(IIf(bArchive, ".arc", ""), String) & CType(IIf(bDividends, DIVIDENDS_EXT, SPLITS_EXT), String)
    End Function

    Public Function GetSplitsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As String
        ' Reorders its arguments to match the shared signature.
        Return GetSplitsFileName(msRootPath, sCountry, nType, bArchive, dDate, bDividends)
    End Function

    Public Shared Function GetSQLCommandsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        ' SQL and file command files are dated files in the quotes folder, distinguished only by
        ' extension.
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & SQLCMD_EXT
    End Function

    Public Function GetSQLCommandsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetSQLCommandsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    Public Shared Function GetFileCommandsFileName(ByVal sRootPath As String, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetQuotesPath(sRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FILECMD_EXT
    End Function

    Public Function GetFileCommandsFileName(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As String
        Return GetFileCommandsFileName(msRootPath, sCountry, nType, dDate)
    End Function

    ''' <summary>
    ''' Maps a file type to its name builder; bArchive affects only splits and dividends, and
    ''' corrections and cache corrections share one builder that differs by flag.
    ''' </summary>
    Public Function GetFileName(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean) As String
        Select Case nFileType
            Case enuFileType.enuQuote
                Return GetQuotesFileName(sCountry, nType, dDate)
            Case enuFileType.enuCorrections
                Return GetCorrectionsFileName(sCountry, nType, False, dDate)
            Case enuFileType.enuCacheCorrections
                Return GetCorrectionsFileName(sCountry, nType, True, dDate)
            Case enuFileType.enuSplits
                Return GetSplitsFileName(sCountry, nType, dDate, bArchive, False)
            Case enuFileType.enuDividends
                Return GetSplitsFileName(sCountry, nType, dDate, bArchive, True)
            Case enuFileType.enuSymbolInfo
                Return GetCorporateActionsFileName(sCountry, nType, dDate)
            Case enuFileType.enuSymbolInfoV2
                Return GetCorporateActionsFileNameV2(sCountry, nType, dDate)
            Case enuFileType.enuFundamental
                Return GetFundamentalsFileName(sCountry, nType, dDate)
            Case enuFileType.enuFundamentalsHistory
                Return GetFundamentalsHistoryFileName(sCountry, nType, dDate)
            Case enuFileType.enuSQLCommands
                Return GetSQLCommandsFileName(sCountry, nType, dDate)
            Case enuFileType.enuFileCommands
                Return GetFileCommandsFileName(sCountry, nType, dDate)
            Case enuFileType.enuGroupTrader
                Return GetGroupTraderFileName(sCountry, nType, dDate)
            Case Else
                ' Any other file type, including ones added to the enum without a case here, fails
                ' with its numeric value in the message.
                Throw New ApplicationException("Invalid file type: " & CInt(nFileType))
        End Select
    End Function

    ''' <summary>
    ''' Picks the bucket folder: the first character that is a letter or digit and not in
    ''' INVALID_FILE_CHARS. For example "^DJI" gives "D", and "123" gives "1".
    ''' </summary>
    Public Shared Function SymbolToPath(ByVal sSymbol As String) As String
        Dim nChar As Integer

        For nChar = 0 To sSymbol.Length - 1
            If Char.IsLetterOrDigit(sSymbol, nChar) AndAlso INVALID_FILE_CHARS.IndexOf(sSymbol(nChar)) < 0 Then
                ' The Char widens to String, which Option Strict allows, so the folder name is
                ' always exactly one character.
                Return sSymbol(nChar)
            End If
        Next nChar

        ' Reached for an empty symbol or one with no usable character, so all such symbols share
        ' one folder.
        Return "(Other)"
    End Function

    ''' <summary>
    ''' Escapes each character found in INVALID_FILE_CHARS as "{" plus its character code plus "}".
    ''' If '/' were in that set, "A/B" would become "A{47}B"; MakeReadableFileName reverses this.
    ''' </summary>
    Public Shared Function SymbolToFile(ByVal sSymbol As String) As String
        Dim nChar As Integer
        Dim sFileText, sFileName As String
        Dim i, nIndex As Integer

        sFileName = Nothing
        For nChar = 0 To sSymbol.Length - 1
            If INVALID_FILE_CHARS.IndexOf(sSymbol(nChar)) >= 0 Then
                sFileName &= "{" & Asc(sSymbol(nChar)).ToString() & "}"
            Else
                sFileName &= sSymbol(nChar)
            End If
        Next nChar

        ' Entries in masInvalidFileName ending in '?' are templates for digits 1 to 9: an entry
        ' "X?" matches "X1" through "X9". Other entries must match the whole name. Matching
        ' ignores case.
        For nIndex = 0 To masInvalidFileName.Length - 1
            If CType(masInvalidFileName(nIndex)(masInvalidFileName(nIndex).Length - 1), String) = "?" Then
                For i = 1 To 9
                    sFileText = masInvalidFileName(nIndex).Substring(0, masInvalidFileName(nIndex).Length - 1) & i.ToString()
                    If String.Compare(sFileName, sFileText, True) = 0 Then
                        ' A match is made usable by prefixing an underscore, so "x3" against
                        ' template "X?" gives "_x3"; the escape step above has already run.
                        Return "_" & sFileName
                    End If
                Next i
            Else
                If String.Compare(sFileName, masInvalidFileName(nIndex), True) = 0 Then
                    Return "_" & sFileName
                End If
            End If
        Next nIndex
        Return sFileName
    End Function

    ''' <summary>
    ''' Undoes SymbolToFile escaping: each "{digits}" becomes the character with that code, while a
    ''' brace with non-numeric content or no closing brace is copied literally.
    ''' </summary>
    Public Shared Function MakeReadableFileName(ByVal sFile As String) As String
        Dim i, n As Integer
        Dim sChar, sASCII As String

        For i = 0 To sFile.Length - 1
            If sFile(i) = "{" Then
                ' Searches from i+1, so a found brace is always after the opening one and the
                ' substring between them may be empty; an empty string is not numeric and is
                ' copied as is.
                n = sFile.IndexOf("}", i + 1)
                If n > 0 Then
                    sASCII = sFile.Substring(i + 1, n - i - 1)
                    If IsNumeric(sASCII) Then
                        sChar &= Chr(Integer.Parse(sASCII))
                        ' Moves i to the closing brace, and the For step then moves past it, so
                        ' "A{47}B" yields 'A', '/', 'B'.
                        i = n
                    Else
                        sChar &= sFile(i)
                    End If
                Else
                    sChar &= sFile(i)
                End If
            Else
                sChar &= sFile(i)
            End If
        Next i

        Return sChar
    End Function

    Public Shared Function FileToSymbol(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sFile As String) As TypeSymbol
        ' Takes the file name without its extension as the symbol text with no unescaping, so a
        ' "{nn}" escape stays in the symbol. The third argument is passed empty.
        Return New TypeSymbol(System.IO.Path.GetFileNameWithoutExtension(sFile), sCountry, "", nSymbolType)
    End Function

    ' NO LOCKING UTILITY - you must call this from locked code
    Private Function GetBarPosition(ByVal tSymbol As TypeSymbol, ByVal dBarDate As Date,
                                      ByRef tHeader As TypeHistHeader, ByRef dLastDate As Date, ByRef lBarPos As Long) As Boolean
        ' Scans bars from the end of the file toward the header, reading one at a time while the
        ' dates are not earlier than the one requested. It returns True with the byte offset of
        ' the bar whose date equals dBarDate, and always reports the date of the last bar in
        ' dLastDate.
        Dim lFileSize As Long
        Dim tBar As TypeBar
        Dim oFile As FileStream = Nothing
        Dim oBinaryReader As BinaryReader = Nothing
        Dim bFound, bFirst As Boolean

        ' Sets dLastDate to a fixed sentinel before any check, so callers get a defined value even
        ' when the file is missing, empty or has no bars.
        dLastDate = New Date(599266080000000000)
        Dim sHistFile As String = GetHistoryFileName(tSymbol)
        If Not File.Exists(sHistFile) Then Return False
        ' Opened with FileShare.None and the instance locking flag; the Finally below releases it
        ' on every exit, including the early Return False inside the loop.
        oFile = OpenFile(sHistFile, FileMode.Open, FileAccess.Read, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        Try
            oBinaryReader = New BinaryReader(oFile, Encoding.ASCII)
            If oFile.Length > 0 Then
                tHeader.FromBinary(oBinaryReader)
                ' Bytes after the header, the area that holds the bars.
                lFileSize = oFile.Length - tHeader.nSize

                If CInt(lFileSize / TypeBar.Size(tHeader.nPriceType)) > 0 Then
                    Dim lByteSize As Long = TypeBar.Size(tHeader.nPriceType)
                    ' normally the last bar is the last one in the file.
                    ' search for the bar from last to 1st - only while the bar date is later or equal to the requested one.
                    While lByteSize <= lFileSize And Not bFound
                        ' Each pass seeks lByteSize bytes back from the end: with 32-byte bars the
                        ' first pass reads the last bar, the second the one before it, until the
                        ' whole bar area is covered.
                        oBinaryReader.BaseStream.Seek(-lByteSize, SeekOrigin.End)
                        tBar.FromBinary(oBinaryReader, tHeader.nPriceType)
                        ' Only the first bar read, the last in the file, sets dLastDate.
                        If Not bFirst Then
                            'this is the last date
                            dLastDate = tBar.dDate
                            bFirst = True
                        End If
                        If tBar.dDate < dBarDate Then
                            ' Bars are taken to be in ascending date order, so once a bar is older
                            ' than the one requested no earlier bar can match and the scan stops.
                            Return False
                        ElseIf tBar.dDate = dBarDate Then
                            ' Reading the bar moved the stream past it, so one bar size is
                            ' subtracted. With a 64-byte header and three 32-byte bars, a match on
                            ' the last bar gives Position 160 minus 32, so lBarPos is 128.
                            lBarPos = oBinaryReader.BaseStream.Position - TypeBar.Size(tHeader.nPriceType)
                            bFound = True
                            Exit While
                        End If
                        lByteSize += TypeBar.Size(tHeader.nPriceType)
                    End While
                End If
            End If
        Finally
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing

            ' The reader wraps a stream that CloseFile has already closed; the reader is closed
            ' here as well.
            If oBinaryReader IsNot Nothing Then
                oBinaryReader.Close()
                oBinaryReader = Nothing
            End If
        End Try

        Return bFound
    End Function

    ' finds bar's date at specific position, assuming the position is after the header
    Private Function GetBarPosition(ByVal sHistFile As String, ByVal oReader As BinaryReader, ByVal dBarDate As Date,
                          ByRef tHeader As TypeHistHeader, ByRef lBarPos As Long) As Boolean
        Dim lFileSize As Long
        Dim tBar As TypeBar
        Dim lOrgPos As Long

        ' An empty stream returns before the Try, so its position is left untouched.
        If oReader.BaseStream.Length = 0 Then Return False

        Try
            ' Saved so the Finally restores the caller's position on every path, including the
            ' version exception.
            lOrgPos = oReader.BaseStream.Position

            ' Reads the header from the current position, so the caller must leave the stream at
            ' the start of the file.
            tHeader.FromBinary(oReader)
            ' A header version newer than HIST_FILE_VERSION is rejected as a probable corruption
            ' rather than parsed.
            If tHeader.nVersion > HIST_FILE_VERSION Then
                Throw New ApplicationException(sHistFile & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
            End If
            lFileSize = oReader.BaseStream.Length - tHeader.nSize

            If CInt(lFileSize / TypeBar.Size(tHeader.nPriceType)) = 0 Then Return False

            Dim lByteSize As Long = TypeBar.Size(tHeader.nPriceType)
            ' normally the last bar is the last one in the file
            ' search for the bar from last to 1st 
            While lByteSize <= lFileSize
                oReader.BaseStream.Seek(-lByteSize, SeekOrigin.End)
                tBar.FromBinary(oReader, tHeader.nPriceType)
                ' Unlike the locked overload, this accepts the nearest bar dated on or before
                ' dBarDate, so for bars dated the 1st, 3rd and 5th a request for the 4th returns
                ' the offset of the 3rd.
                If tBar.dDate <= dBarDate Then
                    lBarPos = oReader.BaseStream.Position - TypeBar.Size(tHeader.nPriceType)
                    Return True
                End If
                lByteSize += TypeBar.Size(tHeader.nPriceType)
            End While
        Finally
            oReader.BaseStream.Position = lOrgPos
        End Try
        Return False
    End Function

    ' NO LOCKING UTILITY - you must call this from locked code
    Private Function GetLastBarPosition(ByVal tSymbol As TypeSymbol, ByVal dBarDate As Date,
                                            ByRef tHeader As TypeHistHeader, ByRef dLastSavedDate As Date, ByRef lBarPos As Long) As Boolean
        Dim tBar As TypeBar
        Dim oFile As FileStream
        Dim oBinaryReader As BinaryReader = Nothing
        Dim bFound As Boolean

        ' Set to the same fixed sentinel as in GetBarPosition, for the same reason.
        dLastSavedDate = New Date(599266080000000000)

        'reading existing
        Dim sHistFile As String = GetHistoryFileName(tSymbol)
        If Not File.Exists(sHistFile) Then Return False
        oFile = OpenFile(sHistFile, FileMode.Open, FileAccess.Read, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        Try
            oBinaryReader = New BinaryReader(oFile, Encoding.ASCII)
            If oFile.Length > 0 Then

                tHeader.FromBinary(oBinaryReader)
                If tHeader.nVersion > HIST_FILE_VERSION Then
                    Throw New ApplicationException(sHistFile & ": Invalid history file version (" & tHeader.nVersion & "). Possible corrupted file.")
                End If

                ' Looks only at the final bar; a date matching an earlier bar is not found.
                If CInt((oFile.Length - tHeader.nSize) / TypeBar.Size(tHeader.nPriceType)) > 0 Then

                    oBinaryReader.BaseStream.Seek(-TypeBar.Size(tHeader.nPriceType), SeekOrigin.End)
                    tBar.FromBinary(oBinaryReader, tHeader.nPriceType)
                    'this is the last date
                    dLastSavedDate = tBar.dDate
                    ' Found only when the last saved bar has exactly the requested date; either
                    ' way dLastSavedDate carries the last date back to the caller.
                    If dLastSavedDate = dBarDate Then
                        lBarPos = oBinaryReader.BaseStream.Position - TypeBar.Size(tHeader.nPriceType)
                        bFound = True
                    End If
                End If
            End If
        Finally
            CloseFile(oFile, mbFileLocking)
            oFile = Nothing

            If oBinaryReader IsNot Nothing Then
                oBinaryReader.Close()
                oBinaryReader = Nothing
            End If
        End Try

        Return bFound
    End Function

    Public Function GetSymbolsDatabaseName(ByVal sCountry As String,
                                           ByVal nType As enuSymbolType) As String
        Return GetSymbolsDatabaseName(msRootPath, sCountry, nType, enuDatabaseType.enuWorking)
    End Function

    Public Shared Function GetSymbolsDatabaseName(ByVal sDBPath As String,
                                           ByVal sCountry As String,
                                           ByVal nType As enuSymbolType,
                                           ByVal nDatabaseType As enuDatabaseType) As String

        ' Adds a trailing backslash when one is missing; an empty sDBPath raises an index
        ' exception on this line.
        If sDBPath(sDBPath.Length - 1) <> "\"c Then
            sDBPath &= "\"
        End If
        ' Four name forms under root\country\: OriginalV1 adds a "~" prefix, Original a "_"
        ' prefix, Install a "_Install" suffix, and any other type the plain list name, each with
        ' the ".OTD" extension.
        If nDatabaseType = enuDatabaseType.enuOriginalV1 Then
            Return sDBPath & sCountry & "\~" & SymbolTypeToList(nType) & ".OTD"
        ElseIf nDatabaseType = enuDatabaseType.enuOriginal Then
            Return sDBPath & sCountry & "\_" & SymbolTypeToList(nType) & ".OTD"
        ElseIf nDatabaseType = enuDatabaseType.enuInstall Then
            Return sDBPath & sCountry & "\" & SymbolTypeToList(nType) & "_Install.OTD"
        Else
            Return sDBPath & sCountry & "\" & SymbolTypeToList(nType) & ".OTD"
        End If
    End Function

    Private Function GetSymbolsDatabaseName(ByVal nType As enuSymbolType) As String
        ' Bare file name with no folder, unlike the public overloads.
        Return SymbolTypeToList(nType) & ".OTD"
    End Function

    ''' <summary>
    ''' Returns the symbols database whose type is at the same index of manAllTypes; the two arrays
    ''' are read as parallel, one entry per type.
    ''' </summary>
    Public Function GetSymbolsDatabase(ByVal sCountry As String, ByVal nType As enuSymbolType) As CClientDatabase
        Dim i As Integer

        ' there are no symbol databases for futures periods - symbols belong to the main database.
        If nType = enuSymbolType.enuSymbolTypeFutureSpread Or nType = enuSymbolType.enuSymbolTypeFuture Then nType = enuSymbolType.enuSymbolTypeStock

        For i = 0 To manAllTypes.Length - 1
            If manAllTypes(i) = nType Then
                Return madbSymbols(i)
            End If
        Next

        ' A type not present in manAllTypes gives Nothing, so callers must check the result.
        Return Nothing
    End Function

    Public Sub DeleteFiles(ByVal sCountry As String,
                           ByVal nSymbolType As enuSymbolType,
                           ByVal nFileType As enuFileType)
        Dim anFiles, i As Integer
        Dim atFiles() As TypeFileInfo

        ' Lists the files through GetFileInfo with a fixed 1970 date and no archive flag, then
        ' deletes every name it returns; a failing delete throws and leaves the remaining files in
        ' place.
        GetFileInfo(nFileType, sCountry, nSymbolType, New Date(1970, 1, 1), False, atFiles, anFiles)
        For i = 0 To anFiles - 1
            File.Delete(atFiles(i).sFileName)
        Next
    End Sub

    Public Sub LoadDataFiles(ByVal sCountry As String,
                             ByVal nSymbolType As enuSymbolType,
                             ByVal nFileType As enuFileType,
                             ByRef atDataFiles() As TypeFileInfo,
                             ByRef nNumDataFiles As Integer)
        Dim anFiles, i As Integer
        Dim atFiles() As TypeFileInfo

        ' Cleared first so the count is correct even when no files are listed; atDataFiles itself
        ' is left unchanged in that case.
        nNumDataFiles = 0
        GetFileInfo(nFileType, sCountry, nSymbolType, New Date(1970, 1, 1), False, atFiles, anFiles)
        If anFiles <> 0 Then
            ' Sized for every candidate, then filled only with files whose LoadData call returns
            ' True, so the entries are packed in listing order.
            ReDim Preserve atDataFiles(anFiles - 1)
            For i = 0 To anFiles - 1
                If LoadData(nFileType, sCountry, nSymbolType,
                        atFiles(i).dFileDate, atFiles(i).bArchive,
                        atFiles(i).bTimeStamps,
                        atFiles(i).colData) Then
                    atDataFiles(nNumDataFiles) = atFiles(i)
                    nNumDataFiles += 1
                End If
            Next i
            If anFiles <> nNumDataFiles Then
                ' Trims unused slots; when no file loads, the upper bound of -1 leaves an empty
                ' array.
                ReDim Preserve atDataFiles(nNumDataFiles - 1)
            End If
        End If
    End Sub

    Public Shared Function GetSubscriptionsFileDescriptor(ByVal nPSType As enuSubscriptionType) As String
        ' Suffix used to tell subscription files apart; any other subscription type gets an empty
        ' suffix.
        Select Case nPSType
            Case enuSubscriptionType.enuPatternScans
                Return ".PatternScans"
            Case enuSubscriptionType.enuSqueezeTrigger
                Return ".SqueezeTrigger"
            Case Else
                Return ""
        End Select
    End Function

    Public Function GetSubscriptionsFileName(ByVal sCountry As String,
                                          ByVal nType As enuSymbolType,
                                          ByVal sSubscription As String,
                                          ByVal sItem As String,
                                          ByVal bGenericFile As Boolean,
                                          ByVal dDate As Date) As String
        Return GetSubscriptionsFileName(msRootPath, sCountry, nType, sSubscription, sItem, bGenericFile, dDate)
    End Function

    Public Shared Function GetSubscriptionsFileName(ByVal sRootPath As String,
                                                    ByVal sCountry As String,
                                                    ByVal nType As enuSymbolType,
                                          ByVal sSubscription As String,
                                          ByVal sItem As String,
                                          ByVal bGenericFile As Boolean,
                                          ByVal dDate As Date) As String
        Return GetSubscriptionsPath(sRootPath, sCountry, nType, sSubscription) & "\" & DateToFile(dDate) & "." & sSubscription &
                CType(IIf(sItem.Length = 0, "", " " & sItem), String) & CType(IIf(bGenericFile, GENERIC_UPDATE_EXT, SUBSCRIPTIONS_EXT), String)
    End Function

    Public Function GetSubscriptionsPath(ByVal sCountry As String,
                                          ByVal nType As enuSymbolType,
                                          ByVal sSubscription As String) As String
        Return GetSubscriptionsPath(msRootPath, sCountry, nType, sSubscription)
    End Function

    Public Shared Function GetSubscriptionsPath(ByVal sRootPath As String, ByVal sCountry As String,
                                                ByVal nType As enuSymbolType, ByVal sSubscription As String) As String
        ' An empty subscription puts the symbol-type folder directly under Subscriptions instead
        ' of under a named subfolder.
        If sSubscription.Length = 0 Then
            Return sRootPath & "\" & sCountry & "\Subscriptions\" & SymbolTypeToPath(nType)
        Else
            Return sRootPath & "\" & sCountry & "\Subscriptions\" & sSubscription & "\" & SymbolTypeToPath(nType)
        End If
    End Function

    Public Function GetRootSubscriptionsPath(ByVal sCountry As String) As String
        Return msRootPath & "\" & sCountry & "\Subscriptions"
    End Function

    '  opening an OS file: to be used instead of a direct open to avoid multiple applications opening the same file simultaneously
    Public Shared Function OpenFile(ByVal sPath As String, ByVal nMode As FileMode, ByVal nAccess As FileAccess, ByVal nShare As FileShare,
                                    ByVal bUseFileLocking As Boolean, ByVal nTimeout As Integer) As FileStream
        ' Tries to open the file, retrying every 10 ms until nTimeout milliseconds have passed
        ' since the first try, and then throws a timeout CNSException with the number of failed
        ' tries.
        Dim nFailures As Integer
        Dim dStartTime As Date
        Dim tsTimeout As TimeSpan

        dStartTime = Date.Now
        tsTimeout = TimeSpan.FromMilliseconds(nTimeout)

        Do
            Try
                ' The optional lock is taken before the open and is given the same timeout.
                If bUseFileLocking Then LockFile(sPath, nShare, nTimeout)
                Try
                    Return File.Open(sPath, nMode, nAccess, nShare)
                Catch
                    ' If the open fails, the lock just taken is released before the exception
                    ' continues, so a failed try never leaves a lock held.
                    If bUseFileLocking Then UnlockFile(sPath)
                    Throw
                End Try
            Catch oExcpt As IOException
                NSLogException(oExcpt)
                nFailures += 1
            End Try
            Threading.Thread.Sleep(10)
        Loop While tsTimeout >= Date.Now.Subtract(dStartTime)

        Throw New CNSException(enuNSError.enuTimeout, String.Format("Access to {0} timeout. NumTrials={1}", sPath, nFailures))
    End Function

    '  closing an OS file: to be used instead of a close to maintain proper counters
    Public Shared Sub CloseFile(ByVal oFile As FileStream, ByVal bUseFileLocking As Boolean)
        ' The name is read before closing so that the lock can be released by path afterwards.
        Dim sFileName As String = Nothing

        Try
            sFileName = oFile.Name
            oFile.Close()
        Finally
            ' Unlocks even when Close throws; with a Nothing stream the Name read fails, sFileName
            ' stays Nothing and no unlock is tried.
            If bUseFileLocking And (sFileName IsNot Nothing) Then UnlockFile(sFileName)
        End Try
    End Sub

End Class
