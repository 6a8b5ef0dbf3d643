' Acts as a COM-visible front end between a host application and the scan-list, fundamentals and
' group-calculation services, which live in shared module globals such as goSymbolListManager,
' goDBCD, goFundamentalScans and goOneHistoryFile. Initialize must run first: it sets the profile,
' country and symbol-type globals, prepares the symbols database, decides the installed and
' entitled flags, and calls InitializeLanraFen, and mbInitialized then gates Terminate and the SQL
' getters. Most other members check a global for Nothing, delegate to it, and route exceptions
' through the FilterNativeException filter. When an exception is logged there, the member falls
' through to its type's default value. UpdateLists drives a progress form through
' AnalyzeSymbolLists, with private callbacks that pass goOneHistoryFile status into that form.
' Fundamentals requests go through a per-instance cache that is invalidated by the database's
' last-updated timestamps.
Option Strict On
Option Explicit On

Imports System.IO
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modCOMSafe
Imports EldeLin.modMain
Imports RaltaTra.modDataGlobal
Imports RaltaTra.modPrilaVikMain
Imports RaltaTra.modPrilaVikStorage
Imports OSUtility.modUtilityMain
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils
Imports EldeLin.modOTError
Imports EldeLin.COTDPBase
Imports OSVBA.CIDE
Imports OSVBA.modVBA

