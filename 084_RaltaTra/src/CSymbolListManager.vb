' Manages the symbol-list store. It points at a working symbols database, keeps the folder and
' list objects loaded from it, and attaches a per-profile user database when asked. Initialize
' must run first: it converts the old backup format, merges newer built-in folders and lists from
' the install database into the working one, opens the ADO and DAO connections, checks the
' required tables and loads the lists. InitializeProfile works only after Initialize succeeds and
' swaps the active profile database, which TerminateProfile and ReleaseDatabaseObjects close
' again. Connection properties create their objects lazily, so closing sets the fields to Nothing
' and the next access reopens them.
Option Strict On
Option Explicit On

Imports RaltaTra.CFileDatabase.enuDatabaseType
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports OSUtility.modNumbers
Imports OSUtility.modStringUtils
Imports OSUtility
Imports EldeLin
Imports EldeLin.modDate
Imports RaltaTra.modPrilaVikMain
Imports RaltaTra.modDataGlobal
Imports dao
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EldeLin.modMath
Imports OSUtility.modTAUtils
Imports OSVendorUtils.CZIPWrapper
Imports OSVendorUtils

<ComClass("9CBAF920-F089-4B02-B567-0AD1C0C495DF", "E850117D-F192-4862-BF59-418921085B4E", "B03BE0D0-8D8F-4722-9F8D-79328F6A7EA2")> _
Partial Public Class CSymbolListManager
    Public Const MYSYMBOLS_LIST_ID_START As Integer = -1000000
    Public Const MYSYMBOLS_LIST_ID As String = "0" 'This is an id assigned to My Symbols list
    Public Const MYSYMBOLS_LIST_NAME As String = "My Symbols"
    Public Const MYSYMBOLS_FOLDER_ID As String = "0" 'This is an id assigned to My Symbols folder
    Public Const MYSYMBOLS_FOLDER_NAME As String = "My Symbols Lists"
    Public Const MYGROUPS_FOLDER_ID As String = "MYGROUPS" 'This is an id assigned to My Groups folder
    Public Const MYGROUPS_FOLDER_NAME As String = "My Custom Groups"

    Public Const OMNIVEST_FOLDER_ID As String = "OMNIVEST_ID" 'This is an id assigned to OmniVest folder
    Public Const OMNIVEST_FOLDER_NAME As String = "OmniVest"
    Public Const PAIRTRADER_FOLDER_NAME As String = "PairTrader"

    Public Const SUMMARY_FOLDER_ID As String = "2"

    Public Const ETF_FOLDER_ID As String = "7"

    Public Const ALL_ETF_LIST_ID As String = "10305"

    Public Const FIRST_ETF_FAMILY_LIST_ID As Integer = 100001

    Public Const ALL_ANALYZED_LIST_ID As String = "1"
    Public Const POSITIONS_LIST_ID As String = "2"

    ''' <summary>
    ''' Manual and auto backups use separate file names, so one kind never overwrites the other.
    ''' </summary>
    Private Const BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackupRT.osb"
    Private Const BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackupRT_Manual.osb"
    Private Const BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackupRT_Auto.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackup.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackup_Manual.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackup_Auto.osb"

    ''' <summary>
    ''' 255 matches the Jet limit on fields per table.
    ''' </summary>
    Private Const MAX_ACCESS_FIELDS As Integer = 255

    Private Const TABLE_LOCKED_ERROR As Integer = -534447384 'Microsoft Jet database engine cannot open the file 
    Private Const TOO_MANY_FIELDS_ERROR As Integer = -68092944 '	The table is read-only. - indicates field limit

    ''' <summary>
    ''' Folder tree of the loaded lists; the Folders getter creates an empty one on first read if
    ''' this is Nothing.
    ''' </summary>
    Private moSymbolListFolders As CSymbolListFolderCollection
    Private moCriteriaLibrary As CCriteriaRuleLibrary

    ''' <summary>
    ''' The ADO and DAO handles both point at msSystemDatabase; each is created lazily and reset to
    ''' Nothing by ReleaseDatabaseObjects, so the next access reopens it.
    ''' </summary>
    Private moDBSystemLists As CADOConnection 'Need to use this connection
    ''' <summary>
    ''' Instance field holding the connection to the active profile database (msUserDatabase); the
    ''' DBProfileLists getter opens it as soon as it creates it.
    ''' </summary>
    Private goDBProfileLists As CADOConnection
    Private moDAOSystemLists As Database 'Need to use this connection

    Private msSQLSymbolListTable As String = "Lists"
    Private msSQLSymbolFolderTable As String = "Folders"
    Private msSQLSymbolsTable As String = "Symbols"

    Private msSQLSymbolListTableBackup As String = "ListsBackup"
    Private msSQLSymbolFolderTableBackup As String = "FoldersBackup"

    Private msProfileListTable As String = "OmniScanLists"

    ''' <summary>
    ''' Path of the working symbols database for the current country, set by Initialize.
    ''' </summary>
    Private msSystemDatabase As String

    ''' <summary>
    ''' Path of the active profile database; empty means no profile, and OpenDatabaseObjects and
    ''' InitializeProfile test it through its Length.
    ''' </summary>
    Private msUserDatabase As String

    ''' <summary>
    ''' Value of Version.Number in the system database, read during Initialize.
    ''' </summary>
    Private msVersion As String

    ''' <summary>
    ''' Set True only at the very end of a successful Initialize; InitializeProfile returns False
    ''' while it is False.
    ''' </summary>
    Private mbIsInitialized As Boolean

    ''' <summary>
    ''' True when the system database has a Category table, checked near the end of Initialize.
    ''' </summary>
    Private mbETFDataReady As Boolean

    ''' <summary>
    ''' OpenDatabaseObjects treats a non-Nothing value as an already-open profile and skips
    ''' reopening it.
    ''' </summary>
    Private mrsProfileLists As Recordset

    ''' <summary>
    ''' Each period is its own key, so Values come back in CPeriod key order, and adding an equal
    ''' period twice throws.
    ''' </summary>
    Private mcolTimeframes As SortedList(Of CPeriod, CPeriod)

    Private mnLastMySymbolsId As Integer

    ''' <summary>
    ''' ResetErrors is the only member shown that clears this flag.
    ''' </summary>
    Private mbTooManyFieldDefinedErrorDisplayed As Boolean

    ''' <summary>
    ''' Clears mbTooManyFieldDefinedErrorDisplayed and nothing else.
    ''' </summary>
    Public Sub ResetErrors()
        Dim sNativeInfo As String = String.Empty
        Try

            mbTooManyFieldDefinedErrorDisplayed = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The handler runs only when FilterNativeException returns True for the exception, and
            ' the text in sNativeInfo is appended to the logged stack trace. Any other exception
            ' passes on to the caller. When it is caught, the member returns its type's default.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The getter creates an empty collection on first use. The setter accepts Nothing, which the
    ''' next read replaces with a new empty collection.
    ''' </summary>
    Public Property Folders() As CSymbolListFolderCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moSymbolListFolders Is Nothing Then
                    moSymbolListFolders = New CSymbolListFolderCollection
                End If
                Return moSymbolListFolders
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal colFolders As CSymbolListFolderCollection)
            moSymbolListFolders = colFolders
        End Set
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbIsInitialized
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ETFDataReady() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbETFDataReady
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Builds the ADO connection on msSystemDatabase on first access but does not open it;
    ''' OpenDatabaseObjects does. If msSystemDatabase is not yet set, the data source part of the
    ''' string is empty.
    ''' </summary>
    Public ReadOnly Property DBSystemLists() As CADOConnection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moDBSystemLists Is Nothing Then
                    moDBSystemLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msSystemDatabase)
                End If
                Return moDBSystemLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike DBSystemLists, this getter opens the connection right after creating it. It reads
    ''' msUserDatabase at that moment, so the path must be set first, and the cached connection
    ''' keeps that path until it is closed.
    ''' </summary>
    Public ReadOnly Property DBProfileLists() As CADOConnection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If goDBProfileLists Is Nothing Then
                    goDBProfileLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msUserDatabase)
                    goDBProfileLists.Open()
                End If
                Return goDBProfileLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' DAO handle to the same system database, opened non-exclusively (the False argument) and
    ''' cached for later calls.
    ''' </summary>
    <CLSCompliant(False)> _
    Public ReadOnly Property DAOSystemLists() As Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moDAOSystemLists Is Nothing Then
                    moDAOSystemLists = goDBEngine().OpenDatabase(msSystemDatabase, False)
                End If
                Return moDAOSystemLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the sorted list's Values view; mcolTimeframes is created in Initialize, so reading
    ''' this earlier hits Nothing.
    ''' </summary>
    Public ReadOnly Property Timeframes() As IList(Of CPeriod)
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mcolTimeframes.Values
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Runs startup in a fixed order: user folder, timeframes, backup conversion, content merge,
    ''' open connections, table check, version read, list load, criteria library, all-analyzed list,
    ''' ETF flag. Returns False, after calling Terminate, if a required table is missing or
    ''' LoadAllLists fails.
    ''' </summary>
    Public Function Initialize(ByVal bAllowCleanUp As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lIndex As Integer
            ' Table names that must exist in the system database before lists can load.
            Dim vFolders() As String = {"Folders", "Lists", "IndustryGroups", "FundamentalCriteria", "CriteriaLibrary"}
            Dim ex As Exception
            Dim bTableMissing As Boolean
            'Make sure all required folders exists
            If Not IO.Directory.Exists(UserAppPath() & "\My Symbols") Then IO.Directory.CreateDirectory(UserAppPath() & "\My Symbols")

            ' A fresh collection on each call drops timeframes left from an earlier Initialize.
            mcolTimeframes = New SortedList(Of CPeriod, CPeriod)

            ' A missing key defaults to "1", so a first run converts the backup; a non-numeric
            ' value makes Integer.Parse throw.
            Dim nListsBackupVersion As Integer = Integer.Parse(CIni.LoadStringFromIni(GetDalrizaIniFile(), _
                                             "OmniScan", "ListsBackupVersion", "1"))

            'Ensure TA backwards compatibility
            If nListsBackupVersion = 1 Then
                ' The version is saved as "2" only after conversion succeeds. A failure is logged
                ' and leaves it at 1, so conversion is tried again on the next Initialize.
                Try
                    'Convert Lists backup to new format
                    ConvertListsBackupV1ToV2()

                    CIni.SaveStringToIni(GetDalrizaIniFile(), "OmniScan", "ListsBackupVersion", "2")
                Catch ex
                    LogException(ex, True)
                End Try

            End If


            ' Clearing the profile path keeps OpenDatabaseObjects from opening a profile during
            ' startup.
            msUserDatabase = "" 'No active user
            msSystemDatabase = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, GlobalCountry(), EldeLin.enuSymbolType.enuSymbolTypeStock, CFileDatabase.enuDatabaseType.enuWorking)

            ' UpdateContent returns True only when it merged content into the working database, so
            ' the five-second pause happens only then, before the connections are opened.
            If UpdateContent() Then
                Threading.Thread.Sleep(5000)
            End If

            OpenDatabaseObjects()

            'Verify the database is setup correctly
            For lIndex = 0 To vFolders.Length - 1
                ' Every table is checked before aborting, so each missing one gets its own log
                ' line.
                If Not moDBSystemLists.TableExists(vFolders(lIndex)) Then
                    Log("{0}: Table does not exists. Upgrade to OmniScan with dbu files.", vFolders(lIndex))
                    bTableMissing = True
                End If
            Next

            If bTableMissing Then
                Log("OmniScan not installed or database is corrupted.")
                ' Terminate closes whatever OpenDatabaseObjects opened.
                Terminate()
                Return False
            End If

            ' DBSystemLists returns the connection opened above, so no new connection is created
            ' here.
            msVersion = CStr(DBSystemLists.ExecuteScalar("SELECT Number FROM Version"))

            If LoadAllLists() = False Then
                Terminate()
                Log("Initialize", "OmniScan: Load lists failed.")

                'We should Log the error and display message to be reinstalled.
                Return False
            End If

            moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance
            CCriteriaRuleLibrary.LoadCriteriaLibrary(DBSystemLists)
            ' Built here with no profile attached, since msUserDatabase was cleared above;
            ' InitializeProfile calls it again once a profile is open.
            UpdateAllAnalyzedList()

            ' ETF support depends only on whether the Category table exists.
            mbETFDataReady = DBSystemLists.TableExists("Category")

            ' Set last, so any early return or caught exception leaves the manager uninitialized.
            mbIsInitialized = True
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Closes the system ADO and DAO connections and any open profile database.
    ''' </summary>
    Public Sub Terminate()
        Dim sNativeInfo As String = String.Empty
        Try
            ReleaseDatabaseObjects()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Switches to another profile database. It closes the current one, then opens the new one and
    ''' loads, cleans up and flags its lists before rebuilding the all-analyzed list. An empty path
    ''' returns False only after the old profile is closed, leaving msUserDatabase empty.
    ''' </summary>
    Public Function InitializeProfile(ByVal sProfileDatabase As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If Not mbIsInitialized Then Return False

            TerminateProfile()

            msUserDatabase = sProfileDatabase
            If msUserDatabase.Length = 0 Then Return False

            OpenProfileDatabase()
            LoadProfileStaticLists()
            CleanupProfileLists()

            SetListsAnalyzedFlag()

            'Update all analyzed list for the profile
            UpdateAllAnalyzedList()

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Closes only the profile database; the system connections stay open.
    ''' </summary>
    Public Sub TerminateProfile()
        Dim sNativeInfo As String = String.Empty
        Try
            CloseProfileDatabase()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets each field to Nothing after closing it, so the lazy getters and OpenDatabaseObjects
    ''' create new handles next time.
    ''' </summary>
    Public Sub ReleaseDatabaseObjects()
        Dim sNativeInfo As String = String.Empty
        Try
            If moDAOSystemLists IsNot Nothing Then
                moDAOSystemLists.Close()
                moDAOSystemLists = Nothing
            End If

            If moDBSystemLists IsNot Nothing Then
                moDBSystemLists.Close()
                moDBSystemLists = Nothing
            End If

            CloseProfileDatabase()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Can be called repeatedly: each handle is opened only if it is missing or, for ADO, not in
    ''' the Open state.
    ''' </summary>
    Public Sub OpenDatabaseObjects()
        Dim sNativeInfo As String = String.Empty
        Try
            If moDBSystemLists Is Nothing OrElse moDBSystemLists.State <> ConnectionState.Open Then
                ' Goes through the property so that a missing connection is created before Open is
                ' called.
                Me.DBSystemLists.Open()
            End If
            If moDAOSystemLists Is Nothing Then
                moDAOSystemLists = goDBEngine.OpenDatabase(msSystemDatabase, False)
            End If
            ' Opens a profile only when a path is set and mrsProfileLists shows that none is
            ' loaded yet.
            If msUserDatabase.Length <> 0 Then
                If mrsProfileLists Is Nothing Then
                    OpenProfileDatabase()
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Merges built-in folders and lists from the install database into the working database when
    ''' the install copy is newer. Returns True after a merge. When no merge is needed it falls
    ''' through to the end without a Return and so returns False.
    ''' </summary>
    Private Function UpdateContent() As Boolean

        Dim sSourceDB As String
        Dim cADOSourceConnection As CADOConnection

        Dim sDestDB As String
        Dim cADODestConnection As CADOConnection

        Dim bDoUpdate As Boolean
        Dim nInstallContentNumber As Integer
        Dim nCurrentContentNumber As Integer

        'Copy files from inst to working
        sSourceDB = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, "US", EldeLin.enuSymbolType.enuSymbolTypeStock, CFileDatabase.enuDatabaseType.enuInstall)
        cADOSourceConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sSourceDB)

        sDestDB = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, "US", EldeLin.enuSymbolType.enuSymbolTypeStock, CFileDatabase.enuDatabaseType.enuWorking)
        cADODestConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDestDB)

        cADOSourceConnection.Open()
        Try
            cADODestConnection.Open()

            ' When the working OSVersion.Number compares below 2013.1 as a System.Version, the
            ' merge runs without condition and the working content number is not read.
            Try

                'Get content number
                If New Version(CStr(cADODestConnection.ExecuteScalar("SELECT [Number] FROM [OSVersion]"))) < New Version("2013.1") Then
                    nInstallContentNumber = CInt(cADOSourceConnection.ExecuteScalar("SELECT [ContentNumber] FROM [OSVersion]"))
                    bDoUpdate = True
                Else

                    ' Example: working content 4 and install 6 gives a merge; equal numbers, or a
                    ' lower install number, skip it.
                    nCurrentContentNumber = CInt(cADODestConnection.ExecuteScalar("SELECT [ContentNumber] FROM [OSVersion]"))
                    nInstallContentNumber = CInt(cADOSourceConnection.ExecuteScalar("SELECT [ContentNumber] FROM [OSVersion]"))

                    'If need new folders (probably could do this forever)
                    bDoUpdate = nInstallContentNumber > nCurrentContentNumber
                End If

                ' Exits the inner Try, so both Finally blocks still close the connections before
                ' the function returns False.
                If bDoUpdate = False Then Exit Try

                'Folders
                'Can not just copy folders into working DB because conflicting FolderIDs.  Will overwrite existing My Symbols folder
                Dim dtWorking As DataTable = cADODestConnection.GetDataTable("SELECT * FROM [Folders] WHERE FolderId > 0", "Folders")
                Try

                    ' Clone copies the schema without rows; it collects only the install rows to
                    ' insert.
                    Dim dtModifiedWorking As DataTable = dtWorking.Clone()

                    Dim dtInstall As DataTable = cADOSourceConnection.GetDataTable("SELECT * FROM [Folders] WHERE FolderId > 0", "Folders")
                    Try
                        For Each drInstall As DataRow In dtInstall.Rows
                            Dim aWorkingRows As DataRow() = dtWorking.Select("FolderId = " & CStr(CLng(drInstall("FolderId"))))

                            ' An install folder whose id already exists in the working table is
                            ' deleted there first, so the insert does not collide with it. Working
                            ' folders missing from the install table are left alone. Example:
                            ' working ids 3 and 5, install ids 5 and 8: row 5 is deleted, rows 5
                            ' and 8 are inserted from the install table, and 3 is kept.
                            If aWorkingRows IsNot Nothing And aWorkingRows.Length > 0 Then
                                cADODestConnection.ExecuteNonQuery("DELETE FROM [Folders] WHERE FolderId=" & CStr(CLng(drInstall("FolderId"))))
                            End If

                            dtModifiedWorking.Rows.Add(drInstall.ItemArray())
                        Next

                        ' The clone holds only install rows, which are written through the same
                        ' FolderId > 0 query.
                        cADODestConnection.Update(dtModifiedWorking, "SELECT * FROM [Folders] WHERE FolderId > 0")
                    Finally
                        dtInstall.Dispose()
                    End Try

                Finally
                    dtWorking.Dispose()
                End Try

                'Get Working DB table
                Dim dtListsWorking As DataTable = cADODestConnection.GetDataTable("SELECT * FROM [Lists] WHERE ListId > 0", "Lists")
                Try

                    Dim dtModifiedWorking As DataTable = dtListsWorking.Clone

                    Dim dtListsInstall As DataTable = cADOSourceConnection.GetDataTable("SELECT * FROM [Lists] WHERE ListId > 0", "Lists")
                    Try
                        For Each drInstall As DataRow In dtListsInstall.Rows
                            Dim aWorkingRows As DataRow() = dtListsWorking.Select("ListId = " & CStr(CLng(drInstall("ListId"))))

                            If aWorkingRows IsNot Nothing And aWorkingRows.Length > 0 Then
                                cADODestConnection.ExecuteNonQuery("DELETE FROM [Lists] WHERE ListId=" & CStr(CLng(drInstall("ListId"))))
                            End If

                            dtModifiedWorking.Rows.Add(drInstall.ItemArray())
                        Next

                        cADODestConnection.Update(dtModifiedWorking, "SELECT * FROM [Lists] WHERE ListId > 0")
                    Finally
                        dtListsInstall.Dispose()
                    End Try

                Finally
                    dtListsWorking.Dispose()
                End Try

                ' The install content number is recorded last, so an exception earlier leaves the
                ' old number and the merge runs again on the next start.
                cADODestConnection.ExecuteNonQuery("UPDATE [OSVersion] SET [ContentNumber]=" & NumericToUS(nInstallContentNumber))
                Return True

            Finally
                ' The destination is closed before the source, in reverse order of opening. The
                ' source is opened outside these Try blocks, so if it fails to open, neither Close
                ' runs.
                cADODestConnection.Close()
            End Try
        Finally
            cADOSourceConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Gives the profile database an empty Lists table with the same columns as the system Lists
    ''' table. Returns False when there is no profile database or no system connection object, and
    ''' True at once if the table already exists.
    ''' </summary>
    Public Function AddProfileListsTable() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If goGlobals.gdbProfile Is Nothing Then Return False
            If moDBSystemLists Is Nothing Then Return False
            If DAOTableExists(goGlobals.gdbProfile, "Lists") Then Return True

            ' Links the system table for a moment as _OSLists; SELECT INTO with WHERE 0=1 copies
            ' its columns but no rows.
            DAOCreateLinkedTable(goGlobals.gdbProfile, "_OSLists", "Lists", msSystemDatabase)
            Dim sSQL As String = "SELECT _OSLists.* INTO [Lists] FROM [_OSLists] WHERE 0=1"
            goGlobals.gdbProfile.Execute(sSQL, Missing.Value)
            ' The refresh makes the new table visible in TableDefs before the link is dropped and
            ' the result is checked.
            goGlobals.gdbProfile.TableDefs.Refresh()
            DAODeleteTable(goGlobals.gdbProfile, "_OSLists")

            Return DAOTableExists(goGlobals.gdbProfile, "Lists")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
