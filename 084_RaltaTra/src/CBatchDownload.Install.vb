' Prompts the user to install OmniData history packages, installs them, and switches symbol
' databases into or out of partial batch-download mode. The two prompt functions first check
' "don't ask" flags in gsDalrizaINI and then show either a dialog or a message box to decide which
' packages are wanted. InstallHistory then looks up the package URL with GetInstallURL, downloads
' it through DownloadFile, and runs the downloaded installer. DownloadFile starts an asynchronous
' WebClient transfer whose callbacks fill a shared CDownloadStatus object, and a DoEvents loop
' polls that object. Globals are shut down with TerminateGlobals before the installer runs and
' restarted afterwards, and gsRootPath and msDataPath are brought into line with the INI between
' those two steps.
Option Strict Off
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports EldeLin.modMain
Imports EldeLin
Imports OSUtility.modAppUtils
Imports OSUtility.modUtility
Imports OSUtility.modUtilityMain
Imports EldeLin.modFileTaskQueue
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSUtility.CIni
Imports OSUtility.CInet
Imports System.Net
Imports System.ComponentModel
Imports System.Threading
Imports OSUtility.modDBUtils
Imports RaltaTra.modPrilaVikMain
Imports RaltaTra.modDataGlobal
Imports RaltaTra.modPrilaVikStorage
Imports RaltaTra.modPrilaVikCalc
Imports RaltaTra.modPrilaVikDefinitions
Imports RaltaTra.modPrilaVikHoliday
Imports RaltaTra.modPrilaVikReconstruct
Imports System.IO

Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload

    ''' <summary>
    ''' Turns on FL-symbols-only mode. It sets both install-suppression flags, stores the option
    ''' when goIni exists, sets the global flag, and marks the US stock symbols database for partial
    ''' batch download. Native exceptions that pass the filter are logged, not rethrown.
    ''' </summary>
    Public Sub SetFLSymbolsOnly() Implements IOmniDataBatchDownload.SetFLSymbolsOnly
        Dim sError As String = String.Empty

        Try

            ' With both flags True, CheckInstallSymbolTypeV1 and CheckInstallSymbolTypeV2 return
            ' False at their INI checks on later calls, before any prompt is shown.
            SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", True)
            SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", True)

            ' goIni can be Nothing, and then only the in-memory global below records the choice.
            If goGlobals.goIni IsNot Nothing Then
                goGlobals.goIni.SaveData("Options", "OmniDataBatchDownloadFLSymbolsOnly", True)
            End If

            goGlobals.OmniDataBatchDownloadFLSymbolsOnly = True
            ' Only the US stock type is switched here, whatever type triggered the call.
            SetForPartialBatchDownload("US", enuSymbolType.enuSymbolTypeStock, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Single-dialog install prompt. Every return in this function is False, so the caller learns
    ''' nothing about what was installed. The packages to install are chosen from either the full
    ''' dialog or a Yes/No box and then handed to InstallHistory.
    ''' </summary>
    Private Function CheckInstallSymbolTypeV1(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                                              ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean
        Dim oInstBox As New frmDownloadInstallData
        Dim bInstallStocksIndexesFull As Boolean
        Dim bInstallStocksIndexesSmall As Boolean
        Dim bInstallOptionsFullV2 As Boolean
        Dim nDontAskAgainV1 As Boolean
        Dim lResponse As DialogResult
        Try

            ' A Path.txt file in the application folder switches to FL-symbols-only mode and skips
            ' every prompt.
            If OSUtility.modAppUtils.FileExists(OSUtility.modAppUtils.AppPath & "\Path.txt") Then
                SetFLSymbolsOnly()
                Return False
            End If

            ' The type-specific suppression flags are checked first, then the general
            ' DontAskToInstall flag, which blocks every symbol type.
            If nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2 And LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False) Then Return False
            If nSymbolType = enuSymbolType.enuSymbolTypeFuture And LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False) Then Return False
            If LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) Then Return False

            ' The splash is hidden before a modal dialog appears, and the web INI download runs
            ' before any install URL is looked up.
            goOTProcessCallback.ShowSplash(False)
            goOTProcessCallback.DownloadWEBIniFile(False)

            ' NotSet means no particular type was requested, so the full dialog is shown together
            ' with the package sizes.
            If nSymbolType = enuSymbolType.enuSymbolTypeNotSet Then
                Dim nStocks As Long
                Dim nStocksFull As Long
                Dim nOptionsFull As Long

                goMouse.Busy()
                Try
                    ' The argument sets map through GetInstallURL to the "StocksFull",
                    ' "StocksFundsFull" and "OptionablesV2Full" keys, in that order. Busy and Done
                    ' sit in Try/Finally so the cursor is restored even if a size lookup throws.
                    nStocks = GetFileSize(GetInstallURL(True, False, False))
                    nStocksFull = GetFileSize(GetInstallURL(True, True, False))
                    nOptionsFull = GetFileSize(GetInstallURL(False, False, True))
                Finally
                    goMouse.Done()
                End Try

                oInstBox.Initialize(bUsingOmniDataFeed, bOutdated, nStocks, nStocksFull, nOptionsFull)
                lResponse = oInstBox.ShowDialog()
                ' The checkbox state is saved to both keys whatever button closed the dialog, so
                ' cancelling with the box ticked still suppresses later prompts.
                SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", oInstBox.chkDontAskAgain.Checked)
                SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", oInstBox.chkDontAskAgain.Checked)

                ' With optYesEverything and the stocks box ticked, both stock flags are True, so
                ' InstallHistory requests "StocksFundsFull". With the other Yes option, only the
                ' stocks flag is set, which gives "StocksFull".
                If lResponse <> DialogResult.OK OrElse oInstBox.optNo.Checked Then
                    Return False
                ElseIf oInstBox.optYesEverything.Checked Then
                    bInstallStocksIndexesFull = oInstBox.chkStocksIndexesFull.Checked
                    bInstallStocksIndexesSmall = bInstallStocksIndexesFull
                    bInstallOptionsFullV2 = oInstBox.chkOptionsFull.Checked
                Else
                    bInstallStocksIndexesFull = oInstBox.chkStocksIndexesFull.Checked
                    bInstallStocksIndexesSmall = False
                    bInstallOptionsFullV2 = oInstBox.chkOptionsFull.Checked
                End If
            Else
                ' Optionable V2 data saves its "don't ask" answer under the options key, while
                ' every other type uses the general key.
                If nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2 Then
                    lResponse = frmNSMessageBox.Show(String.Format(TL("Options2 Modeling Data is {0}.") & vbNewLine & _
                        TL("Would you like to download and install it now?"), _
                        TIIf(bOutdated, TL("outdated"), TL("not installed"))), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("Options Modeling Data not Installed"), nDontAskAgainV1)
                    SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", nDontAskAgainV1)
                Else
                    lResponse = frmNSMessageBox.Show(String.Format(TL("OmniData history for {0} is {1}.") & vbNewLine & _
                        TL("Would you like to download and install it now?"), _
                        SymbolTypeToList(nSymbolType), TIIf(bOutdated, TL("outdated"), TL("not installed"))), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("OmniData not Installed"), nDontAskAgainV1)
                    SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", nDontAskAgainV1)
                End If

                If lResponse <> DialogResult.Yes Then
                    Return False
                End If

                ' Stock gives StocksFull. Fund forces both flags True, which gives
                ' StocksFundsFull. OptionableEquityV2 leaves both stock flags False, so the first
                ' InstallHistory call returns True at once and only the second call downloads. For
                ' any other type nothing is downloaded.
                bInstallStocksIndexesFull = nSymbolType = enuSymbolType.enuSymbolTypeStock
                bInstallStocksIndexesSmall = nSymbolType = enuSymbolType.enuSymbolTypeFund
                If bInstallStocksIndexesSmall Then bInstallStocksIndexesFull = True
                bInstallOptionsFullV2 = nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2
            End If

            ' Two calls are needed because GetInstallURL resolves one key per call and gives
            ' stocks precedence over options. The results of both calls are ignored.
            InstallHistory(sCountry, nSymbolType, bOutdated, bInstallStocksIndexesFull, bInstallStocksIndexesSmall, False)
            If bInstallOptionsFullV2 Then
                InstallHistory(sCountry, nSymbolType, bOutdated, False, False, bInstallOptionsFullV2)
            End If

            Return False
        Finally
            ' The dialog is created before the Try, so it is disposed even when it was never shown
            ' or the function returned early.
            oInstBox.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same flow as CheckInstallSymbolTypeV1, with three differences: it also honours the
    ''' DownloadFLSymbolsOnly option and the global FL flag, its dialog offers an FL-only download,
    ''' and it returns True when the user presses OK without choosing the full install.
    ''' </summary>
    Private Function CheckInstallSymbolTypeV2(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                                              ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean) As Boolean
        Dim oInstBox As New frmDownloadInstallDataV2
        Dim bInstallStocksIndexesFull As Boolean
        Dim bInstallOptionsFullV2 As Boolean
        Dim bInstallMutualFundsFull As Boolean
        Dim nDontAskAgainV1, nDontAskAgainV3 As Boolean
        Dim lResponse As DialogResult
        Try

            If OSUtility.modAppUtils.FileExists(OSUtility.modAppUtils.AppPath & "\Path.txt") Then
                SetFLSymbolsOnly()
                Return False
            End If

            If nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2 And LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", False) Then Return False
            If nSymbolType = enuSymbolType.enuSymbolTypeFuture And LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstallFutures", False) Then Return False
            If LoadStringBooleanFromIni(gsDalrizaINI, "OmniData", "DontAskToInstall", False) Then Return False

            ' When goIni is Nothing this check is skipped entirely, including the global flag.
            If goGlobals.goIni IsNot Nothing Then
                If goGlobals.goIni.LoadData("OmniData", "DownloadFLSymbolsOnly", False) _
                        OrElse goGlobals.OmniDataBatchDownloadFLSymbolsOnly Then
                    Return False
                End If
            End If

            goOTProcessCallback.ShowSplash(False)
            goOTProcessCallback.DownloadWEBIniFile(False)

            If nSymbolType = enuSymbolType.enuSymbolTypeNotSet Then
                Dim nStocks As Long
                Dim nStocksFull As Long
                Dim nMutualFunds As Long
                Dim nMutualFundsFull As Long
                Dim nOptionsFull As Long

                goMouse.Busy()
                Try
                    nStocks = GetFileSize(GetInstallURL(True, False, False))
                    nStocksFull = GetFileSize(GetInstallURL(True, True, False))
                    nOptionsFull = GetFileSize(GetInstallURL(False, False, True))
                Finally
                    goMouse.Done()
                End Try

                oInstBox.Initialize(bUsingOmniDataFeed, bOutdated, nStocks, nMutualFunds, nMutualFundsFull, nStocksFull, nOptionsFull)
                lResponse = oInstBox.ShowDialog()
                SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", oInstBox.chkDontAskAgain.Checked)
                SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", oInstBox.chkDontAskAgain.Checked)

                If lResponse <> DialogResult.OK Then
                    Return False
                Else
                    ' optDownloadDataFL can be chosen together with the full option. Because
                    ' nSymbolType is NotSet here, SetForPartialBatchDownload marks both the Stock
                    ' and the Fund databases.
                    Dim bYesInstallFullStocksIndexMFOpts As Boolean = oInstBox.optYesFull.Checked

                    If oInstBox.optDownloadDataFL.Checked Then
                        If goGlobals.goIni IsNot Nothing Then
                            goGlobals.goIni.SaveData("Options", "OmniDataBatchDownloadFLSymbolsOnly", True)
                        End If
                        goGlobals.OmniDataBatchDownloadFLSymbolsOnly = True
                        SetForPartialBatchDownload("US", nSymbolType, True)
                    End If

                    ' This is the only path that returns True: the dialog was OK'd but the full
                    ' install was not selected.
                    If bYesInstallFullStocksIndexMFOpts Then
                        bInstallStocksIndexesFull = oInstBox.chkStocksIndexesFull.Checked
                        bInstallMutualFundsFull = oInstBox.chkMutualFundsFull.Checked
                        bInstallOptionsFullV2 = oInstBox.chkOptionsFull.Checked
                    Else
                        Return True
                    End If
                End If

            Else
                ' As in V1, the optionable V2 answer is stored under the options key and every
                ' other type under the general key.
                If nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2 Then

                    lResponse = frmNSMessageBox.Show(String.Format(TL("Options2 Modeling Data is {0}.") & vbNewLine & _
                        TL("Would you like to download and install it now?"), _
                        TIIf(bOutdated, TL("outdated"), TL("not installed"))), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("Options Modeling Data not Installed"), nDontAskAgainV3)
                    SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstallOptionsV2", nDontAskAgainV3)
                Else
                    lResponse = frmNSMessageBox.Show(String.Format(TL("OmniData history for {0} is {1}.") & vbNewLine & _
                        TL("Would you like to download and install it now?"), _
                        SymbolTypeToList(nSymbolType), TIIf(bOutdated, TL("outdated"), TL("not installed"))), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, TL("OmniData not Installed"), nDontAskAgainV1)
                    SaveStringBooleanToIni(gsDalrizaINI, "OmniData", "DontAskToInstall", nDontAskAgainV1)
                End If

                If lResponse <> DialogResult.Yes Then
                    Return False
                End If

                Dim bFullHistoryInstalled As Boolean = IsFullHistoryInstalled(sCountry, nSymbolType)
                ' Stock sets the stocks flag, Fund sets only the funds flag, and
                ' OptionableEquityV2 sets only the options flag, which is installed by the second
                ' InstallHistory call.
                bInstallStocksIndexesFull = nSymbolType = enuSymbolType.enuSymbolTypeStock
                bInstallMutualFundsFull = nSymbolType = enuSymbolType.enuSymbolTypeFund
                bInstallOptionsFullV2 = nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2
            End If

            InstallHistory(sCountry, nSymbolType, bOutdated, bInstallStocksIndexesFull, bInstallMutualFundsFull, False)
            If bInstallOptionsFullV2 Then
                InstallHistory(sCountry, nSymbolType, bOutdated, False, False, bInstallOptionsFullV2)
            End If

            Return False
        Finally
            oInstBox.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns True immediately when nothing is requested. Otherwise it downloads the package,
    ''' checks that the file is non-empty, stops the globals, runs the installer and waits for it,
    ''' records the forced date for outdated data, settles the data root path, and restarts the
    ''' globals.
    ''' </summary>
    Private Function InstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                                    ByVal bOutdated As Boolean, ByVal bStocks As Boolean, _
                                    ByVal bFunds As Boolean, ByVal bOptionableV2 As Boolean) As Boolean
        Dim sURL As String
        Dim sFullPackageFile As String
        Dim bDownloadSuccess As Boolean

        ' Example: bStocks=False, bFunds=False, bOptionableV2=False returns True without touching
        ' the network or the globals.
        If Not bStocks And Not bFunds And Not bOptionableV2 Then Return True

        sURL = GetInstallURL(bStocks, bFunds, bOptionableV2)

        'Download the update package file into the user app path where we know we have write access. In Windows Vista and higher
        '  we can't write into the Program Files folder where our executables live.
        If Not System.IO.Directory.Exists(OSUtility.modAppUtils.UserAppPath & "\Downloads\") Then IO.Directory.CreateDirectory(OSUtility.modAppUtils.UserAppPath & "\Downloads\")
        ' The file name is fixed, so each install reuses the same path; the Finally block deletes
        ' the file whatever the outcome.
        sFullPackageFile = OSUtility.modAppUtils.UserAppPath & "\Downloads\" & "OmniDataPackage.exe"
        Try
            bDownloadSuccess = DownloadFile(TIIf(nSymbolType = enuSymbolType.enuSymbolTypeOptionableEquityV2, TL("Downloading Options Modeling Data..."), TL("Downloading OmniData History...")), _
                                            sURL, sFullPackageFile)

            If Not bDownloadSuccess Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If
            ' DownloadFile only reports that no abort or cancellation happened, so this second
            ' check catches a missing or zero-length file.
            If Not System.IO.File.Exists(sFullPackageFile) OrElse FileLen(sFullPackageFile) = 0 Then
                MsgBox(TL("Failed to download the OmniData install package."), MsgBoxStyle.Exclamation, TL("OmniData Download Error"))
                Return False
            End If

            'The data calculator DLL could still be running. In order to not lock the path.txt file
            '   and avoid it we need to shut down data calculator
            TerminateGlobals()
            ' WaitForExit blocks the calling thread until the installer finishes, so
            ' InitializeGlobals below never runs while the installer is still writing data.
            Dim oProcess As Process = Process.Start(sFullPackageFile, "/runfromOT /ByPassAnyProcessRunning")
            oProcess.WaitForExit()

            ' bFullInstall is always passed as True, so the entries copied into gsDalrizaINI end
            ' in "FullForce".
            If bOutdated Then
                SetHistoryForcedDate(sCountry, bStocks, bFunds, bOptionableV2, True)
            End If

            ' The Path value in the INI wins over msDataPath. If that value is empty, the current
            ' msDataPath is written to the INI instead, so both agree afterwards.
            gsRootPath = LoadStringFromIni(gsDalrizaINI, "OmniData", "Path", String.Empty)
            If gsRootPath = "" Then
                gsRootPath = msDataPath
                SaveStringToIni(gsDalrizaINI, "OmniData", "Path", gsRootPath)
            Else
                msDataPath = gsRootPath
            End If

            'Need to restart data calculator after installing the historical database
            If msDataPath.Chars(msDataPath.Length - 1) <> "\"c Then msDataPath = msDataPath & "\"
            ' msDataPath was given a trailing backslash on the line above, just before the globals
            ' are restarted.
            InitializeGlobals(True, mbMaintenance, True)

            Return True
        Finally
            ' This runs on the early-failure returns too, so a partial download is removed as
            ' well. A failed delete is only logged, so it cannot replace the function's result
            ' with an exception.
            If System.IO.File.Exists(sFullPackageFile) Then
                Try
                    System.IO.File.Delete(sFullPackageFile)
                Catch ex As Exception
                    Log("Failed to delete the OmniData package file {0}: {1}", sFullPackageFile, ex.Message)
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads a package URL from MSWeb.INI. Precedence is stocks plus funds, then stocks, then
    ''' optionables V2. Funds alone, or no flag at all, returns "". Example: (True, True, False)
    ''' reads StocksFundsFull, and (False, False, True) reads OptionablesV2Full. A missing key also
    ''' yields "".
    ''' </summary>
    Private Function GetInstallURL(ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean) As String
        Dim sINIFile As String
        Dim sField As String
        Dim sURL As String

        sINIFile = OSUtility.modAppUtils.UserAppPath & "\Database\MSWeb.INI"
        If bStocks And bFunds Then : sField = "StocksFundsFull"
        ElseIf bStocks Then : sField = "StocksFull"
        ElseIf bOptionablesV2 Then : sField = "OptionablesV2Full"
        Else : Return ""
        End If
        sURL = LoadStringFromIni(sINIFile, "OmniData", sField, "")

        Return sURL
    End Function

    ''' <summary>
    ''' Calls the per-type overload once for each flag that is set; a single call can record up to
    ''' three entries.
    ''' </summary>
    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal bStocks As Boolean, ByVal bFunds As Boolean, ByVal bOptionablesV2 As Boolean, ByVal bFullInstall As Boolean)
        If bStocks Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolTypeStock, bFullInstall)
        If bFunds Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolTypeFund, bFullInstall)
        If bOptionablesV2 Then SetHistoryForcedDate(sCountry, enuSymbolType.enuSymbolTypeOptionableEquityV2, bFullInstall)

    End Sub

    ''' <summary>
    ''' Copies one force date from MSWeb.INI to gsDalrizaINI. The entry name is built from
    ''' SymbolTypeToListEx, then "Full" or "Small", then "Force". If the web INI lacks the key,
    ''' "1/1/1970" is stored.
    ''' </summary>
    Private Sub SetHistoryForcedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullInstall As Boolean)
        Dim sEntry As String
        Dim sWebINIFile As String
        Dim sForceDate As String

        sEntry = SymbolTypeToListEx(nSymbolType) & TIIf(bFullInstall, "Full", "Small") & "Force"

        'Pull the force date from the web ini
        sWebINIFile = OSUtility.modAppUtils.UserAppPath & "\Database\MSWeb.INI"
        sForceDate = LoadStringFromIni(sWebINIFile, "OmniData", sEntry, "1/1/1970")

        SaveStringToIni(gsDalrizaINI, "OmniData", sEntry, sForceDate)
    End Sub

    ''' <summary>
    ''' Returns False when the data is not installed. Otherwise it refreshes the web INI and returns
    ''' True only when its force date is later than the local one under the same key. Example: local
    ''' key missing (1/1/1970) and web key set later gives True. After InstallHistory copies the web
    ''' value with bOutdated, the two dates are equal, so this returns False until the web value
    ''' changes.
    ''' </summary>
    Private Function ForceInstallHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFullHistory As Boolean) As Boolean
        Dim sINIFile As String
        Dim sSymbolType As String
        Dim sForceEntry As String
        Dim dForceDate As Date
        Dim dWebINIForceDate As Date
        Dim oNSLSData As INSLoadSave
        Dim bDataFound As Boolean

        sINIFile = OSUtility.modAppUtils.UserAppPath & "\Database\MSWeb.INI"

        sSymbolType = SymbolTypeToListEx(nSymbolType)

        oNSLSData = New CLSNSData
        bDataFound = oNSLSData.IsInstalled(nSymbolType, False)
        If Not bDataFound Then Return False

        goOTProcessCallback.DownloadWEBIniFile(False)

        sForceEntry = sSymbolType & TIIf(bFullHistory, "Full", "Small") & "Force"

        ' Both reads fall back to the same 1/1/1970 default, so a key missing in both INIs
        ' compares equal and gives False.
        dForceDate = DateStringToUS(LoadStringFromIni(gsDalrizaINI, "OmniData", sForceEntry, _
                                    DateFormatToUS(#1/1/1970#)))

        dWebINIForceDate = DateStringToUS(LoadStringFromIni(sINIFile, "OmniData", sForceEntry, _
                                DateFormatToUS(#1/1/1970#)))

        Return dWebINIForceDate > dForceDate
    End Function

    ''' <summary>
    ''' First requires the database files to be present on disk under gsRootPath. It then prefers
    ''' the shared goDBCD. When goDBCD is Nothing, it opens a temporary CFileDatabase, reads
    ''' IsFullHistoryDatabase, and always terminates the database in Finally.
    ''' </summary>
    Friend Shared Function IsFullHistoryInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim oLS As INSLoadSave = New CLSNSData()

        If Not CFileDatabase.IsDatabaseInstalled(gsRootPath, sCountry, nSymbolType, True) Then
            Return False
        End If

        If goDBCD IsNot Nothing Then
            Dim oSymbol As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If oSymbol Is Nothing Then
                Return False
            Else
                Return oSymbol.IsFullHistoryDatabase
            End If
        Else
            Dim fdbDB As New CFileDatabase(nSymbolType)
            Try
                fdbDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                Dim oSymbol As CClientDatabase = fdbDB.GetSymbolsDatabase(sCountry, nSymbolType)
                If oSymbol Is Nothing Then
                    Return False
                Else
                    Return oSymbol.IsFullHistoryDatabase
                End If
            Finally
                fdbDB.Terminate()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Checks only the US stock database. If a filtered native exception is logged, the function
    ''' falls through and returns the default False.
    ''' </summary>
    Public Function IsInstalled() As Boolean Implements IOmniDataBatchDownload.IsInstalled
        Dim sError As String = String.Empty

        Try
            Return IsFullHistoryInstalled("US", enuSymbolType.enuSymbolTypeStock)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup order as IsFullHistoryInstalled, but it reads the partial-download flag and
    ''' skips the on-disk check. It returns the default False after a logged exception.
    ''' </summary>
    Public Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOmniDataBatchDownload.IsSetForPartialBatchDownload
        Dim sError As String = String.Empty

        Try
            Dim oLS As INSLoadSave = New CLSNSData()

            If goDBCD IsNot Nothing Then
                Dim oSymbol As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
                If oSymbol Is Nothing Then
                    Return False
                Else
                    Return oSymbol.IsSetForPartialBatchDownload
                End If
            Else
                Dim fdbDB As New CFileDatabase(nSymbolType)
                Try
                    fdbDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                    Dim oSymbol As CClientDatabase = fdbDB.GetSymbolsDatabase(sCountry, nSymbolType)
                    If oSymbol Is Nothing Then
                        Return False
                    Else
                        Return oSymbol.IsSetForPartialBatchDownload
                    End If
                Finally
                    fdbDB.Terminate()
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets the partial-download flag for one type, or for both Stock and Fund when the type is
    ''' NotSet. A database that cannot be found is skipped. Nothing is changed when the flag already
    ''' has the requested value.
    ''' </summary>
    Public Sub SetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bSet As Boolean)
        Dim sError As String = String.Empty
        Dim fdbDB As CFileDatabase = Nothing

        Try

            Dim sSymbolsDB As String
            Dim nTypeArray(0) As enuSymbolType
            Dim i As Integer
            Dim oSymbol As CClientDatabase

            Try
                ' nTypeArray starts with one slot, and ReDim grows it to two only for NotSet, so
                ' the loop below runs once or twice.
                If nSymbolType = enuSymbolType.enuSymbolTypeNotSet Then : ReDim nTypeArray(1) : nTypeArray(0) = enuSymbolType.enuSymbolTypeStock : nTypeArray(1) = enuSymbolType.enuSymbolTypeFund
                Else : nTypeArray(0) = nSymbolType
                End If

                For i = 0 To nTypeArray.Length - 1
                    'goDBCD should be the one stop place that has all the data. if this is not null, we have a chance to recreate data in 
                    ' original database file. no need to open file database. if goDBCD comeback nothing, there is a good chance we have
                    ' no symbols so no need to continue
                    If goDBCD IsNot Nothing Then
                        oSymbol = goDBCD.GetSymbolsDatabase(sCountry, nTypeArray(i))
                    Else
                        ' The file database from the previous iteration is terminated before the
                        ' next one is opened; the last one is terminated in Finally.
                        If fdbDB IsNot Nothing Then fdbDB.Terminate()
                        fdbDB = New CFileDatabase(nTypeArray(i))
                        fdbDB.Initialize(gsRootPath, sCountry, True, False, False, False, False)
                        oSymbol = fdbDB.GetSymbolsDatabase(sCountry, nTypeArray(i))
                    End If

                    If oSymbol Is Nothing Then Continue For
                    If oSymbol.IsSetForPartialBatchDownload <> bSet Then
                        oSymbol.IsSetForPartialBatchDownload = bSet
                        ' The current file is copied to the original-database name only if that
                        ' file does not exist yet, so an earlier copy is never overwritten by
                        ' later toggles.
                        sSymbolsDB = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, sCountry, nTypeArray(i), CFileDatabase.enuDatabaseType.enuOriginal)
                        If Not IO.File.Exists(sSymbolsDB) Then IO.File.Copy(oSymbol.DBPath, sSymbolsDB)

                        ' Without a trade period manager, calendar dates are used: today and
                        ' yesterday, so on a Monday LastCompleteDate becomes Sunday. With the
                        ' manager, the daily trade period supplies the current and previous trade
                        ' dates.
                        If goTradePeriodMgr Is Nothing Then
                            oSymbol.LastUpdatedDate = Now.Date
                            oSymbol.LastCompleteDate = Now.Date.AddDays(-1)
                        Else
                            oSymbol.LastUpdatedDate = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodDaily, 1).MakeTradeDate(DateTime.Now)
                            oSymbol.LastCompleteDate = goTradePeriodMgr.DefaultTP(enuPeriodicity.enuPeriodDaily, 1).PrevTradeDate(DateTime.Now)
                        End If
                        oSymbol.LastHistDate = oSymbol.LastCompleteDate
                        oSymbol.LastHistUpdateDate = Now
                        oSymbol.JustSetForPartialDownload = True
                    End If
                Next

            Finally
                If fdbDB IsNot Nothing Then
                    fdbDB.Terminate()
                End If
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

#Region "id=File Download"
    ''This region provides stand-alone download file function.

#Region "Methods"

    Partial Private Class CDownloadStatus
        ''' <summary>
        ''' CDownloadStatus is passed as the WebClient user state, so both callbacks receive this
        ''' same instance. The callbacks write it and the polling loop in DownloadFile reads it.
        ''' </summary>
        Public Complete As Boolean
        Public Canceled As Boolean
        Public BytesReceived As Long
        Public TotalBytesToReceive As Long
        Public ProgressPercentage As Integer
    End Class

    ''' <summary>Download a file on a separate thread while displying a progress form.</summary>
    Private Function DownloadFile(ByVal sTitle As String, ByVal sURL As String, ByVal sLocalFile As String) As Boolean
        ' oClient stays Nothing when FileDownloadAsync throws, which the Finally block checks
        ' before cancelling.
        Dim oInet As New OSUtility.CInet(30000, False)
        Dim oStatus As New CDownloadStatus
        Dim frmStatus As New frmBatchDownload
        Dim oClient As WebClient = Nothing

        ' mbUserAbort is shared with the abort callback handed to the form and with the loop
        ' condition below, so it must be cleared before the form is shown.
        mbUserAbort = False

        ' The form is shown modeless, so this thread keeps running the polling loop while the form
        ' is displayed.
        SetParent(frmStatus.Handle, gnAppWindow)
        frmStatus.Initialize(sTitle, AddressOf AbortDownloadDalriza)
        CenterWindow(frmStatus.Handle, gnAppWindow, True)
        frmStatus.ProgressFileEnabled = False
        frmStatus.Show()

        Try
            oClient = oInet.FileDownloadAsync(sURL, sLocalFile, oStatus, AddressOf DownloadProgress, AddressOf DownloadComplete)

            ' The loop ends when the completion callback fires, when a cancellation is recorded,
            ' or when the user aborts. Sleep plus DoEvents keep the form and its abort button
            ' responsive. Example: 1536000 of 3072000 bytes displays "Downloading 1500 of 3000
            ' KBytes...", because \ is integer division.
            While Not (oStatus.Complete Or oStatus.Canceled Or mbUserAbort)
                frmStatus.SetStatusMessage(String.Format("Downloading {0} of {1} KBytes...", oStatus.BytesReceived \ 1024, oStatus.TotalBytesToReceive \ 1024))
                frmStatus.SetProgressOverall(oStatus.ProgressPercentage)
                System.Threading.Thread.Sleep(1)
                System.Windows.Forms.Application.DoEvents()
            End While
        Finally
            ' CancelAsync is needed when the loop was left by a user abort while the transfer was
            ' still running.
            frmStatus.Dispose()
            'We need to cancel any downloading asynchronously which is still running. Just about a few downloading requests which
            '   have been canceled by user.
            If oClient IsNot Nothing Then
                oClient.CancelAsync()
                oClient.Dispose()
            End If
            oInet.Dispose()
        End Try

        ' The result is True only when the user did not abort and the completion callback reported
        ' no cancellation or error; file contents are checked by the caller.
        DownloadFile = Not (mbUserAbort Or oStatus.Canceled)

    End Function

    ''' <summary>
    ''' Copies the WebClient progress figures into the CDownloadStatus instance carried in
    ''' UserState. Exceptions that pass the filter are logged, not rethrown.
    ''' </summary>
    Private Sub DownloadProgress(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Dim sError As String = String.Empty

        Try

            Dim oStatus As CDownloadStatus = e.UserState

            oStatus.BytesReceived = e.BytesReceived
            oStatus.TotalBytesToReceive = e.TotalBytesToReceive
            oStatus.ProgressPercentage = e.ProgressPercentage

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sets Complete in every case. A transfer error is folded into Canceled, so DownloadFile
    ''' reports failure for errors as well as for cancellations.
    ''' </summary>
    Private Sub DownloadComplete(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim sError As String = String.Empty

        Try

            Dim oStatus As CDownloadStatus = e.UserState

            oStatus.Complete = True
            oStatus.Canceled = e.Cancelled OrElse e.Error IsNot Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
        End Try

    End Sub

#End Region

#End Region

End Class
