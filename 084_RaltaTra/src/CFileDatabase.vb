Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modStringUtils
Imports OSUtility.modUtility

Partial Public Class CFileDatabase
    Inherits COmniDatabase

    Public Const QUOTES_EXT As String = ".quo" 'Quotes file extension.
    Public Const CORRECTIONS_EXT As String = ".cor" 'Corrections file extension.
    Public Const CACHE_CORRECTIONS_EXT As String = ".ccr" 'Cache corrections file extension.
    Public Const HISTORY_EXT As String = ".his" 'History file extension.
    Public Const SPLITS_EXT As String = ".spl" 'Splits file extension.
    Public Const DIVIDENDS_EXT As String = ".div" 'Dividends file extension.
    Public Const SYMUPD_EXT As String = ".ca" 'Symbols update file extension.
    Public Const SYMUPDV2_EXT As String = ".ca2" 'Symbols update file extension.
    Public Const FUNDAMENTAL_EXT As String = ".fun" 'Fundamentals file extension.
    Public Const FUNCRITERIA_EXT As String = ".fcr"
    Public Const FUNINDGROUP_EXT As String = ".fgp"
    Public Const FUNLISTCAT_EXT As String = ".fct"
    Public Const FUNLISTS_EXT As String = ".fls"
    Public Const DBUPGRADE_EXT As String = ".dbu" 'Database upgrade file extension.
    Public Const SQLCMD_EXT As String = ".sql" 'Sql command file extension.
    Public Const FILECMD_EXT As String = ".fcm" 'File command file extension.
    Public Const GROUPTRADER_EXT As String = ".grp" 'Group trader file extension.
    Public Const SUBSCRIPTIONS_EXT As String = ".ps" 'Subscriptions file extension.
    Public Const GENERIC_UPDATE_EXT As String = ".upd"
    Public Const INFO_EXT As String = ".inf"

    Public Const FUNDAMENTALS_HISTORY_EXT As String = ".fis"

    Public Const LOCK_TIMEOUT As Integer = 15000 'Lock timeout.
    ''' <summary>
    ''' The doubled quote inside the literal stands for one double-quote character. The set is \ / :
    ''' * ? " &lt; &gt; |.
    ''' </summary>
    Public Const INVALID_FILE_CHARS As String = "\/:*?""<>|" 'Invalid file characters.

    'Directory members.
    Private msRootPath As String 'Root path.

    'Share members.
    Private msMapDrive As String 'Mapped drive.

    'Options members.
    Private mbFileLocking As Boolean 'Indicates if the files must be locked.
    Private mbSplitsAdjustment As Boolean 'Indicates if the quotes are split adjusted.
    Private mbDividendAdjustment As Boolean 'Indicates if the quotes are dividend adjusted.
    Private mnFundsGroups As modGeneral.enuFundsGroups 'Funds groups used.

    'Types supported members.
    Private manAllTypes() As enuSymbolType 'Types supported.

    'Symbols database members.
    Private madbSymbols() As CClientDatabase 'All the symbol types supported.

    ''' <summary>
    ''' This is the ANSI profile API. lpReturnedString must be a preallocated buffer of at least
    ''' nSize characters, and the return value is the number of characters copied.
    ''' </summary>
    Private Declare Function NativeGPPS Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal sDefault As String, _
         ByVal lpReturnedString As String, _
         ByVal nSize As Integer, _
         ByVal lpFileName As String) As Integer

    Private Declare Function NativeWPPS Lib "kernel32" Alias "WritePrivateProfileStringA" _
        (ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal sValue As String, _
         ByVal sFileName As String) As Integer

    ''' <summary>
    ''' This overload passes an Integer in place of the value string, so calls with a number bind
    ''' here.
    ''' </summary>
    Private Declare Function NativeWPPS Lib "kernel32" Alias "WritePrivateProfileStringA" _
        (ByVal sSection As String, _
         ByVal sItem As String, _
         ByVal nValue As Integer, _
         ByVal sFileName As String) As Integer

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Private Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure

    <DllImport("mpr.dll", CharSet:=CharSet.Unicode)> _
    Private Shared Function WNetAddConnection2(ByRef lpNetResource As NETRESOURCE, _
                                               ByVal lpPassword As String, _
                                               ByVal lpUserName As String, _
                                               ByVal dwFlags As Integer) As Integer
    End Function

    Public Shared SHARE_SEPARATOR As Char = "|"c 'Share separator.
    Public Shared MACHINE_SEPARATOR As Char = ":"c 'Machine separator.

    Private Shared masInvalidFileName() As String = {"NUL", "LPT?", "COM?", "PRN", "AUX", "CON"} 'Array of invalid file names.

    Private Shared masFundamentalKey() As String = {"MGTICKER", "DatePosted"} 'Key for the fundamental data.

    Private Shared masFundamentalHistoryKey() As String = {"PeriodEndDate", "Symbol"} 'Key for the fundamental history data.
    ''' <summary>
    ''' Entries pair by index with masFundamentalHistoryKey, so both arrays must keep the same
    ''' length and order.
    ''' </summary>
    Private Shared masFundamentalHistoryKeyType() As String = {"D", "S"} 'Field types of the key for the fundamental history data.

    Private moListCachedTypes As New SortedList 'Cached Symbol types.

    'Constructor.
    '-----------
    Public Sub New(ByVal nSymbolType As enuSymbolType)

        'Allocate the space for all the Symbol database objects and set them to the symbol type specified.
        '-------------------------------------------------------------------------------------------------------
        ReDim manAllTypes(0)
        ' A database is created for this single type only. Every loop in the class then runs once.
        manAllTypes(0) = nSymbolType
        ' madbSymbols always has the same length as manAllTypes. Index N of one array belongs to
        ' index N of the other, and every loop in this class relies on that.
        ReDim madbSymbols(0 To manAllTypes.Length - 1)

        'Set default members.
        '----------------------
        msMapDrive = ""
        mbFileLocking = True
        mnFundsGroups = modGeneral.enuFundsGroups.All

    End Sub

    'Be helpfull, set myself to all the symbol types (Equity, Index, Future, Option, Fund, and Forex).
    Public Sub New()

        'Allocate the space for all the Symbol database objects and set them to the symbol type specified.
        '-------------------------------------------------------------------------------------------------------
        ReDim manAllTypes(4)
        ' This constructor always covers exactly these five types. News is not among them.
        manAllTypes(0) = enuSymbolType.enuSymbolTypeStock 'I'
        manAllTypes(1) = enuSymbolType.enuSymbolTypeOption 'O'
        manAllTypes(2) = enuSymbolType.enuSymbolTypeFuture 'F'
        manAllTypes(3) = enuSymbolType.enuSymbolTypeIndex 'X'
        manAllTypes(4) = enuSymbolType.enuSymbolTypeForex

        ReDim madbSymbols(0 To manAllTypes.Length - 1)

        'Set default members.
        '----------------------
        msMapDrive = ""
        mbFileLocking = True
        mnFundsGroups = modGeneral.enuFundsGroups.All

    End Sub


    'Initialize the file database object.
    '--------------------------------------
    Public Sub Initialize( _
        ByVal sRootPath As String, _
        ByVal sCountry As String, _
        ByVal bClientDatabase As Boolean, _
        ByVal bFileLocking As Boolean, _
        ByVal bSymbolObjects As Boolean, _
        ByVal bSplitsAdjustment As Boolean, _
        ByVal bDividendAdjustment As Boolean)

        ' bDeferOpenObjects defaults to False, so this overload opens the symbol objects straight
        ' away.
        Initialize(sRootPath, sCountry, bClientDatabase, bFileLocking, bSymbolObjects, bSplitsAdjustment, bDividendAdjustment, False)

    End Sub

    Public Sub Initialize( _
        ByVal sRootPath As String, _
        ByVal sCountry As String, _
        ByVal bClientDatabase As Boolean, _
        ByVal bFileLocking As Boolean, _
        ByVal bSymbolObjects As Boolean, _
        ByVal bSplitsAdjustment As Boolean, _
        ByVal bDividendAdjustment As Boolean, _
        ByVal bDeferOpenObjects As Boolean)

        'Save the options.
        '-------------------
        mbFileLocking = bFileLocking
        mbSplitsAdjustment = bSplitsAdjustment
        mbDividendAdjustment = bDividendAdjustment

        'Set the members.
        '------------------
        msRootPath = sRootPath 'Save the root path.
        ' sRootPath must not be empty, because reading its last character throws on an empty
        ' string. The trailing backslash is required: every path below is built by plain
        ' concatenation, so a root of "C:\Data" becomes "C:\Data\".
        If msRootPath.Chars(msRootPath.Length - 1) <> "\"c Then msRootPath &= "\" 'Add a backslash at the end if needed.

        'Make sure the root path exists.
        '----------------------------------
        If Not DirectoryExists(msRootPath) Then
            MkDir(msRootPath)
        End If

        Dim nCntr As Integer


        Dim sPath As String
        Dim sPath1 As String

        For nCntr = 0 To manAllTypes.Length - 1

            'Make sure the database path needed for the client exists.
            '-----------------------------------------------------------
            Dim bFundamental As Boolean = (manAllTypes(nCntr) <> enuSymbolType.enuSymbolTypeFuture) AndAlso (manAllTypes(nCntr) <> enuSymbolType.enuSymbolTypeInvalid) AndAlso (manAllTypes(nCntr) <> enuSymbolType.enuSymbolTypeForex)

            sPath = GetQuotesPath(sCountry, manAllTypes(nCntr))
            If Not DirectoryExists(sPath) Then
                MkDir(sPath)
            End If

            'Make sure all the quote lock dat files are deleted from the quote path.
            '---------------------------------------------------------------------
            If mbFileLocking Then
                ' Lock files left in the quotes folder are cleared before any database is opened.
                ' This happens only when file locking is on.
                Call UnlockAllFiles(sPath)
            End If

            sPath = GetHistoryPath(sCountry, manAllTypes(nCntr))
            If Not DirectoryExists(sPath) Then
                MkDir(sPath)
            End If

            'Make sure the path is unlocked.
            '--------------------------------
            If mbFileLocking Then
                Call UnlockAllFiles(sPath)
            End If

            'Make sure all the lock dat files are deleted from the history path.
            '------------------------------------------------------------------------
            If mbFileLocking Then
                Call UnlockAllFiles(sPath)
            End If

            'Open the symbol database.
            '----------------------------
            If bClientDatabase Then

                sPath = GetSymbolsDatabaseName(msRootPath, sCountry, manAllTypes(nCntr), CFileDatabase.enuDatabaseType.enuOriginal)
                If Not FileExists(sPath) Then

                    'Copy the database if the database is an old one.
                    '--------------------------------------------------
                    sPath1 = GetSymbolsDatabaseName(msRootPath, sCountry, manAllTypes(nCntr), CFileDatabase.enuDatabaseType.enuOriginalV1)
                    ' The older V1 file is copied to the current name only when the current file
                    ' is missing. A copy failure is logged and initialization continues.
                    If System.IO.File.Exists(sPath1) Then
                        Try
                            System.IO.File.Copy(sPath1, sPath)
                            ' Setting the attributes to Archive alone also clears any read-only
                            ' flag the copied file carried, so the copy can be written to.
                            System.IO.File.SetAttributes(sPath, IO.FileAttributes.Archive)
                        Catch ex As Exception
                            LogError(ex, Err.Number, Err.Description, True)
                        End Try
                    End If


                End If

                sPath = GetSymbolsDatabaseName(sCountry, manAllTypes(nCntr))
                If Not FileExists(sPath) Then

                    'Copy the database from App.Path if the database is not present.
                    '----------------------------------------------------------------
                    sPath1 = AppPath & "\_" & GetSymbolsDatabaseName(manAllTypes(nCntr))
                    If FileExists(sPath1) Then
                        System.IO.File.Copy(sPath1, sPath)
                        System.IO.File.SetAttributes(sPath, IO.FileAttributes.Archive)
                        ' A database copied from the seed is opened without bDeferOpenObjects, so
                        ' it is not deferred even when the caller asked for deferral.
                        madbSymbols(nCntr) = New CClientDatabase(sCountry, manAllTypes(nCntr), sPath, bFundamental)
                    Else
                        ' When there is no seed, the slot stays Nothing. OpenObjectsFinished,
                        ' InitializeStatus and Terminate skip Nothing slots.
                        LogMsg("CFileDatabase.Initialize", "Symbols database not available for {0}", SymbolTypeToList(manAllTypes(nCntr)))
                    End If

                Else

                    'Compact the symbol database.
                    '------------------------------
                    If bFundamental Then
                        modDBUtils.CompactDatabase(sPath, "Ini") 'Don't compact this type, something go wrong when it does.
                    End If

                    'Create the symbols database object.
                    '-------------------------------------
                    madbSymbols(nCntr) = New CClientDatabase(sCountry, manAllTypes(nCntr), sPath, bFundamental, bDeferOpenObjects)

                End If

            End If

            'Load the split files.
            '-----------------------
            If bSplitsAdjustment Then
                Call LoadSplitFiles(sCountry, manAllTypes(nCntr))
            End If

            'Load the dividend files.
            '--------------------------
            If bDividendAdjustment Then
                Call LoadDividendFiles(sCountry, manAllTypes(nCntr))
            End If

        Next

    End Sub

    Public Function OpenObjectsFinished() As Boolean
        Dim ndx As Integer

        For ndx = 0 To manAllTypes.Length - 1
            ' An empty slot counts as finished, so types whose database was never created do not
            ' hold up the wait.
            If madbSymbols(ndx) IsNot Nothing AndAlso Not madbSymbols(ndx).mbDeferLoadDone Then
                Return False
            End If
        Next

        Return True
    End Function

    Friend Sub WaitOpenObjectsFinished()
        Dim t1 As Date = Now
        ' This waits at most 15 seconds and then returns even if deferred opens are still running.
        ' Callers cannot assume every object is open afterwards. DoEvents keeps the Windows Forms
        ' message loop alive while waiting on the UI thread.
        Do Until OpenObjectsFinished() OrElse t1.AddSeconds(15) <= Now
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    'Initialize the file database object.
    '--------------------------------------
    Public Sub Initialize( _
        ByVal sCountry As String, _
        ByVal sShare As String, _
        ByVal sDrive As String, _
        ByVal sUser As String, _
        ByVal sPassword As String, _
        ByVal bSymbolInfo As Boolean, _
        ByVal bFileLocking As Boolean, _
        ByVal bSplitsAdjustment As Boolean, _
        ByVal bDividendAdjustment As Boolean)

        Dim sRootPath As String 'Will contain the root path.

        ' A share that starts with a backslash is treated as a UNC path and mapped to sDrive. Any
        ' other value is used directly as the root path. sShare must not be empty, because reading
        ' its first character throws.
        If sShare(0) = "\"c Then

            'Reset the smart mapping so that reconnecting to the server won't attempt
            '  to restore previously disconnected drives (exclusive use, no taking out Jobs).
            '--------------------------------------------------------------------------------
            Dim sCmdLine As String
            Dim netCmdProcess As Process

            ' Persistent connections are switched off before mapping, so the drive mapped below is
            ' not restored at the next logon. A non-zero exit code from NET.EXE aborts
            ' initialization.
            sCmdLine = "USE /PERSISTENT:NO"
            netCmdProcess = Process.Start("NET.EXE", sCmdLine)
            netCmdProcess.WaitForExit()

            If netCmdProcess.ExitCode <> 0 Then
                Throw New CNSException(enuNSError.enuConfigError, _
                    String.Format("Couldn't set PERSISTENT setting. NET process exit code={0}", netCmdProcess.ExitCode))
            End If

            'Map the share drive.
            '--------------------
            If Not DirectoryExists(sDrive) Then

                Dim nrShare As New NETRESOURCE
                nrShare.dwType = 1 'Disk resource.
                nrShare.lpLocalName = sDrive
                nrShare.lpRemoteName = sShare
                Dim nResult As Integer = WNetAddConnection2(nrShare, sPassword, sUser, 0)

                If nResult <> 0 Then
                    Throw New CNSException(enuNSError.enuConfigError, _
                        String.Format("Couldn't map the database drive. Error code={0}", nResult))
                End If
            End If

            'Set the root path.
            '------------------
            sRootPath = sDrive & "\"

            'Save the map drive.
            '---------------------
            msMapDrive = sDrive

        Else

            'Set the root path to the share name.
            '--------------------------------------
            sRootPath = sShare

            'Reset the map drive.
            '----------------------
            msMapDrive = ""

        End If

        ' bSymbolInfo becomes bClientDatabase, and bSymbolObjects is always True. Through the
        ' seven-argument overload, bDeferOpenObjects is False.
        Initialize(sRootPath, sCountry, bSymbolInfo, bFileLocking, True, bSplitsAdjustment, bDividendAdjustment)

    End Sub

    'Initialize the status members.
    '-------------------------------
    Public Sub InitializeStatus( _
        ByVal delStatus As DelegateStatus, _
        ByVal delProgress As DelegateProgress, _
        ByVal delIsCancelled As DelegateIsCancelled)

        Dim nCntr As Integer

        For nCntr = 0 To manAllTypes.Length - 1
            ' Empty slots, left when no seed database was found, are skipped.
            If madbSymbols(nCntr) IsNot Nothing Then
                madbSymbols(nCntr).InitializeStatus(delStatus, delProgress, delIsCancelled)
            End If
        Next

    End Sub

    'Terminate.
    '----------
    Public Sub Terminate()

        Dim nCntr As Integer

        'Wait for all open objects to finish before disposing of the database objects.
        '------------------------------------------------------------------------------
        WaitOpenObjectsFinished()

        'Close all the databases.
        '-------------------------
        For nCntr = 0 To manAllTypes.Length - 1
            If madbSymbols(nCntr) IsNot Nothing Then
                ' Each slot is set to Nothing after Dispose, so a second Terminate call skips it.
                madbSymbols(nCntr).Dispose()
                madbSymbols(nCntr) = Nothing
            End If
        Next

        'Unmap the mapped drive if a share was used.
        '----------------------------------------------
        If msMapDrive.Length Then

            Dim sCmdLine As String
            Dim netCmdProcess As Process

            sCmdLine = String.Format("USE {0} /DELETE", msMapDrive)
            netCmdProcess = Process.Start("NET.EXE", sCmdLine)
            netCmdProcess.WaitForExit()

            ' A failed unmap is only logged, so Terminate still finishes after the databases are
            ' closed.
            If netCmdProcess.ExitCode <> 0 Then
                LogMsg("CFileDatabase.Terminate", "Failed to delete the map drive. NET process exit code={0}.", netCmdProcess.ExitCode)
            End If

        End If

    End Sub

    Public WriteOnly Property FundsGroups() As modGeneral.enuFundsGroups
        Set(ByVal nGFundsGroups As modGeneral.enuFundsGroups)

            mnFundsGroups = nGFundsGroups

        End Set
    End Property

    'Get the root path.
    '--------------------
    Public ReadOnly Property RootPath() As String
        Get
            RootPath = msRootPath
        End Get
    End Property

    'Get the symbol types used.
    '-----------------------------
    Public ReadOnly Property SymbolTypes() As enuSymbolType()
        Get
            ' This returns the internal array itself, not a copy. Changing its elements changes
            ' the types this object iterates over.
            SymbolTypes = manAllTypes
        End Get
    End Property


    'Write the last updated hlst date.
    '----------------------------------
    Public Property LastHistDate(ByVal sCountry As String, _
                                         ByVal nSymbolType As enuSymbolType) As Date
        Get
            LastHistDate = GetSymbolsDatabase(sCountry, nSymbolType).LastHistDate()
        End Get
        Set(ByVal dLastHistDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).LastHistDate = dLastHistDate
        End Set
    End Property

    'Write the last updated hlst date.
    '----------------------------------
    Public Shared Property LastHistDate(ByVal sRootPath As String, _
                                                ByVal sCountry As String, _
                                                ByVal nSymbolType As enuSymbolType) As Date
        Get
            'Read the last hist date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            ' A missing .OTD file returns the #1/1/1900# sentinel instead of throwing.
            If Not System.IO.File.Exists(sPath) Then
                LastHistDate = #1/1/1900#
                Exit Property
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            LastHistDate = ciniData.LoadData("DBInfo", "LastHistDate", #1/1/1900#)

            ciniData.Dispose()
        End Get
        Set(ByVal dLastHistDate As Date)
            'Write the last hist date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                ' When the .OTD file is missing, the value is dropped without any error.
                Return
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            ciniData.SaveData("DBInfo", "LastHistDate", dLastHistDate)
            ciniData.Dispose()
        End Set
    End Property

    'Write the last complete download date.
    '----------------------------------------
    Public Property LastCompleteDate(ByVal sCountry As String, _
                                     ByVal nSymbolType As enuSymbolType) As Date
        Get
            LastCompleteDate = GetSymbolsDatabase(sCountry, nSymbolType).LastCompleteDate()
        End Get
        Set(ByVal dLastCompleteDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).LastCompleteDate = dLastCompleteDate
        End Set
    End Property

    'Write the last complete download date.
    '----------------------------------------
    Public Shared Property LastCompleteDate(ByVal sRootPath As String, _
                                            ByVal sCountry As String, _
                                            ByVal nSymbolType As enuSymbolType) As Date
        Get
            'Read the last complete date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                LastCompleteDate = #1/1/1900#
                Exit Property
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            LastCompleteDate = ciniData.LoadData("DBInfo", "LastCompleteDate", #1/1/1900#)
            ' An unset LastCompleteDate falls back to LastHistDate. For example, with no stored
            ' complete date and LastHistDate 3/5, the result is 3/5. When both are unset, the
            ' result is still #1/1/1900#.
            If LastCompleteDate = #1/1/1900# Then
                LastCompleteDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If

            ciniData.Dispose()
        End Get
        Set(ByVal dLastCompleteDate As Date)
            'Write the last complete date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            ' As in the other shared setters, nothing is written when the .OTD file does not
            ' exist.
            If Not System.IO.File.Exists(sPath) Then
                Return
            End If


            Dim ciniData As New CIni(sPath, "Ini")
            ciniData.SaveData("DBInfo", "LastCompleteDate", dLastCompleteDate)
            ciniData.Dispose()
        End Set
    End Property

    'Write the last complete download date.
    '----------------------------------------
    Public Property FundamentalsDate(ByVal sCountry As String, _
                                     ByVal nSymbolType As enuSymbolType) As Date
        Get
            FundamentalsDate = GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsDate
        End Get
        Set(ByVal dFundamentalsDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsDate = dFundamentalsDate
        End Set
    End Property

    'Write the last complete download date.
    '----------------------------------------
    Public Shared Property FundamentalsDate(ByVal sRootPath As String, _
                                            ByVal sCountry As String, _
                                            ByVal nSymbolType As enuSymbolType) As Date
        Get
            'Read the last fundamental complete date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                FundamentalsDate = #1/1/1900#
                Exit Property
            End If


            Dim ciniData As New CIni(sPath, "Ini")
            FundamentalsDate = ciniData.LoadData("DBInfo", "LastFundamentalCompleteDate", #1/1/1900#)
            ' An unset fundamentals date falls back to LastHistDate, just as LastCompleteDate
            ' does.
            If FundamentalsDate = #1/1/1900# Then
                FundamentalsDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If

            ciniData.Dispose()
        End Get
        Set(ByVal dFundamentalsDate As Date)
            'Write the last fundamental complete date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                Return
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            ciniData.SaveData("DBInfo", "LastFundamentalCompleteDate", dFundamentalsDate)
            ciniData.Dispose()
        End Set
    End Property

    'Get or set the last updated fundamentals.
    '------------------------------------------
    Public Property FundamentalsLastUpdated(ByVal sCountry As String, _
                                            ByVal nSymbolType As enuSymbolType) As Date
        Get
            FundamentalsLastUpdated = GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsLastUpdated
        End Get
        Set(ByVal dFundamentalsLastUpdated As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsLastUpdated = dFundamentalsLastUpdated
        End Set
    End Property

    'Get or set the last updated fundamentals history.
    '--------------------------------------------------
    Public Property FundamentalsHistoryLastUpdated(ByVal sCountry As String, _
                                                   ByVal nSymbolType As enuSymbolType) As Date
        Get
            FundamentalsHistoryLastUpdated = GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsHistoryLastUpdated
        End Get
        Set(ByVal Value As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsHistoryLastUpdated = Value
        End Set
    End Property

    'Get or Set the subscriptions date.
    '------------------------------------
    Public Property SubscriptionsDate(ByVal sCountry As String, _
                                      ByVal nSymbolType As enuSymbolType, _
                                      ByVal bData As Boolean) As Date
        Get
            SubscriptionsDate = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsDate(bData)

        End Get
        Set(ByVal dSubscriptionsDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsDate(bData) = dSubscriptionsDate
        End Set
    End Property

    'Get or Set the subscriptions last updated date.
    '-------------------------------------------------
    Public Property SubscriptionsLastUpdated(ByVal sCountry As String, _
                                             ByVal nSymbolType As enuSymbolType, _
                                             ByVal bData As Boolean) As Date
        Get
            SubscriptionsLastUpdated = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData) = dSubscriptionsLastUpdated
        End Set
    End Property

    'Get or set the Subscriptions last updated in local time.
    '----------------------------------------------------------
    Public Property SubscriptionsLastUpdatedLocalTime(ByVal sCountry As String, _
                                                      ByVal nSymbolType As enuSymbolType) As Date
        Get
            SubscriptionsLastUpdatedLocalTime = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedLocalTime
        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedLocalTime = dSubscriptionsLastUpdated
        End Set
    End Property

    'Get or set the subscription date.
    '------------------------------------
    Public Property SubscriptionDate(ByVal sCountry As String, _
                                     ByVal nSymbolType As enuSymbolType, _
                                     ByVal sSubscription As String) As Date
        Get
            SubscriptionDate = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionDate(sSubscription)
        End Get
        Set(ByVal dSubscriptionsDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionDate(sSubscription) = dSubscriptionsDate
        End Set
    End Property

    'Get or set the last updated subscription date.
    '-------------------------------------------------
    Public Property SubscriptionLastUpdated(ByVal sCountry As String, _
                                            ByVal nSymbolType As enuSymbolType, _
                                            ByVal sSubscription As String) As Date
        Get
            SubscriptionLastUpdated = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionLastUpdated(sSubscription)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionLastUpdated(sSubscription) = dSubscriptionsLastUpdated
        End Set
    End Property

    'Get or Set the LastOmniScanEntitledDate.
    '------------------------------------------
    Public Property LastOmniScanEntitledDate(ByVal sCountry As String, _
                                             ByVal nSymbolType As enuSymbolType) As Date
        Get
            ' A type with no open database reads as #1/1/1900# instead of failing.
            Dim sdb As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            If sdb Is Nothing Then
                LastOmniScanEntitledDate = #1/1/1900#
            Else
                LastOmniScanEntitledDate = sdb.LastOmniScanEntitledDate
            End If
        End Get
        Set(ByVal dLastOmniScanEntitledDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).LastOmniScanEntitledDate = dLastOmniScanEntitledDate
        End Set
    End Property

    'Get or Set IsEntitledForOmniScan.
    '----------------------------------
    Public Property IsEntitledForOmniScan(ByVal sProduct As String, ByVal sCountry As String, _
                                          ByVal nSymbolType As enuSymbolType) As Boolean
        Get
            ' A type with no open database reads as not entitled.
            Dim sdb As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            If sdb Is Nothing Then
                IsEntitledForOmniScan = False
            Else
                IsEntitledForOmniScan = sdb.IsEntitledForOmniScan(sProduct)
            End If
        End Get
        Set(ByVal bEntitled As Boolean)
            GetSymbolsDatabase(sCountry, nSymbolType).IsEntitledForOmniScan(sProduct) = bEntitled
        End Set
    End Property

    'Write the last updated date.
    '-------------------------------
    Public Property LastUpdatedDate(ByVal sCountry As String, _
                                    ByVal nSymbolType As enuSymbolType) As Date
        Get
            LastUpdatedDate = GetSymbolsDatabase(sCountry, nSymbolType).LastUpdatedDate()
        End Get
        Set(ByVal dLastUpdatedDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).LastUpdatedDate = dLastUpdatedDate
        End Set
    End Property

    'Write the last updated date.
    '-------------------------------
    Public Shared Property LastUpdatedDate(ByVal sRootPath As String, _
                                    ByVal sCountry As String, _
                                    ByVal nSymbolType As enuSymbolType) As Date
        Get
            'Read the last updated date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                LastUpdatedDate = #1/1/1900#
                Exit Property
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            LastUpdatedDate = ciniData.LoadData("DBInfo", "LastUpdatedDate", #1/1/1900#)
            ' An unset LastUpdatedDate falls back to LastHistDate, so a database that was never
            ' updated reports its history date.
            If LastUpdatedDate = #1/1/1900# Then
                LastUpdatedDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If

            ciniData.Dispose()
        End Get
        Set(ByVal dLastUpdatedDate As Date)
            'Write the last updated date.
            '-------------------------------
            Dim sPath As String

            'Open the database if its not opened yet.
            '------------------------------------------
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not System.IO.File.Exists(sPath) Then
                Return
            End If

            Dim ciniData As New CIni(sPath, "Ini")
            ciniData.SaveData("DBInfo", "LastUpdatedDate", dLastUpdatedDate)
            ciniData.Dispose()
        End Set
    End Property

    'Get or Set a Subscriptions Last Updated Date.
    '------------------------------------------------
    Public Property SubscriptionsLastUpdatedDate(ByVal sCountry As String, _
                                                 ByVal nSymbolType As enuSymbolType, _
                                                 ByVal bData As Boolean) As Date
        Get
            SubscriptionsLastUpdatedDate = GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedDate(bData)
        End Get
        Set(ByVal dLastUpdatedDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedDate(bData) = dLastUpdatedDate
        End Set
    End Property


    'Write the last hist updat date.
    '-------------------------------
    Public Property LastHistUpdateDate(ByVal sCountry As String, _
                                       ByVal nSymbolType As enuSymbolType) As Date
        Get
            LastHistUpdateDate = GetSymbolsDatabase(sCountry, nSymbolType).LastHistUpdateDate()
        End Get
        Set(ByVal dLastHistUpdateDate As Date)
            GetSymbolsDatabase(sCountry, nSymbolType).LastHistUpdateDate = dLastHistUpdateDate
        End Set
    End Property

    'Get whether symbol database is set for partial batch download.
    '----------------------------------------------------------------
    Public Function IsDatabaseSetForPartialBatchDownload(ByVal sCountry As String, _
                                                         ByVal nSymbolType As enuSymbolType) As Boolean
        Dim sdb As CClientDatabase

        sdb = GetSymbolsDatabase(sCountry, nSymbolType)
        ' A type with no open database reads as not set for partial batch download.
        If sdb Is Nothing Then
            IsDatabaseSetForPartialBatchDownload = False
        Else
            IsDatabaseSetForPartialBatchDownload = sdb.IsSetForPartialBatchDownload
        End If
    End Function

    Public Property JustSetForPartialBatchDownload(ByVal sCountry As String, _
                                                         ByVal nSymbolType As enuSymbolType) As Boolean
        Get
            Dim db As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            If db Is Nothing Then
                JustSetForPartialBatchDownload = False
            Else
                JustSetForPartialBatchDownload = db.JustSetForPartialDownload
            End If
        End Get
        Set(value As Boolean)
            ' Setting the value for a type with no open database is ignored.
            Dim db As CClientDatabase = GetSymbolsDatabase(sCountry, nSymbolType)
            If db IsNot Nothing Then
                db.JustSetForPartialDownload = value
            End If
        End Set
    End Property


    'Compact The database.
    '----------------------
    Public Sub CompactDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

        Dim nCntr As Integer

        'Wait for all open objects to finish before disposing of the database objects.
        '------------------------------------------------------------------------------
        WaitOpenObjectsFinished()

        'Compact the symbol database.
        '------------------------------
        For nCntr = 0 To manAllTypes.Length - 1
            If manAllTypes(nCntr) = nSymbolType AndAlso madbSymbols(nCntr) IsNot Nothing Then

                Dim sPath As String

                ' The database file must be closed before it can be compacted.
                ' WaitOpenObjectsFinished above makes sure no deferred open is still running on
                ' this object.
                madbSymbols(nCntr).Dispose() 'Close it before calling compact.

                sPath = GetSymbolsDatabaseName(sCountry, manAllTypes(nCntr))

                Try
                    DBCompact(sPath)
                Finally
                    ' This sits in Finally so the same object is reopened even when DBCompact
                    ' throws. Callers keep a usable database either way, and a compaction error
                    ' still propagates.
                    madbSymbols(nCntr).Open() 'Open it.
                End Try

                ' Only the first slot matching nSymbolType is compacted. With no match, or an
                ' empty slot, nothing happens and no error is raised.
                Exit For
            End If
        Next

    End Sub

    'Check to see if a symbol database is installed.
    '------------------------------------------------
    Public Function IsDatabaseInstalled(ByVal sCountry As String, _
                                        ByVal nSymbolType As enuSymbolType, _
                                        ByVal bFromCD As Boolean) As Boolean

        ' This resolves through the instance root path, so Initialize must already have run.
        IsDatabaseInstalled = CFileDatabase.IsDatabaseInstalled(msRootPath, sCountry, nSymbolType, bFromCD)

    End Function


End Class