''' <summary>
''' COM clients bind to the three GUIDs, which are the class, interface and event identifiers in
''' that order. Changing any of them means clients registered against the old values no longer find
''' this class.
''' </summary>
<Microsoft.VisualBasic.ComClass("8543DE50-FBF7-4C01-BEA2-023807329AB3", "0BC0DB56-76E2-4DE4-AC41-BF84B8C2B5BB", "C5F9B1C1-EAB0-4E3B-9FB4-FE98AF003FAE")> _
Public Class CLanraFen
    Implements ILanraFen

    ''' <summary>The first OmniScan database version (the one the symbols databases' OSVersion starts from).</summary>
    Private Shared ReadOnly OMNISCAN_VERSION_1 As New Version("2006.1")

    ''' <summary>
    ''' Per-instance cache of fundamentals arrays, created in the constructor and read and filled by
    ''' GetFundamentalsSingle, GetFundamentalsDate and the two ranking getters. Because it belongs
    ''' to the instance, a second CLanraFen such as the one UpdateDataAndSubscriptions creates
    ''' starts with an empty cache of its own.
    ''' </summary>
    Private moFundamentalsCache As CFundamentalDataCache
    ''' <summary>
    ''' Progress form that exists only while UpdateLists runs. It is Nothing before and after, which
    ''' is why the OnFileStatus, OnFileProgress and EnableCancel callbacks test it before use.
    ''' </summary>
    Private mfrmStatus As frmBatchDownload
    ''' <summary>
    ''' Cancel flag. AbortListsUpdate sets it, ProcessIsCancelled reports it to goOneHistoryFile,
    ''' and UpdateLists clears it at the start of every run.
    ''' </summary>
    Private mbUserAbort As Boolean
    ''' <summary>
    ''' Holds the settings form only when DoGroupTraderSettings opened it modelessly, so that
    ''' CloseGroupTraderSettings can later read its values and dispose it. A modal call resets it to
    ''' Nothing.
    ''' </summary>
    Private mfrmGTSettings As frmGroupTraderSettings
    ''' <summary>
    ''' True only after Initialize has reached its last step without an exception. Terminate,
    ''' IsInitialized and the SQL getters read it.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Exposed through IsCorrupted. Initialize sets it and clears it around the InitializeLanraFen
    ''' call, and no other member writes it.
    ''' </summary>
    Private mbIsCorrupted As Boolean

#Region "Common CLanraFen Methods"

#Region "Initialize, Terminate, Finalize"
    ''' <summary>
    ''' The cache is built here rather than in Initialize, so the fundamentals getters can work on
    ''' an instance that was never initialized, provided goDBCD is available.
    ''' </summary>
    Public Sub New()
        Me.moFundamentalsCache = New CFundamentalDataCache
    End Sub

    ''' <summary>
    ''' Re-entrant setup. It tears down any earlier session, fixes the shared globals, renames a
    ''' pending list file into place, syncs two history tables from Stocks.otd, works out
    ''' installation and entitlement, and then starts the list subsystem. Every failure is logged
    ''' and never rethrown, so callers must check IsInitialized and IsCorrupted rather than rely on
    ''' an exception.
    ''' </summary>
    Public Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean) _
        Implements ILanraFen.Initialize

        Dim sNativeStack As String = String.Empty

        Dim sFile As String
        Dim sROOTFile As String
        Dim oSymbolsDB As CClientDatabase

        Try
            ' Calling Terminate first lets Initialize be called again on the same instance without
            ' stacking a second TerminateLanraFen-owned session. On a fresh instance it returns at
            ' once because mbInitialized is False.
            Call Terminate()

            ' These are module-wide globals, so setting them here changes what every other
            ' instance and module sees. The country is fixed to "US" no matter what GlobalCountry
            ' later reports.
            gsProfileDatabase = sProfileDatabase
            gsCountry = "US"
            gnSymbolType = nSymbolType

            ' The two paths differ only by a "~" or "_" prefix. For example, if SymbolTypeToList
            ' returned "X", the file "~X.osd" under the US folder would be renamed to "_X.osd".
            ' This happens only when the "_" file is absent and the "~" file exists.
            sFile = gsRootPath & "\" & gsCountry & "\~" & SymbolTypeToList(nSymbolType) & ".osd"
            sROOTFile = gsRootPath & "\" & gsCountry & "\_" & SymbolTypeToList(nSymbolType) & ".osd"
            If (Not File.Exists(sROOTFile)) Then
                If (File.Exists(sFile)) Then
                    ' The rename has its own handler so that a locked or failing file is logged
                    ' without aborting the rest of initialization. In that case the "~" file stays
                    ' where it is and the rename is tried again on the next Initialize.
                    Try
                        Call RenameFile(sFile, sROOTFile, enuBackupTypes.enuBackupDaily)
                    Catch ex As Exception
                        Call LogError(ex, Err.Number, Err.Description, False)
                    End Try
                End If
            End If

            ' Must run before IsInstalled, which reads goDBCD. Until the data globals exist, that
            ' property would report False.
            Call InitializeDataGlobals(bMaintenance, False)

            gbOmniScanInstalled = IsInstalled
            If (gbOmniScanInstalled) Then
                ' The history-table sync and the entitlement logic below apply only when
                ' GlobalCountry equals "US", ignoring case. For any other country, entitlement
                ' simply follows whether a symbols database exists.
                If (String.Compare(GlobalCountry, "US", True) = 0) Then
                    oSymbolsDB = goDBCD.GetSymbolsDatabase("US", nSymbolType)

                    ' A database still flagged as original is treated as entitled without asking
                    ' it. Otherwise any pending entitlement override from the INI is applied
                    ' first, so that the IsEntitledForOmniScan read that follows sees the updated
                    ' value.
                    If (oSymbolsDB.IsOriginalDatabase) Then
                        gbOmniScanEntitled = True
                    Else

                        'Change of entitlement for OmniScan.

                        Call ChangeEntitlementsSettings()

                        gbOmniScanEntitled = oSymbolsDB.IsEntitledForOmniScan(GetOmniScanProductName)
                    End If

                    'If the history is not up to date in the main database, copy the rows from the ROOT database.
                    'This will eventually go away after we do force a download from each workspace to get
                    'the updated lit list.  Until then we need to handle for updates made to the ROOT database.

                    Dim bChanged As Boolean = False
                    Dim dLastUpdated As Date
                    ' Reads an INI-style section embedded in Stocks.otd. A missing key yields the
                    ' sentinel default date, which cannot be later than the database's stored
                    ' timestamp, so no copy happens.
                    Using oIni As OSUtility.CIni = New OSUtility.CIni(AppPath & "\Database\Stocks.otd", "Ini")
                        dLastUpdated = oIni.LoadData("DBInfo", "FundamentalsHistoryLastUpdated", #1/1/1900#)
                        If (dLastUpdated > oSymbolsDB.FundamentalsHistoryLastUpdatedBatch2) Then
                            bChanged = True
                        End If
                    End Using
                    ' The table is copied only when the file's timestamp is strictly later than
                    ' the one recorded in the symbols database. An equal timestamp means it is
                    ' already in sync.
                    If (bChanged) Then
                        ' Busy and Done are paired through Finally so the wait cursor is restored
                        ' even if the table copy throws.
                        goMouse.Busy()
                        Try
                            goProcess.ProcessMajor = TL("Importing fundamentals history...")
                            Call oSymbolsDB.CopyTableFromExternalDB("FundamentalsHistory", AppPath & "\Database\Stocks.otd")
                            ' The timestamp is written only after CopyTableFromExternalDB returns.
                            ' If the copy throws, the old timestamp remains and the next
                            ' Initialize tries the copy again.
                            oSymbolsDB.FundamentalsHistoryLastUpdated = dLastUpdated
                            goProcess.ProcessMajor = TL("Fundamentals history sucessfully imported.")
                        Finally
                            goMouse.Done()
                        End Try
                    End If

                    Dim bChanged2 As Boolean = False
                    Dim dLastUpdated2 As Date
                    ' The ranking table follows the same compare-then-copy pattern. It uses its
                    ' own INI section and the per-subscription timestamp, which
                    ' GetFundamentalsSingle and the ranking getters later use to validate their
                    ' cache.
                    Using oIni As OSUtility.CIni = New OSUtility.CIni(AppPath & "\Database\Stocks.otd", "Ini")
                        dLastUpdated2 = oIni.LoadData("ZacksRanking", "LastUpdated", #1/1/1900#)
                        If (dLastUpdated2 > oSymbolsDB.SubscriptionLastUpdated("ZacksRanking")) Then
                            bChanged2 = True
                        End If
                    End Using
                    If (bChanged2) Then
                        goMouse.Busy()
                        Try
                            Call oSymbolsDB.CopyTableFromExternalDB("ZacksRanking", AppPath & "\Database\Stocks.otd")
                            oSymbolsDB.SubscriptionLastUpdated("ZacksRanking") = dLastUpdated2
                        Finally
                            goMouse.Done()
                        End Try
                    End If
                Else
                    ' For non-US countries, installed means a symbols database exists for the
                    ' pair, and entitlement mirrors that result directly.
                    oSymbolsDB = goDBCD.GetSymbolsDatabase(GlobalCountry, nSymbolType)
                    If (oSymbolsDB Is Nothing) Then gbOmniScanInstalled = False
                    gbOmniScanEntitled = gbOmniScanInstalled
                End If

                ' Marked corrupted up front, so a failed or throwing InitializeLanraFen
                ' leaves the flag set.
                mbIsCorrupted = True
                ' InitializeLanraFen decides whether the session is usable. A False result turns
                ' off the installed and entitled flags and resets the US stock fundamentals date
                ' to the sentinel.
                If (InitializeLanraFen(nSymbolType, True, True, bMaintenance)) Then
                    mbIsCorrupted = False

                    ' The restore offer needs all four of these: an original database, an
                    ' installed database, lists not yet restored, and an existing backup. When any
                    ' check fails, nothing is shown and the restored flag is left unchanged.
                    If (oSymbolsDB IsNot Nothing) AndAlso (oSymbolsDB.IsOriginalDatabase) Then
                        If (goDBCD.IsDatabaseInstalled(gsCountry, nSymbolType, True)) Then
                            If (Not oSymbolsDB.LanraFenListsRestored) Then
                                If (goSymbolListManager.OmniScanBackupExists(False)) Then
                                    Try
                                        Dim eAnswer As MsgBoxResult

                                        ' When automated testing is on, through goGlobals or the
                                        ' AutoTest INI key, the answer is forced to Yes so that no
                                        ' modal box blocks the run.
                                        If ((goGlobals.AutoTesting) Or (OSUtility.CIni.LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False))) Then
                                            eAnswer = MsgBoxResult.Yes
                                        Else
                                            eAnswer = MsgBox(TL("Would you like to restore your LanraFen lists from the automatic backup?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("LanraFen Lists Restore"))
                                        End If
                                        If (eAnswer = Microsoft.VisualBasic.MsgBoxResult.Yes) Then
                                            goSymbolListManager.RestoreFromBackup(False, True, False, True, True, False)
                                        End If
                                    Finally
                                        ' Marking the lists restored in Finally means the offer is
                                        ' made at most once per database, whether the user says
                                        ' No, the restore succeeds, or RestoreFromBackup throws.
                                        oSymbolsDB.LanraFenListsRestored = True
                                    End Try
                                End If
                            End If
                        End If
                    End If
                Else
                    gbOmniScanInstalled = False
                    gbOmniScanEntitled = False
                    ' Resetting the stored fundamentals date to the sentinel marks the US stock
                    ' data as having no fundamentals date after a failed start.
                    goDBCD.FundamentalsDate("US", enuSymbolType.enuSymbolTypeStock) = #1/1/1900#
                End If
            Else
                ' When the symbols database is not installed, gbOmniScanInstalled is already False
                ' from IsInstalled. Only the entitlement flag needs clearing here.
                gbOmniScanEntitled = False
            End If

            ' Scan files are imported only when the feature is installed and the US stock database
            ' is present under gsRootPath, because the import needs goSymbolListManager and its
            ' folders.
            If ((gbOmniScanInstalled) AndAlso (CFileDatabase.IsDatabaseInstalled(gsRootPath, "US", enuSymbolType.enuSymbolTypeStock, True))) Then
                Call ImportScansFromImportFolder(AppPath & "\ScanImports")
            End If

            ' Set last, so if anything above throws, Terminate skips TerminateLanraFen.
            mbInitialized = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            ' Because the exception is logged and not rethrown, mbInitialized stays False, and
            ' later calls to Terminate, the SQL getters and IsInitialized all behave as
            ' uninitialized.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Imports every file in the folder as a scan under the folder with ID "-1". Each file is
    ''' handled on its own, so one bad file neither stops the others nor stays in the folder.
    ''' </summary>
    Private Sub ImportScansFromImportFolder(ByVal sPath As String)

        Dim oParent As CSymbolListFolder
        Dim asFiles() As String

        Try
            If (Not Directory.Exists(sPath)) Then
                Exit Sub
            End If

            ' The parent is looked up once, before the loop, and every imported file shares it.
            oParent = goSymbolListManager.FindFolderByID(Nothing, "-1")

            asFiles = Directory.GetFiles(sPath)
            ' An empty or missing folder ends the method quietly. That is the normal case when
            ' nothing is waiting to be imported.
            If (asFiles Is Nothing) Then Exit Sub
            If (asFiles.Length = 0) Then Exit Sub

            For Each sFile As String In asFiles

                Try
                    ' ImportScanFromFile signals failure by returning Nothing. That case is logged
                    ' as text, while thrown exceptions go through LogError.
                    If (goSymbolListManager.ImportScanFromFile(oParent, sFile, False) Is Nothing) Then
                        Call Log("Failed to import the OmniScan from " & sFile)
                    End If
                Catch ex As Exception
                    Call LogError(ex, Err.Number, Err.Description, True)
                Finally
                    ' Deleting in Finally removes the file whether the import succeeded, returned
                    ' Nothing or threw, so the same file is never offered again on a later
                    ' Initialize.
                    File.Delete(sFile)
                End Try
            Next
        Catch ex As Exception
            Call LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    ''' <summary>
    ''' Safe to call any number of times. Only the first call after a completed Initialize reaches
    ''' TerminateLanraFen.
    ''' </summary>
    Public Sub Terminate()
        Dim sNativeStack As String = String.Empty

        Try
            ' There is nothing to tear down unless Initialize finished. mbInitialized is
            ' cleared here.
            If (Not mbInitialized) Then Exit Sub

            mbInitialized = False
            ' mbInitialized is cleared before this call, so if TerminateLanraFen throws, a later
            ' Terminate does not try the teardown again.
            Call TerminateLanraFen()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the set of script file names still in use, taken from user lists that contain
    ''' technical formulas, and lets CleanupScriptFilesExcept remove the list-project scripts that
    ''' are not in that set.
    ''' </summary>
    Public Sub CleanupOmniLanguage()

        Dim sNativeStack As String = String.Empty
        Dim colUsedFiles As HashSet(Of String)
        Dim sValidFileName As String

        Try

            If goSymbolListManager Is Nothing Then Exit Sub
            goProcess.ProcessMajor = TL("LanraFen - Cleaning up VBA files...")

            ' The set ignores case, so lists whose names differ only by case map to one file name
            ' and keep that single file.
            colUsedFiles = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
                For Each oList As CSymbolList In oFolder.Lists
                    If (oList.IsUserList) AndAlso (oList.ContainsTechnicalFormulas) Then
                        ' MakeValidVBAFileName turns the list name into the form the script files
                        ' are stored under, so names are compared as file names and not as raw
                        ' list names.
                        sValidFileName = OSVBA.CIDE.MakeValidVBAFileName(oList.ListName)
                        If (Not colUsedFiles.Contains(sValidFileName)) Then colUsedFiles.Add(sValidFileName)
                    End If
                Next
            Next

            'Remove subfolders that no longer have scripts or userdefined functions associated with them
            CleanupScriptFilesExcept(enuVBACompileProject.enuCompileLists, String.Empty, colUsedFiles)

            goProcess.ProcessMajor = TL("LanraFen - VBA cleanup completed.")

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns without doing anything when goSymbolListManager does not exist yet, so calling it
    ''' before Initialize does no harm.
    ''' </summary>
    Public Sub ReloadOmniVestLists()
        Dim sNativeStack As String = String.Empty

        Try
            If (goSymbolListManager IsNot Nothing) Then
                Call goSymbolListManager.LoadOmniVest(Nothing)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False at once when not entitled. Otherwise it builds a progress window parented to
    ''' the app window, wires goOneHistoryFile's callbacks into it, and lets AnalyzeSymbolLists
    ''' cover the remaining progress. The window is always torn down, including when analysis
    ''' throws.
    ''' </summary>
    Public Function UpdateLists(ByVal nSymbolType As enuSymbolType, ByVal bTechnical As Boolean, ByVal bFundamental As Boolean, ByVal bSelectedOnly As Boolean) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            If (Not gbOmniScanEntitled) Then
                Return False
            End If

            ' The flag is cleared before the form exists, so a cancel left over from an earlier
            ' run cannot stop this one.
            mbUserAbort = False
            mfrmStatus = New frmBatchDownload

            Try
                ' The form is parented to gnAppWindow first. Centering and the move to the left of
                ' gnFLAppWindow then place it relative to those windows.
                Call SetParent(mfrmStatus.Handle, gnAppWindow)
                Call mfrmStatus.Initialize(TL("OmniScan Update"), New frmBatchDownload.DelegateCancel(AddressOf AbortListsUpdate))
                Call CenterWindow(mfrmStatus.Handle, gnAppWindow, True)
                Call MoveToLeftOfFL(gnFLAppWindow, mfrmStatus.Handle)
                Call mfrmStatus.Show()
                Call mfrmStatus.Refresh()

                Call mfrmStatus.SetStatusMessage(TL("Updating OmniScan Lists..."))
                Call mfrmStatus.SetProgressFile(0)

                'Initialize the twelve file
                With goOneHistoryFile
                    ' After this call, goOneHistoryFile reports through this instance. Status
                    ' messages and percentages reach mfrmStatus, cancellation is read from
                    ' mbUserAbort, and the Cancel button is enabled or disabled on its request.
                    Call .InitializeStatus(New COneHistoryFile.DelegateStatus(AddressOf OnFileStatus), _
                        New COneHistoryFile.DelegateProgress(AddressOf OnFileProgress), _
                        New DelegateIsCancelled(AddressOf ProcessIsCancelled), _
                        New DelegateEnableCancel(AddressOf EnableCancel))
                End With

                ' Overall progress is split so that setup takes 0 to 10 and AnalyzeSymbolLists
                ' adds up to its dOverallPercent of 90, ending at 100.
                mfrmStatus.SetProgressOverall(5)

                'Initialize TechnicalScans
                If (Not goTechnicalScans.IsInitialized) Then Call goTechnicalScans.Initialize(True)
                mfrmStatus.SetProgressOverall(10)

                ' bCountsUpdate is False and bForce is True, so every matching list is
                ' re-analyzed, and with Nothing for the field collection no field-based narrowing
                ' takes place.
                Dim bResult As Boolean = AnalyzeSymbolLists(nSymbolType, bSelectedOnly, False, bTechnical, bFundamental, True, Nothing, 90, mfrmStatus)

                ' The host control is reloaded only after the lists have been analyzed, so it
                ' shows the new results.
                If (gctlLanraFen IsNot Nothing) Then
                    Call gctlLanraFen.Reload()
                End If

                Return bResult

            Finally
                ' The form is terminated and the field cleared in Finally, so the callbacks still
                ' held by goOneHistoryFile become no-ops once the update ends.
                Call mfrmStatus.Terminate()
                mfrmStatus = Nothing
            End Try

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
#End Region

#Region "Lists"
    ''' <summary>
    ''' Returns the current clock time on every call, not a stored value.
    ''' </summary>
    Public Function FieldsLastUpdated() As Date
        Dim sNativeStack As String = String.Empty

        Try
            Return Date.Now
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Passes atFields through to goFundamentalScans, which fills it, and returns that call's
    ''' count.
    ''' </summary>
    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            Return goFundamentalScans.GetFields(atFields)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Each of these SQL getters returns an empty string until Initialize has completed, so callers
    ''' can build queries before initialization without reaching goSymbolListManager.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String Implements ILanraFen.GetScanListsAnalyzedSQL
        Dim sNativeStack As String = String.Empty

        Try
            If (Not mbInitialized) Then Return ""

            Return goSymbolListManager.GetScanListsAnalyzedSQL(dbProfile)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    <CLSCompliant(False)> _
    Public Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String Implements ILanraFen.GetStaticListsAnalyzedSQL
        Dim sNativeStack As String = String.Empty

        Try
            If (Not mbInitialized) Then Return ""

            Return goSymbolListManager.GetStaticListsAnalyzedSQL()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    <CLSCompliant(False)> _
    Public Function GetCustomGroupsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
        Dim sNativeStack As String = String.Empty

        Try
            If (Not mbInitialized) Then Return ""

            Return goSymbolListManager.GetCustomGroupsAnalyzedSQL()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetPositionsAnalyzedSQL() As String Implements ILanraFen.GetPositionsAnalyzedSQL
        Dim sNativeStack As String = String.Empty

        Try
            If (Not mbInitialized) Then Return ""

            Return goSymbolListManager.GetPositionsListsAnalyzedSQL()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string both when the manager is missing and when no list has that name, so
    ''' callers cannot tell those two cases apart.
    ''' </summary>
    Public Function ListIdFromListName(ByVal sListName As String) As String Implements ILanraFen.ListIdFromListName
        Dim sNativeStack As String = String.Empty

        Try
            If (goSymbolListManager Is Nothing) Then Return String.Empty

            Dim oList As CSymbolList = goSymbolListManager.FindListByName(sListName)
            If (oList Is Nothing) Then Return String.Empty

            Return oList.ListID
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' With bAnalyzedOnly, it returns new folders holding copies of only the analyzed content.
    ''' Without it, it returns the manager's live Folders collection, so changes a caller makes to
    ''' that collection change the manager's state.
    ''' </summary>
    Public Function GetLists(ByVal bAnalyzedOnly As Boolean) As CSymbolListFolderCollection
        Dim sNativeStack As String = String.Empty

        Try
            If (goSymbolListManager Is Nothing) Then Return Nothing

            If (bAnalyzedOnly) Then
                Dim colFolders As New CSymbolListFolderCollection
                For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
                    If (oFolder.IsAnalyzed) Then
                        ' The copy keeps the folder name, and CopyTo with bAnalyzedOnly True
                        ' brings over only analyzed content, so the caller gets a separate
                        ' snapshot.
                        Dim oNewFolder As New CSymbolListFolder(oFolder.FolderName)
                        oFolder.CopyTo(oNewFolder, bAnalyzedOnly)
                        colFolders.AddFolder(oNewFolder)
                    End If
                Next
                Return colFolders
            End If

            Return goSymbolListManager.Folders
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' bSelectedOnly is passed to GetLists as its analyzed-only switch, so "selected" here means
    ''' analyzed folders. The lists in the result are the objects stored in the folders GetLists
    ''' returned.
    ''' </summary>
    Public Function GetLanraFenLists(ByVal bSelectedOnly As Boolean) As List(Of ILanraFenList) Implements ILanraFen.GetLanraFenLists
        Dim sNativeStack As String = String.Empty
        Dim colFolders As CSymbolListFolderCollection
        Dim colLists As List(Of ILanraFenList)

        Try
            colFolders = GetLists(bSelectedOnly)
            colLists = New List(Of ILanraFenList)
            For Each oFolder As CSymbolListFolder In colFolders
                For Each oList As CSymbolList In oFolder.Lists
                    colLists.Add(oList)
                Next
            Next

            Return colLists
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetListsReferences(ByVal bAnalyzeOnly As Boolean, ByVal sBasedOn As String) As CSymbolListCollection
        Dim sNativeStack As String = String.Empty

        Try
            ' Passes through to the manager. The collection that comes back holds the manager's
            ' list objects themselves, not copies.
            Return goSymbolListManager.GetLists(bAnalyzeOnly, sBasedOn)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a copy named after the found folder, or Nothing when the ID is unknown, so callers
    ''' can change the result without touching the manager.
    ''' </summary>
    Public Function GetFolder(ByVal sFolderId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolListFolder
        Dim sNativeStack As String = String.Empty

        Try
            Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
            If (oFolder Is Nothing) Then Return Nothing

            Dim oCopy As New CSymbolListFolder(oFolder.FolderName)
            oFolder.CopyTo(oCopy, bAnalyzedOnly)
            Return oCopy
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns a detached copy built from the found list's name and folder ID. GetListFilter,
    ''' GetLastEdited and ConvertOmniScanListToEditableList all go through this copy.
    ''' </summary>
    Public Function GetList(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If (oList Is Nothing) Then Return Nothing

            Dim oCopy As New CSymbolList(oList.ListName, oList.FolderID)
            oList.CopyTo(oCopy, bAnalyzedOnly)
            Return oCopy
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetList, this returns the manager's live list object.
    ''' </summary>
    Public Function GetLanraFenList(ByVal sListId As String) As ILanraFenList Implements ILanraFen.GetLanraFenList
        Dim sNativeStack As String = String.Empty

        Try
            Return goSymbolListManager.FindListByID(Nothing, sListId)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function FindListByName(ByVal sListId As String) As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            Return goSymbolListManager.FindListByName(sListId)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Rejects unknown lists and lists that are already custom lists, showing a message box in each
    ''' case. Other lists are duplicated into an editable list whose new ID comes back through
    ''' sNewListId.
    ''' </summary>
    Public Function ConvertOmniScanListToEditableList(ByVal sListId As String, ByRef sNewListId As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = GetList(sListId, False)
            If (oList Is Nothing) Then
                MessageBox.Show(TL("OmniScan list not found."), TL("List Not Found"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If (oList.ListType = ILanraFenList.enuListType.enuCustomList) Then
                MessageBox.Show(TL("This OmniScan list is already an editable list."), TL("Already an Editable List"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return goSymbolListManager.DuplicateMySymbolsList(oList, False, sNewListId)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the live list from the manager, not a copy. Changes made to it through the caller
    ''' affect the manager directly.
    ''' </summary>
    Public Function GetListReference(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If (oList Is Nothing) Then Return Nothing

            Return oList
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the list is unknown. Otherwise the list fills atSymbols and nNumSymbols
    ''' through GetSymbols with its third argument True.
    ''' </summary>
    Public Function GetListSymbols(ByVal sListId As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If (oList Is Nothing) Then Return False

            Return oList.GetSymbols(atSymbols, nNumSymbols, True)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetListSymbols, then copies field by field into the EldeLin tSymbol layout,
    ''' with nType becoming nSymbolType. For example, nNumSymbols 3 gives atSymbols(0 To 2), and 0
    ''' leaves an empty array because ReDim(-1) has no elements.
    ''' </summary>
    Public Function GetListSymbolsEx(ByVal sListId As String, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim atListSymbols() As TypeSymbol = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If (oList Is Nothing) Then Return False

            If (Not oList.GetSymbols(atListSymbols, nNumSymbols, True)) Then Return False

            ReDim atSymbols(nNumSymbols - 1)
            For i As Integer = 0 To nNumSymbols - 1
                atSymbols(i).sSymbol = atListSymbols(i).sSymbol
                atSymbols(i).sCountry = atListSymbols(i).sCountry
                atSymbols(i).sExchange = atListSymbols(i).sExchange
                atSymbols(i).nSymbolType = atListSymbols(i).nType
                atSymbols(i).sSector = atListSymbols(i).sSector
                atSymbols(i).sGroup = atListSymbols(i).sGroup
                atSymbols(i).sSubGroup = atListSymbols(i).sSubGroup
            Next

            Return True
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
#End Region

#Region "Groups"
    ''' <summary>
    ''' Each of the group and sector getters returns 0 and leaves the ByRef arrays untouched when
    ''' goFundamentalScans does not exist.
    ''' </summary>
    Public Function GetSubGroups(ByRef anSubGroupIDs() As Integer, ByRef anSubGroupNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            If (goFundamentalScans Is Nothing) Then Return 0

            Return goFundamentalScans.GetSubGroups(anSubGroupIDs, anSubGroupNames)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetGroups(ByRef anGroupIDs() As Integer, ByRef anGroupNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            If (goFundamentalScans Is Nothing) Then Return 0

            Return goFundamentalScans.GetGroups(anGroupIDs, anGroupNames)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetSectors(ByRef anSectorIDs() As Integer, ByRef anSectorNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try
            If (goFundamentalScans Is Nothing) Then Return 0

            Return goFundamentalScans.GetSectors(anSectorIDs, anSectorNames)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetETFFamilies(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements ILanraFen.GetETFFamilies
        Dim sNativeStack As String = String.Empty

        Try
            If (goFundamentalScans Is Nothing) Then Return 0

            Return goFundamentalScans.GetETFFamilies(anIDs, asNames)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetETFCategories(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements ILanraFen.GetETFCategories
        Dim sNativeStack As String = String.Empty

        Try
            If (goFundamentalScans Is Nothing) Then Return 0

            Return goFundamentalScans.GetETFCategories(anIDs, asNames)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns False both for an unknown folder ID and for a folder that is not analyzed.
    ''' </summary>
    Public Function IsFolderAnalyzed(ByVal sFolderId As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
            If (oFolder Is Nothing) Then Return False

            Return oFolder.IsAnalyzed
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' A list counts as analyzed if it is analyzed itself or if any of its children is.
    ''' </summary>
    Public Function IsListAnalyzed(ByVal sListId As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
            If (oList Is Nothing) Then Return False

            Return (oList.IsAnalyzed Or oList.IsAnyChildAnalyzed)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
#End Region

#Region "Status"
    Public ReadOnly Property IsInitialized() As Boolean Implements ILanraFen.IsInitialized
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Return mbInitialized
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared flag that Initialize sets, so every instance reports the same value.
    ''' </summary>
    Public ReadOnly Property IsEntitledForLanraFen() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Return gbOmniScanEntitled
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the sentinel default date when goDBCD does not exist, and otherwise the stored date
    ''' for the current global country and symbol type.
    ''' </summary>
    Public ReadOnly Property LastEntitledDate() As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                If (goDBCD Is Nothing) Then Return #1/1/1900#

                Return goDBCD.LastOmniScanEntitledDate(gsCountry, gnSymbolType)
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Also returns the sentinel date when goDBCD does not exist, so callers can treat that value
    ''' as meaning no data.
    ''' </summary>
    Public Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Dim sNativeStack As String = String.Empty

        Try
            If (goDBCD Is Nothing) Then Return #1/1/1900#

            Return goDBCD.LastUpdatedDate(sCountry, nSymbolType)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Checks the database for the current global country and symbol type, then applies the shared
    ''' version test. Before InitializeDataGlobals has run, goDBCD is Nothing and this reports
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsInstalled() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                If (goDBCD Is Nothing) Then Return False

                Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(gsCountry, gnSymbolType)
                If (oDB Is Nothing) Then Return False

                Return IsInstalled(oDB)
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Installed means the settings store a version string of at least OMNISCAN_VERSION_1. For
    ''' example, "2007.2" and "2006.1" pass, "2005.9" fails, and an empty string returns False. A
    ''' string that Version cannot parse makes this property throw, and it has no handler of its
    ''' own.
    ''' </summary>
    Friend Shared ReadOnly Property IsInstalled(ByVal oDB As CClientDatabase) As Boolean
        Get
            Dim sVersion As String = oDB.Settings.LoadData("OmniScan", "Version", "")
            If (sVersion.Length = 0) Then
                Return False
            Else
                Return (New Version(sVersion) >= OMNISCAN_VERSION_1)
            End If
        End Get
    End Property

    Public ReadOnly Property ETFDataReady() As Boolean Implements ILanraFen.ETFDataReady
        Get
            Dim sNativeStack As String = String.Empty

            Try
                If (goSymbolListManager Is Nothing) Then Return False

                Return goSymbolListManager.ETFDataReady
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The checks run in a fixed order. A database that is not installed comes first, then an
    ''' original database counts as just installed before any entitlement is read, and only then
    ''' does entitlement decide between not entitled and OK.
    ''' </summary>
    Public Shared Function GetLanraFentatus(ByVal oDB As CClientDatabase) As enuLanraFentatus
        Dim sNativeStack As String = String.Empty

        Try
            If (Not IsInstalled(oDB)) Then Return enuLanraFentatus.enuNotInstalled

            If (oDB.IsOriginalDatabase) Then Return enuLanraFentatus.enuJustInstalled

            If (Not oDB.IsEntitledForOmniScan(GetOmniScanProductName())) Then Return enuLanraFentatus.enuNotEntitled

            Return enuLanraFentatus.enuOK
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Applies a pending entitlement override from the INI key named after the product.
    ''' Integer.MinValue is the absent marker, any nonzero value means entitled, and zero means not
    ''' entitled. The key is overwritten with Nothing only when a symbols database was found, so
    ''' without one the override stays for a later call.
    ''' </summary>
    Friend Shared Sub ChangeEntitlementsSettings()
        Dim oDB As CClientDatabase
        Dim nEntitled As Integer
        Dim dEntitledDate As Date
        Dim sProductName As String = GetOmniScanProductName()

        nEntitled = LoadIntFromIni(gsDalrizaINI, "OmniScan", sProductName, Integer.MinValue)
        If (nEntitled <> Integer.MinValue) Then
            oDB = goDBCD.GetSymbolsDatabase(gsCountry, gnSymbolType)
            If (oDB IsNot Nothing) Then
                oDB.IsEntitledForOmniScan(sProductName) = (nEntitled <> 0)
                ' The entitled date is taken from the fundamentals date, or from the last history
                ' date when the fundamentals date is still the sentinel.
                dEntitledDate = oDB.FundamentalsDate
                If (dEntitledDate = #1/1/1900#) Then
                    dEntitledDate = oDB.LastHistDate
                End If
                oDB.LastOmniScanEntitledDate = dEntitledDate
                SaveStringToIni(gsDalrizaINI, "OmniScan", sProductName, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True after an InitializeLanraFen that failed or threw, and stays True until a later
    ''' Initialize succeeds.
    ''' </summary>
    Public ReadOnly Property IsCorrupted() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Return mbIsCorrupted
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Function DatabasePath(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
        Dim sNativeStack As String = String.Empty

        Try
            Return goDBCD.GetSymbolsDatabaseName(sCountry, nSymbolType)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
#End Region

#Region "Components"
    ''' <summary>
    ''' Looks up the component members of a group or index symbol. The filter from
    ''' GetComponentFilter is returned to the caller through sFilter, used as a WHERE clause, and
    ''' the rows are read into CNSSymbol objects. The return value is the row count. The array can
    ''' be longer than that count, so callers must index only up to it.
    ''' </summary>
    Public Function GetComponentSymbols(ByVal oComponentSymbol As CNSSymbol, ByRef aoSymbols() As CNSSymbol, ByRef sFilter As String) As Integer
        Dim nCount As Integer
        Dim tInfo As TypeHistoryInfo
        Dim sNativeStack As String = String.Empty

        Try
            ' The data globals are set up here so the method also works when Initialize was never
            ' called on this instance.
            Call InitializeDataGlobals(False, False)

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(oComponentSymbol.Country, oComponentSymbol.SymbolType)
            If (oDB Is Nothing) Then Return 0

            If (Not oDB.GetSymbolInfo(oComponentSymbol.Symbol, tInfo)) Then Return 0

            sFilter = GetComponentFilter(tInfo.tSymbol)
            ' An empty filter means the symbol has no component rule, and the method returns 0
            ' without running a query.
            If (sFilter.Length = 0) Then Return 0

            Dim sSQL As String
            ' Only for an authorized user and a group-class symbol does the query join SymbolStats
            ' and read the real Weight column. Otherwise the weight is the constant 0.
            If (goSecurity.AuthorizedGroupTrader3() AndAlso ((tInfo.tSymbol.nClass And enuSymbolClass.enuGroup) <> 0)) Then
                sSQL = String.Format("SELECT [Symbols].[Symbol] As [Symbol], [Country], [Exchange], [Type], [Weight], [SymbolStats].[GCorr] AS [GCorr], [SymbolStats].[GBeta] AS [GBeta], [SymbolStats].[GRelStr] AS [GRelStr] FROM [Symbols] INNER JOIN [SymbolStats] ON [Symbols].[Symbol] = [SymbolStats].[Symbol] WHERE {0}", sFilter)
            Else
                sSQL = String.Format("SELECT [Symbol], [Country], [Exchange], [Type], 0 As [Weight], [GCorr], [GBeta], [GRelStr] FROM [Symbols] WHERE {0}", sFilter)
            End If

            Dim oReader As System.Data.Common.DbDataReader = oDB.GetDataReaderEx(sSQL)
            aoSymbols = New CNSSymbol() {}
            Try
                Do While oReader.Read()
                    ' The array grows 33 slots at a time. It starts empty, so the first row
                    ' resizes it to 0..32, and the 34th row, at nCount 33, resizes it to 0..65.
                    If (nCount >= aoSymbols.Length) Then
                        ReDim Preserve aoSymbols(nCount + 32)
                    End If
                    aoSymbols(nCount) = New CNSSymbol
                    aoSymbols(nCount).Initialize(CStr(oReader("Symbol")), CStr(oReader("Country")), CStr(oReader("Exchange")), CType(CInt(oReader("Type")), enuSymbolType))
                    ' Null statistic columns become 0, so rows with missing statistics are still
                    ' returned.
                    aoSymbols(nCount).Weight = If(IsDBNull(oReader("Weight")), 0, CSng(oReader("Weight")))
                    aoSymbols(nCount).GCorr = If(IsDBNull(oReader("GCorr")), 0, CSng(oReader("GCorr")))
                    aoSymbols(nCount).GBeta = If(IsDBNull(oReader("GBeta")), 0, CSng(oReader("GBeta")))
                    aoSymbols(nCount).GRelStr = If(IsDBNull(oReader("GRelStr")), 0, CSng(oReader("GRelStr")))
                    nCount += 1
                Loop
            Finally
                ' The reader is closed in Finally, so a conversion error in CStr, CInt or CSng
                ' still releases it.
                oReader.Close()
            End Try

            Return nCount
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the symbol in its country's database and hands the symbol record to the private
    ''' overload. An unknown database or symbol gives an empty string.
    ''' </summary>
    Public Function GetComponentFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Dim tInfo As TypeHistoryInfo
        Dim sNativeStack As String = String.Empty

        Try
            Call InitializeDataGlobals(False, False)

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If (oDB Is Nothing) Then Return ""

            If (Not oDB.GetSymbolInfo(sSymbol, tInfo)) Then Return ""

            Return GetComponentFilter(tInfo.tSymbol)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps the class text to the enumeration through TypeSymbol.SymbolClassEnum.
    ''' </summary>
    Public Function SymbolClass(ByVal sClass As String) As enuSymbolClass
        Dim sNativeStack As String = String.Empty

        Try
            Return TypeSymbol.SymbolClassEnum(sClass)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' True when the class parsed from the text has the enuGroup bit set.
    ''' </summary>
    Public Function IsGroupSymbolClass(ByVal sClass As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            If (goSecurity.AuthorizedGroupTrader3()) Then
                Return ((TypeSymbol.SymbolClassEnum(sClass) And (enuSymbolClass.enuGroup Or enuSymbolClass.enuGroup)) <> 0)
            End If

            Return ((TypeSymbol.SymbolClassEnum(sClass) And enuSymbolClass.enuGroup) <> 0)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Fills nSymbolClass from the database, with enuDefault when the symbol is unknown. Index-type
    ''' symbols always gain the enuGroup bit, so any known index reports True.
    ''' </summary>
    Public Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass) As Boolean
        Dim tInfo As TypeHistoryInfo
        Dim sNativeStack As String = String.Empty

        Try
            Call InitializeDataGlobals(False, False)

            nSymbolClass = enuSymbolClass.enuDefault
            If (Not goDBCD.GetSymbolInfo(sCountry, sSymbol, tInfo)) Then Return False

            nSymbolClass = tInfo.tSymbol.nClass
            If (tInfo.tSymbol.nType = enuSymbolType.enuSymbolTypeIndex) Then
                nSymbolClass = nSymbolClass Or enuSymbolClass.enuGroup
            End If

            If (goSecurity.AuthorizedGroupTrader3()) Then
                Return ((nSymbolClass And enuSymbolClass.enuGroup) <> 0) Or ((nSymbolClass And enuSymbolClass.enuGroup) <> 0)
            End If

            Return ((nSymbolClass And enuSymbolClass.enuGroup) <> 0)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Index symbols get a filter parsed from the symbol text. Other symbols with the group bit
    ''' match on ParentSymbol, but only for an authorized user. A non-empty result is wrapped with
    ''' an active-status test. An index symbol shorter than two characters makes Substring throw
    ''' here.
    ''' </summary>
    Private Function GetComponentFilter(ByVal tSymbol As TypeSymbol) As String
        Dim sFilter As String = ""

        If (tSymbol.nType = enuSymbolType.enuSymbolTypeIndex) Then
            ' For "ZG" codes, each three-character chunk is run through CInt to drop leading
            ' zeros. "ZG001002003", of length 11, gives "[ZGSector]=1 AND [ZGGroup]=2 AND
            ' [ZGSubGroup]=3". "ZG001" gives only the sector, and a length of 4 or less gives no
            ' filter.
            Select Case tSymbol.sSymbol.Substring(0, 2).ToUpper()
                Case "ZG"
                    If (tSymbol.sSymbol.Length > 4) Then
                        sFilter = "[ZGSector]=" & CStr(CInt(tSymbol.sSymbol.Substring(2, 3)))
                        If (tSymbol.sSymbol.Length > 7) Then
                            sFilter = sFilter & " AND [ZGGroup]=" & CStr(CInt(tSymbol.sSymbol.Substring(5, 3)))
                            If (tSymbol.sSymbol.Length > 10) Then
                                sFilter = sFilter & " AND [ZGSubGroup]=" & CStr(CInt(tSymbol.sSymbol.Substring(8, 3)))
                            End If
                        End If
                    End If
                Case "MG"
                    ' For "MG" codes, the digits are copied as text without conversion. "MG123"
                    ' gives "[MG_IG3]=123", "MG12" gives "[MG_IG2]=12" and "MG1" gives
                    ' "[MGSECT]=1". Any other length gives no filter.
                    Select Case tSymbol.sSymbol.Length
                        Case 5
                            sFilter = "[MG_IG3]=" & tSymbol.sSymbol.Substring(2, 3)
                        Case 4
                            sFilter = "[MG_IG2]=" & tSymbol.sSymbol.Substring(2, 2)
                        Case 3
                            sFilter = "[MGSECT]=" & tSymbol.sSymbol.Substring(2, 1)
                    End Select
            End Select
        ElseIf ((tSymbol.nClass And enuSymbolClass.enuGroup) <> 0) Then
            If (goSecurity.AuthorizedGroupTrader3()) Then
                ' SQLFixup is applied to the symbol because the symbol is placed inside quotes in
                ' the SQL.
                sFilter = "[ParentSymbol]='" & SQLFixup(tSymbol.sSymbol) & "'"
            End If
        ElseIf ((tSymbol.nClass And enuSymbolClass.enuGroup) <> 0) Then
            sFilter = "[MemberOf] LIKE '*~" & SQLFixup(tSymbol.sSymbol) & "~*'"
        End If

        ' The parentheses let callers AND this filter into larger WHERE clauses safely. An empty
        ' filter stays empty so callers can detect that there are no components.
        If (sFilter.Length <> 0) Then
            sFilter = "(" & sFilter & " AND [Status] = 'A')"
        End If

        Return sFilter
    End Function
#End Region

#Region "Cache File"
    ''' <summary>
    ''' Returns the sentinel date when the history file object does not exist.
    ''' </summary>
    Public Function CacheFileEndDate() As Date
        Dim sNativeStack As String = String.Empty

        Try
            If (goOneHistoryFile Is Nothing) Then Return #1/1/1900#

            Return goOneHistoryFile.EndDate()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' The bar count is saved to the INI first, so it persists even when no history file object is
    ''' loaded yet. When the object is loaded, it also takes the new value at once.
    ''' </summary>
    Public Sub SetCacheFileNumBars(ByVal nNumBars As Integer)
        Dim sNativeStack As String = String.Empty

        Try
            Call OSUtility.CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCached", Format(nNumBars, ""))
            If (goOneHistoryFile IsNot Nothing) Then
                goOneHistoryFile.MaxNumBars = nNumBars
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    Public Sub BackupCacheFile()
        Dim sNativeStack As String = String.Empty

        Try
            If (goOneHistoryFile IsNot Nothing) Then
                Call goOneHistoryFile.BackupCacheFile()
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    Public Sub RestoreCacheFile()
        Dim sNativeStack As String = String.Empty

        Try
            If (goOneHistoryFile IsNot Nothing) Then
                Call goOneHistoryFile.RestoreCacheFile()
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unloads the whole history file, whatever country and type are passed, and then forces a
    ''' garbage collection so the released arrays are reclaimed at once.
    ''' </summary>
    Public Sub ReleaseCacheFileMemory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim sNativeStack As String = String.Empty

        Try
            If (goOneHistoryFile Is Nothing) Then Exit Sub

            Call goOneHistoryFile.Unload()
            Call ForceGC()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unknown lists return Nothing with bListExists False. Custom groups, static lists and
    ''' IsOmniVest lists are reported as static and return SQLText, and every other list returns
    ''' SQLTextActive. The flags are read from a copy made by GetList.
    ''' </summary>
    Public Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String Implements ILanraFen.GetListFilter
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = GetList(sListID, bAnalyzedOnly)
            If (oList Is Nothing) Then
                bListExists = False
                Return Nothing
            End If

            bListExists = True
            If (oList.IsCustomGroup Or oList.IsStatic Or oList.IsOmniVest) Then
                bStaticList = True
                Return oList.SQLText
            End If

            bStaticList = False
            Return oList.SQLTextActive
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
#End Region

#Region "Fundamentals"
    ''' <summary>
    ''' Called to drop all cached fundamentals, so the next requests read from the database again.
    ''' </summary>
    Friend Sub ResetFundamentalsCache()
        If (moFundamentalsCache IsNot Nothing) Then
            Call moFundamentalsCache.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Returns nNumRec values for a stock, or zeros for anything else. Results are cached under the
    ''' field code plus the quarters-back value, and a cached result counts as current only if it
    ''' was stored with exactly the database's current last-updated time. Ranking fields check
    ''' against the subscription timestamp, and all other fields check against the
    ''' fundamentals-history timestamp.
    ''' </summary>
    Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single() Implements ILanraFen.GetFundamentalsSingle
        Dim dCacheUpdated As Date
        Dim sNativeStack As String = String.Empty

        Try
            If (nSymbolType <> enuSymbolType.enuSymbolTypeStock) OrElse (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False)) Then
                ' New Single(nNumRec - 1) {} makes nNumRec zeros. For example, nNumRec 5 gives
                ' five zeros, and nNumRec 0 gives an empty array.
                Return New Single(nNumRec - 1) {}
            End If

            Dim afData() As Single
            Dim adFieldDates() As Date
            Dim sField As String
            Dim dLastUpdated As Date

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If (oDB Is Nothing) Then Return New Single(nNumRec - 1) {}

            If (adDates Is Nothing) OrElse (adDates.Length = 0) Then Return New Single(nNumRec - 1) {}

            sField = GetFundamentalFieldString(nFundamental)
            If (nFundamental = enuFundamentalHistoricalField.enuZacksRank) OrElse (nFundamental = enuFundamentalHistoricalField.enuZacksIndustryRank) Then
                dLastUpdated = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, "ZacksRanking")
            Else
                dLastUpdated = goDBCD.FundamentalsHistoryLastUpdated(sCountry, nSymbolType)
            End If

            ' The cache key joins the field code and the quarters back. For example, EPS with
            ' nQuartersBack 4 uses "EPS_4", so the same field with different quarters is cached
            ' separately.
            afData = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField & "_" & CStr(nQuartersBack), adDates, nNumRec, dCacheUpdated)
            ' The test is equality, so any change in the stored update time, earlier or later,
            ' causes a re-read.
            If (dLastUpdated = dCacheUpdated) Then Return afData

            ' The days-since-report path computes DateDiff(Day, reportDate, date). With a report
            ' on day D and adDates(i) at D+10, the value is 10. Report dates at or before the
            ' sentinel are marked with Single.MinValue.
            If (nFundamental = enuFundamentalHistoricalField.enuDaysFromQReport) Then
                adFieldDates = oDB.GetFundamentalsQRepDate(sSymbol, adDates)
                ReDim afData(adFieldDates.Length - 1)
                Dim nDateIndex As Integer = 0
                For i As Integer = 0 To adDates.Length - 1
                    If (adFieldDates(nDateIndex) <= #1/1/1900#) Then
                        afData(i) = Single.MinValue
                        nDateIndex += 1
                    ElseIf (adDates(i) > adFieldDates(nDateIndex)) Then
                        nDateIndex = i
                        afData(i) = CInt(DateDiff(DateInterval.Day, adFieldDates(nDateIndex), adDates(i)))
                    Else
                        afData(i) = CInt(DateDiff(DateInterval.Day, adFieldDates(nDateIndex), adDates(i)))
                    End If
                Next
            ElseIf (Not (nFundamental = enuFundamentalHistoricalField.enuEarningsDate)) And (Not (nFundamental = enuFundamentalHistoricalField.enuEarningsDate)) Then
                ' Ordinary fields are read straight from the database. The quarters-back value is
                ' passed through, and the database returns one value per date.
                afData = oDB.GetFundamentalsTypeSingle(sSymbol, nFundamental, sField, adDates, nQuartersBack)
            Else
                ' The earnings-date path reverses the DateDiff arguments, giving days from each
                ' date until the earnings date. With adDates(i) at D and earnings on D+5 the value
                ' is 5. Sentinel dates become Single.MinValue.
                adFieldDates = oDB.GetFundamentalsTypeDate(sSymbol, sField, adDates)
                ReDim afData(adFieldDates.Length - 1)
                Dim nDateIndex As Integer = 0
                For i As Integer = 0 To adDates.Length - 1
                    If (adFieldDates(nDateIndex) <= #1/1/1900#) Then
                        afData(i) = Single.MinValue
                        nDateIndex += 1
                    ElseIf (adDates(i) > adFieldDates(nDateIndex)) Then
                        nDateIndex = i
                        afData(i) = CInt(DateDiff(DateInterval.Day, adDates(i), adFieldDates(nDateIndex)))
                    Else
                        afData(i) = CInt(DateDiff(DateInterval.Day, adDates(i), adFieldDates(nDateIndex)))
                    End If
                Next
            End If

            ' The result is stored together with the timestamp it was checked against, so the next
            ' call with the same key and dates is answered from the cache until that timestamp
            ' changes.
            moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField & "_" & CStr(nQuartersBack), adDates, nNumRec, afData, dLastUpdated)
            Return afData
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Date version of the same cache pattern. The key is the bare field code with no quarters
    ''' suffix, the check always uses the fundamentals-history timestamp, and a cached Nothing is
    ''' never returned.
    ''' </summary>
    Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements ILanraFen.GetFundamentalsDate
        Dim dCacheUpdated As Date
        Dim sNativeStack As String = String.Empty

        Try
            If (nSymbolType <> enuSymbolType.enuSymbolTypeStock) OrElse (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False)) Then
                Return New Date(nNumRec - 1) {}
            End If

            Dim adData() As Date
            Dim sField As String
            Dim dLastUpdated As Date

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If (oDB Is Nothing) Then Return New Date(nNumRec - 1) {}

            dLastUpdated = goDBCD.FundamentalsHistoryLastUpdated(sCountry, nSymbolType)
            sField = GetFundamentalFieldString(nFundamental)

            adData = moFundamentalsCache.GetDataArrayDate(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, dCacheUpdated)
            If (adData IsNot Nothing) And (dLastUpdated = dCacheUpdated) Then Return adData

            adData = oDB.GetFundamentalsTypeDate(sSymbol, sField, adDates)
            moFundamentalsCache.AddDataArrayDate(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, adData, dLastUpdated)
            Return adData
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps each supported field to the column code the database and the cache keys use. Any other
    ''' field throws ApplicationException, and because the callers call this inside their Try
    ''' blocks, the exception reaches their FilterNativeException handler.
    ''' </summary>
    Private Function GetFundamentalFieldString(ByVal nFundamentalField As enuFundamentalHistoricalField) As String
        Dim sField As String

        Select Case nFundamentalField
            Case enuFundamentalHistoricalField.enuBasicEPS
                sField = "EPS"
            Case enuFundamentalHistoricalField.enuNetIncome
                sField = "NETINC"
            Case enuFundamentalHistoricalField.enuOperatingIncome
                sField = "OPINC"
            Case enuFundamentalHistoricalField.enuCashAndEquivalents
                sField = "CASHEQ"
            Case enuFundamentalHistoricalField.enuFreeCashFlow
                sField = "CASHFLW"
            Case enuFundamentalHistoricalField.enuNetCashFromOperatingActivities
                sField = "CASHOP"
            Case enuFundamentalHistoricalField.enuCurrentRatioQuarterlyReport
                sField = "CURRQ"
            Case enuFundamentalHistoricalField.enuTotalDebtEquityRatio
                sField = "DEBTEQ"
            Case enuFundamentalHistoricalField.enuOperatingIncome
                sField = "EBIT"
            Case enuFundamentalHistoricalField.enuOperatingIncomeBeforeDepreciation
                sField = "EBITDA"
            Case enuFundamentalHistoricalField.enuGrossMargin
                sField = "GMRG"
            Case enuFundamentalHistoricalField.enuLTMProfitMarginFromTotalOperations
                sField = "LTMPMRG"
            Case enuFundamentalHistoricalField.enuEarningsDate, enuFundamentalHistoricalField.enuEarningsDate
                sField = "EarningsDate"
            Case enuFundamentalHistoricalField.enuEarningsEstimate
                sField = "EarningsEstimate"
            Case enuFundamentalHistoricalField.enuZacksRank
                sField = "ZacksRank"
            Case enuFundamentalHistoricalField.enuZacksIndustryRank
                sField = "IndustryRank"
            Case enuFundamentalHistoricalField.enuEBITDAMargin
                sField = "EBITDAM"
            Case enuFundamentalHistoricalField.enuWeightedSharesOutstandingDiluted
                sField = "WASOF"
            Case enuFundamentalHistoricalField.enuSharesOutstandingQuarterlyReport
                sField = "SHRSQ"
            Case enuFundamentalHistoricalField.enuTotalRevenues
                sField = "TOTREV"
            Case enuFundamentalHistoricalField.enuNetEarningsPerShareDiluted
                sField = "NEPSD"
            Case enuFundamentalHistoricalField.enuFreeCashFlowPerShare
                sField = "FCFPS"
            Case enuFundamentalHistoricalField.enuDaysFromQReport
                sField = "QREPDATE"
            Case Else
                Throw New ApplicationException("Field " & CStr(CInt(nFundamentalField)) & " not supported.")
        End Select

        Return sField
    End Function

    ''' <summary>
    ''' Builds 60 consecutive daily dates ending today, fetches or caches the ranking series for
    ''' them, and returns only the last value, which is today's. Its cache key is the bare
    ''' "ZacksRank", so it never shares entries with GetFundamentalsSingle, whose key for the same
    ''' field carries a "_0" suffix.
    ''' </summary>
    Public Function GetZacksRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single Implements ILanraFen.GetZacksRanking
        Dim dCacheUpdated As Date
        Dim sNativeStack As String = String.Empty

        Try
            Dim afData() As Single
            Dim sField As String = "ZacksRank"
            Dim dLastUpdated As Date
            Dim adDates() As Date
            Dim i As Integer
            Dim nNumRec As Integer = 60

            If (nSymbolType <> enuSymbolType.enuSymbolTypeStock) Then Return 0

            If (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False)) Then Return 0

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If (oDB Is Nothing) Then Return 0

            dLastUpdated = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, "ZacksRanking")
            ReDim adDates(nNumRec - 1)
            adDates(nNumRec - 1) = Now.Date
            ' Each earlier slot is offset from today by i - 59 days. So i = 0 is today minus 59
            ' days and i = 58 is yesterday, which fills the dates in ascending order.
            For i = 0 To nNumRec - 2
                adDates(i) = adDates(nNumRec - 1).AddDays(i - nNumRec + 1)
            Next

            afData = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, dCacheUpdated)
            ' A hit returns the last cached element directly. It relies on the cache returning an
            ' array of at least nNumRec values whenever the timestamps match.
            If (dLastUpdated = dCacheUpdated) Then Return afData(nNumRec - 1)

            afData = oDB.GetFundamentalsTypeSingle(sSymbol, enuFundamentalHistoricalField.enuZacksRank, sField, adDates, 0)
            moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, afData, dLastUpdated)
            Return afData(nNumRec - 1)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Same 60-day window as GetZacksRanking, under the key "IndustryRank". It is checked against
    ''' the same subscription timestamp, so one table sync invalidates both rankings.
    ''' </summary>
    Public Function GetZacksIndustryRanking(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Single Implements ILanraFen.GetZacksIndustryRanking
        Dim dCacheUpdated As Date
        Dim sNativeStack As String = String.Empty

        Try
            Dim afData() As Single
            Dim sField As String = "IndustryRank"
            Dim dLastUpdated As Date
            Dim adDates() As Date
            Dim i As Integer
            Dim nNumRec As Integer = 60

            If (nSymbolType <> enuSymbolType.enuSymbolTypeStock) Then Return 0

            If (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False)) Then Return 0

            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If (oDB Is Nothing) Then Return 0

            dLastUpdated = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, "ZacksRanking")
            ReDim adDates(nNumRec - 1)
            adDates(nNumRec - 1) = Now.Date
            For i = 0 To nNumRec - 2
                adDates(i) = adDates(nNumRec - 1).AddDays(i - nNumRec + 1)
            Next

            afData = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, dCacheUpdated)
            If (dLastUpdated = dCacheUpdated) Then Return afData(nNumRec - 1)

            afData = oDB.GetFundamentalsTypeSingle(sSymbol, enuFundamentalHistoricalField.enuZacksIndustryRank, sField, adDates, 0)
            moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, String.Empty, nSymbolType, sField, adDates, nNumRec, afData, dLastUpdated)
            Return afData(nNumRec - 1)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the dialog ends with OK and the entered symbol is not blank.
    ''' sInputSymbol is still set after OK with a blank entry, but is left untouched on Cancel.
    ''' </summary>
    Public Function GetInputSymbol(ByVal sInitialSymbol As String, ByRef sInputSymbol As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim frmInput As New OSVBA.frmSymbolsInput(sInitialSymbol)
            Try
                If (frmInput.ShowDialog() = DialogResult.OK) Then
                    sInputSymbol = frmInput.Symbol
                    Return (sInputSymbol.Trim().Length <> 0)
                End If

                Return False
            Finally
                ' Close and Dispose run in Finally, so the dialog's window handle is released even
                ' if ShowDialog or reading Symbol throws.
                frmInput.Close()
                frmInput.Dispose()
            End Try
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function
#End Region

#Region "Group Calculations"
    ''' <summary>
    ''' Each of the three group measures first converts both data providers into aligned close
    ''' arrays. If either has no records, it returns 0 without calling the calculation module.
    ''' </summary>
    Public Function Correlation(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, ByVal nCorrPeriods As Integer, ByVal nEMAPeriods As Integer, ByVal nSecantPeriods As Integer) As Single
        Dim afChildClose() As Single = Nothing
        Dim afParentClose() As Single = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            If (Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose)) Then Return 0

            Return modGroupCalculations.Correlation(afChildClose, afParentClose, nCorrPeriods, nEMAPeriods, nSecantPeriods)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function Beta(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, ByVal nCorrelationPeriods As Integer) As Single
        Dim afChildClose() As Single = Nothing
        Dim afParentClose() As Single = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            If (Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose)) Then Return 0

            Return modGroupCalculations.GroupBeta(afChildClose, afParentClose, nCorrelationPeriods)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function RelativeStrength(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, ByVal nPeriods As Integer) As Single
        Dim afChildClose() As Single = Nothing
        Dim afParentClose() As Single = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            If (Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose)) Then Return 0

            Return modGroupCalculations.GroupRelativeStrength(afChildClose, afParentClose, nPeriods)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Packs the members that have bars into the front of parallel per-member arrays and builds
    ''' composite bars from them. Those bars are then written into oGroupDP. For example, with four
    ''' members where the third is empty, nNumValid is 3 and members 0, 1 and 3 fill slots 0, 1 and
    ''' 2, while slot 3 stays unset. Members and the group must be CNSDPBase, or the casts throw.
    ''' </summary>
    Public Function CalculateCompositeDP(ByVal oGroupDP As INSDP, ByVal nNumMembers As Integer, ByRef aoMembersDP() As INSDP, ByRef adSharesOut() As Double) As Boolean
        Dim nNumValid As Integer
        Dim atBars() As TypeBar = Nothing
        Dim adDate() As Date = Nothing
        Dim afOpen() As Single = Nothing
        Dim afHigh() As Single = Nothing
        Dim afLow() As Single = Nothing
        Dim afClose() As Single = Nothing
        Dim afVolume() As Single = Nothing
        Dim afOpenInt() As Single = Nothing
        Dim sNativeStack As String = String.Empty

        Try
            Dim i As Integer
            Dim atSymbols(nNumMembers - 1) As TypeSymbol
            Dim aadDates()() As Date
            Dim aafOpen()(), aafHigh()(), aafLow()(), aafClose()(), aafVolume()(), aafOpenInt()() As Single
            Dim anNumRec(nNumMembers - 1) As Integer

            ReDim aadDates(nNumMembers - 1)
            ReDim aafOpen(nNumMembers - 1)
            ReDim aafHigh(nNumMembers - 1)
            ReDim aafLow(nNumMembers - 1)
            ReDim aafClose(nNumMembers - 1)
            ReDim aafVolume(nNumMembers - 1)
            ReDim aafOpenInt(nNumMembers - 1)

            Dim nNumBars As Integer
            For i = 0 To nNumMembers - 1
                If (aoMembersDP(i).NumRec > 0) Then
                    atSymbols(nNumValid) = New TypeSymbol(aoMembersDP(i).Symbol, CType(aoMembersDP(i), CNSDPBase).Country, CType(aoMembersDP(i), CNSDPBase).Exchange, aoMembersDP(i).SymbolType)
                    aadDates(nNumValid) = aoMembersDP(i).ArrDate
                    aafOpen(nNumValid) = aoMembersDP(i).ArrOpen
                    aafHigh(nNumValid) = aoMembersDP(i).ArrHigh
                    aafLow(nNumValid) = aoMembersDP(i).ArrLow
                    aafClose(nNumValid) = aoMembersDP(i).ArrClose
                    aafVolume(nNumValid) = aoMembersDP(i).ArrVolume
                    aafOpenInt(nNumValid) = aoMembersDP(i).ArrOpenInt
                    anNumRec(nNumValid) = aoMembersDP(i).NumRec
                    nNumValid += 1
                End If
            Next

            ' When no member has bars, the method returns False and leaves the group's prices
            ' unchanged.
            If (nNumValid = 0) Then Return False

            ' Only the first nNumValid slots are meaningful, and the count passed here tells the
            ' calculation to ignore the rest. adSharesOut is passed through by reference.
            nNumBars = modGroupCalculations.CalculateGroupComposite(New TypeSymbol(oGroupDP.Symbol, CType(oGroupDP, CNSDPBase).Country, CType(oGroupDP, CNSDPBase).Exchange, oGroupDP.SymbolType), nNumValid, atSymbols, aadDates, aafOpen, aafHigh, aafLow, aafClose, aafVolume, aafOpenInt, anNumRec, adSharesOut, Nothing, atBars)
            Call ConvertBarsToArrays(atBars, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
            ' The bars are split into arrays and stored in the group through COTDPBase. The result
            ' is True only if at least one composite bar came out.
            Call CType(oGroupDP, COTDPBase).SetPriceArr(nNumBars, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)

            Return (nNumBars > 0)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Function GetFieldDouble(ByRef tSymbol As EldeLin.tSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim tDBSymbol As TypeSymbol

        Try
            Call InitializeDataGlobals(False, False)

            ' The EldeLin symbol is converted into the database's TypeSymbol layout before the
            ' lookup. The data globals are set up first so this works without Initialize.
            tDBSymbol.FromOTSymbol(tSymbol)
            Return goDBCD.GetFieldDouble(tDBSymbol, sField, dValue)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies each provider's dates and OHLCV into TypeBar arrays. modGroupCalculations.GetClose
    ''' then produces the two close arrays, and its result decides the return value. If either
    ''' provider has no records, it returns False at once and the output arrays stay Nothing.
    ''' </summary>
    Private Function GetAlignedArrays(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, ByRef afChildClose() As Single, ByRef afParentClose() As Single) As Boolean
        If ((oChildDP.NumRec = 0) Or (oParentDP.NumRec = 0)) Then
            Return False
        Else
            Dim atChildBars(oChildDP.NumRec - 1) As TypeBar
            Dim atParentBars() As TypeBar
            Dim i As Integer

            For i = 0 To oChildDP.NumRec - 1
                atChildBars(i).dDate = oChildDP.Date(i)
                atChildBars(i).tQuote.SetQuote(oChildDP.ArrOpen(i), oChildDP.High(i), oChildDP.Low(i), oChildDP.Close(i), oChildDP.Volume(i))
            Next

            ReDim atParentBars(oParentDP.NumRec - 1)
            For i = 0 To oParentDP.NumRec - 1
                atParentBars(i).dDate = oParentDP.Date(i)
                atParentBars(i).tQuote.SetQuote(oParentDP.ArrOpen(i), oParentDP.High(i), oParentDP.Low(i), oParentDP.Close(i), oParentDP.Volume(i))
            Next

            Return modGroupCalculations.GetClose(atChildBars, atParentBars, afChildClose, afParentClose)
        End If
    End Function
#End Region

#Region "Analyze"
    ''' <summary>
    ''' Works in two passes. The first collects the lists that match the folder, analysis, basis and
    ''' field filters. The second analyzes each one with progress and cancellation. Progress is
    ''' added to the form's current overall value and spans dOverallPercent. The return is True if
    ''' at least one list analyzed successfully, including when cancelled after that success.
    ''' </summary>
    Friend Shared Function AnalyzeSymbolLists( _
        ByVal nSymbolType As enuSymbolType, _
        ByVal bSelectedOnly As Boolean, _
        ByVal bCountsUpdate As Boolean, _
        ByVal bTechnical As Boolean, _
        ByVal bFundamental As Boolean, _
        ByVal bForce As Boolean, _
        ByVal colFieldsUpdated As System.Collections.Specialized.StringCollection, _
        ByVal dOverallPercent As Double, _
        ByVal frmStatus As frmBatchDownload) As Boolean
        Dim nListID As Integer
        Dim dTickCount As Long
        Dim sType As String
        Dim oLists As CSymbolListCollection
        Dim sErrors As String = Nothing
        Dim bUpdated As Boolean
        Dim oMyScans As System.Collections.ArrayList
        Dim oSymbolList As CSymbolList
        Dim nOverallStart As Integer

        oMyScans = New ArrayList

        'Initialize the twelve file if technicals are to be run
        If ((bTechnical) And (Not goOneHistoryFile.Exists())) Then
            goOneHistoryFile.Create()
        End If

        sType = SymbolTypeToList(nSymbolType)

        frmStatus.SetStatusMessage(TL("%1: Updating lists...", sType))
        frmStatus.SetProgressFile(0)

        dTickCount = Date.Now.Ticks
        ' The starting point is read from the form, so this shared method can be called after
        ' other progress steps. For example, a start of 10 with dOverallPercent 90 ends at 100.
        nOverallStart = frmStatus.ProgressOverall
        ' bSelectedOnly narrows the fetch only when this is not a counts update. A counts update
        ' fetches every list and filters folder "5" afterwards.
        oLists = goSymbolListManager.GetLists((bSelectedOnly) AndAlso (Not bCountsUpdate), "")
        For nListID = 0 To oLists.Count - 1
            ' Lists whose FolderID is "7" are never analyzed here.
            If (Not oLists(nListID).FolderID = "7") Then
                ' Folder "5" lists are skipped only in a selected-only counts update, and only
                ' when they are not yet analyzed. In every other combination they pass this test.
                If (Not bCountsUpdate) OrElse (oLists(nListID).FolderID <> "5") OrElse (Not bSelectedOnly) OrElse (oLists(nListID).IsAnalyzed) Then

                    'When updating fundamental data, we only want to analyze fundamental scans.
                    If (((oLists(nListID).BasedOn = "F") And bFundamental) Or _
                        (((oLists(nListID).BasedOn = "D") Or (oLists(nListID).BasedOn = "M")) And bTechnical)) Then
                        ' A Nothing or empty field collection means every list passes. Otherwise
                        ' only lists that use at least one updated field are kept.
                        If (colFieldsUpdated Is Nothing) OrElse _
                            (colFieldsUpdated.Count = 0) OrElse _
                            (oLists(nListID).ContainsAnyField(colFieldsUpdated)) Then
                            oMyScans.Add(oLists(nListID))
                        End If
                    End If
                End If
            End If
        Next nListID

        'Now analyze the lists
        For nListID = 0 To oMyScans.Count - 1

            ' DoEvents lets a Cancel click reach the form between lists. The check comes before
            ' each list, so the list in progress always finishes.
            Application.DoEvents()
            If (frmStatus.Cancelled) Then
                Log("{0}: Updating lists cancelled.", sType)
                Return bUpdated
            End If

            oSymbolList = CType(oMyScans(nListID), CSymbolList)

            Call Log("{0}: Updating list {1}...", sType, oSymbolList.ListName)
            frmStatus.SetStatusMessageMinor(TL("Updating %1...", oSymbolList.ListName))

            ' A failed list is logged with its error text and the loop moves on. Only successes
            ' set bUpdated.
            If (Not goSymbolListManager.AnalyzeList(oSymbolList, bForce, True, False, sErrors)) Then
                Call Log("{0}, {1}: {2}", sType, oSymbolList.ListName, sErrors)
            Else
                bUpdated = True
            End If

            ' Progress uses the index before the list is counted as done. With four lists, the
            ' file bar reads 0, 25, 50 and 75, and the final overall value is set after the loop.
            frmStatus.SetProgressFile(CInt(100 * nListID / oMyScans.Count))
            frmStatus.SetProgressOverall(nOverallStart + CInt(dOverallPercent * nListID / oMyScans.Count))

            System.Threading.Thread.Sleep(1)
        Next nListID

        'Trace the time if in debug mode
        Call TraceTiming(dTickCount, String.Format("Updating {0} lists took ", oLists.Count))
        ' The final overall value is start plus the whole span, whether or not any list was
        ' analyzed.
        frmStatus.SetProgressOverall(nOverallStart + CInt(dOverallPercent))
        frmStatus.SetStatusMessage(TL("%1: Updating lists completed.", sType))

        Return bUpdated
    End Function

    ''' <summary>
    ''' Passed to the progress form as its cancel delegate. The flag it sets is read by
    ''' goOneHistoryFile through ProcessIsCancelled.
    ''' </summary>
    Friend Sub AbortListsUpdate(ByVal bFormClosed As Boolean)
        mbUserAbort = True
    End Sub

    ''' <summary>
    ''' Analyzes a single list with the same flags AnalyzeSymbolLists uses. It returns False without
    ''' analyzing when the manager does not exist.
    ''' </summary>
    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, ByVal bForce As Boolean, ByRef sErrors As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            If (goSymbolListManager Is Nothing) Then Return False

            Return goSymbolListManager.AnalyzeList(oSymbolList, bForce, True, False, sErrors)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns Date.MinValue for an unknown scan ID. The date is read from a copy made by GetList.
    ''' </summary>
    Public Function GetLastEdited(ByVal sScanId As String) As Date Implements ILanraFen.GetLastEdited
        Dim sNativeStack As String = String.Empty
        Dim oList As CSymbolList

        Try
            oList = Me.GetList(sScanId, False)
            If (oList Is Nothing) Then Return Date.MinValue

            Return oList.LastEdited
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    Public Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                  ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, _
                                  ByRef dActualStartDate As Date) Implements ILanraFen.RunScanDynamically
    End Sub

    Private Function RunOneScanDynamically(ByVal oScan As CSymbolList, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                            ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, _
                                            ByRef dActualStartDate As Date) As Boolean

    End Function

    ''' <summary>
    ''' Download the updates data and the OmniScan and GroupTrader subscriptions.
    ''' </summary>
    Public Sub UpdateDataAndSubscriptions(ByVal nParentWindow As Integer)
        Dim sNativeStack As String = String.Empty

        Try
            Dim eSymbolType() As enuSymbolType = New enuSymbolType() {enuSymbolType.enuSymbolTypeStock}
            Dim oLanraFen As New CLanraFen
            Dim hParent As IntPtr

            ' The cast to CBatchDownload is needed for InDataUpdate and
            ' SetOmniDataCurrentFeedFlag, which are reached through the concrete type.
            Dim oDB As CBatchDownload = CType(goOmniDataBatchDownload, CBatchDownload)
            ' The flag's current value is saved so that Finally can restore exactly what was there
            ' before this call.
            Dim bIsOmnidataCurrentFeedCurrent As Boolean = goOmniDataBatchDownload.IsOmniDataCurrentFeed

            ' Refuses to start while another data update is running, before changing any global
            ' state.
            If oDB.InDataUpdate Then
                MessageBox.Show(TL("There is already an OmniData update in progress."), TL("Another Update In Progress"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' gnAppWindow is replaced with the caller's window so that dialogs from the downloads
            ' and UpdateLists are parented to it. The old handle is put back in Finally.
            hParent = modPrilaVikMain.gnAppWindow
            modPrilaVikMain.gnAppWindow = New IntPtr(nParentWindow)
            oDB.SetOmniDataCurrentFeedFlag(True)

            Try
                'Fully update OmniScan.
                If (Not goOmniDataBatchDownload.DownloadBatch(nParentWindow, False, eSymbolType, eSymbolType.Length, True, String.Empty, True, True, False, Nothing, Nothing)) Then
                    ' Exit Sub inside this Try still runs Finally, so a failed first download
                    ' restores the window handle and the feed flag. Neither the second download
                    ' nor the list update runs in that case.
                    Exit Sub
                End If

                'Update passwords
                goOmniDataBatchDownload.DownloadBatch(nParentWindow, False, eSymbolType, eSymbolType.Length, False, String.Empty, True, True, False, Nothing, Nothing)

                'Update the lists now that the data has been updated.
                oLanraFen.UpdateLists(enuSymbolType.enuSymbolTypeStock, True, False, True)

            Finally
                oDB.SetOmniDataCurrentFeedFlag(bIsOmnidataCurrentFeedCurrent)
                modPrilaVikMain.gnAppWindow = hParent
            End Try

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes straight through to goDBCD. The getter logs its failures, but the setter has no
    ''' handler, so its exceptions reach the caller.
    ''' </summary>
    Public Property SubscriptionsLastUpdatedLocalTime(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Return goDBCD.SubscriptionsLastUpdatedLocalTime(sCountry, nSymbolType)
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            goDBCD.SubscriptionsLastUpdatedLocalTime(sCountry, nSymbolType) = dSubscriptionsLastUpdated
        End Set
    End Property

    ''' <summary>
    ''' OnFileStatus and OnFileProgress are handed to goOneHistoryFile. They forward to the progress
    ''' form only while one exists, so calls made after UpdateLists finishes have no effect.
    ''' </summary>
    Private Sub OnFileStatus(ByVal sMessage As String)
        If (mfrmStatus IsNot Nothing) Then
            Call mfrmStatus.SetStatusMessageMinor(sMessage)
        End If
    End Sub

    Private Sub OnFileProgress(ByVal nProgress As Integer)
        If (mfrmStatus IsNot Nothing) Then
            Call mfrmStatus.SetProgressFile(nProgress)
        End If
    End Sub

    ''' <summary>
    ''' Reports the cancel flag to goOneHistoryFile.
    ''' </summary>
    Private Function ProcessIsCancelled() As Boolean
        Return mbUserAbort
    End Function

    ''' <summary>
    ''' Lets goOneHistoryFile turn the Cancel button on or off while the progress form exists.
    ''' </summary>
    Private Sub EnableCancel(ByVal bEnable As Boolean)
        If (mfrmStatus IsNot Nothing) Then
            Call mfrmStatus.SetCancelable(bEnable)
        End If
    End Sub

#End Region

#Region "GroupTrader Settings"
    ''' <summary>
    ''' In modal mode, it shows the dialog, copies the settings back through the ByRef structures on
    ''' OK, and disposes the form. In modeless mode, it keeps the form in mfrmGTSettings and returns
    ''' True at once, and the settings are collected later by CloseGroupTraderSettings.
    ''' </summary>
    Public Function DoGroupTraderSettings(ByVal bModal As Boolean, ByRef asField() As String, ByRef asCaption() As String, ByVal nNumFields As Integer, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim frmSettings As New frmGroupTraderSettings
            frmSettings.Initialize(asField, asCaption, nNumFields, tGroupSettings, tETFSettings)

            Dim eResult As DialogResult
            If (bModal) Then
                Try
                    mfrmGTSettings = Nothing
                    eResult = frmSettings.ShowDialog()
                    If (eResult = DialogResult.OK) Then
                        frmSettings.GetSettings(tGroupSettings, tETFSettings)
                    End If
                Finally
                    frmSettings.Dispose()
                End Try
            Else
                mfrmGTSettings = frmSettings
                frmSettings.Show()
                eResult = DialogResult.OK
            End If

            Return (eResult = DialogResult.OK)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless a modeless form is open. Otherwise it copies the settings out when
    ''' asked, then closes and disposes the form and clears the field so a later call has no effect.
    ''' </summary>
    Public Sub CloseGroupTraderSettings(ByVal bSaveSettings As Boolean, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings)
        Dim sNativeStack As String = String.Empty

        Try
            If (mfrmGTSettings Is Nothing) Then Exit Sub

            If (bSaveSettings) Then
                mfrmGTSettings.GetSettings(tGroupSettings, tETFSettings)
            End If

            mfrmGTSettings.Close()
            mfrmGTSettings.Dispose()
            mfrmGTSettings = Nothing
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub
#End Region

#End Region

End Class
