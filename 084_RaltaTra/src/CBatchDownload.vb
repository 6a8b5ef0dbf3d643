' Implements a COM-visible component that updates local symbol, quote, subscription and
' fundamentals databases from a server and checks that each symbol type's database is installed. A
' caller first runs Initialize to store the data path and credentials and mark the component
' ready, because DownloadSymbol throws until that has happened. CheckDataInstallStatus and
' InitializeSymbolType work per symbol type: they offer installation or a partial download, may
' compact quote history, and then build the cache. DownloadBatch gathers per-type dates and
' subscriptions for the installed types and hands them to an overload that does the transfer, with
' mbInDataUpdated stopping a second batch from starting while one runs. Most entry points send
' exceptions that pass the native-exception filter to LogError rather than to the caller.
Option Strict Off
Option Explicit On

Imports System.Net.Sockets
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSEditor
Imports System.Threading

<ComClass("375C1F45-D0F6-44EE-B9F0-641B1F232395", "9D226A06-9D25-4942-97F2-092357CBFF98", "B92C8553-F1DD-4FCC-A87E-9334FB848A12")>
Partial Public Class CBatchDownload
    Implements EldeLin.IOmniDataBatchDownload


    ' This class contains properties and methods that automatically download and
    ' update the NS database files from the server and install the OmniData updates.
    '
    ' You can call:
    '       DownloadBatch: wrapper for the DownloadBatch2 function that downloads the
    '           main, subscriptions and fundamentals data, and FindLeaders if necessary.

    '--------------------------------------------------------------
    ' Events
    '--------------------------------------------------------------

    '-----------------------------------------------------------------------------------
    ' Reports the download status to the user interface object so it can present it
    ' to the user if running in interactive mode.
    Public Event DownloadStatus As DownloadStatusEventHandler


    '--------------------------------------------------------------
    ' Constants
    '--------------------------------------------------------------

    ' Downloads
    Private Shared MAX_NUM_QUOTE_FILES As Integer = 35
    ''' <summary>
    ''' Added to MAX_NUM_QUOTE_FILES in MustCompactHistory, so with 35 and 15 compaction is offered
    ''' once 50 or more quote files exist.
    ''' </summary>
    Private Shared NUM_QUOTE_FILES_MARGIN As Integer = 15
    ''' <summary>
    ''' Copied into mbForceUpdate at the start of every DownloadBatch call.
    ''' </summary>
    Private Shared FORCE_COMPACT_HISTORY As Boolean = False
    ''' <summary>
    ''' Set by Initialize and always ending in a backslash after a successful call.
    ''' </summary>
    Public msDataPath As String
    Public msUser As String
    ''' <summary>
    ''' Together with msUser, handed to the DownloadBatch overload that does the transfer.
    ''' </summary>
    Public msPassword As String
    ''' <summary>
    ''' DownloadBatch resets this to False, while Initialize passes its bMaintenance argument to
    ''' InitializeGlobals instead of storing it here.
    ''' </summary>
    Public mbMaintenance As Boolean
    ''' <summary>
    ''' Raised at the start of DownloadBatch and cleared in its Finally block, so a second call made
    ''' while one is running is refused and logged; read through InDataUpdate.
    ''' </summary>
    Private mbInDataUpdated As Boolean

    '--------------------------------------------------------------
    ' Member variables
    '--------------------------------------------------------------

    ' Download
    Private mbPDownloadMode As Boolean
    Private mbALeadersUpdate As Boolean
    Private mbForceUpdate As Boolean
    ''' <summary>
    ''' Set to True by every DownloadBatch call before the download starts.
    ''' </summary>
    Private mbGuessUpdate As Boolean

    ' Misc
    Private mbFirstTime As Boolean
    ''' <summary>
    ''' Set only after Initialize finishes without an exception; DownloadSymbol throws and Terminate
    ''' returns early while it is False.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbExternalControl As Boolean
    ''' <summary>
    ''' Written by CheckDataInstallStatus and SetOmniDataCurrentFeedFlag, read by
    ''' IsOmniDataCurrentFeed and passed on by InitializeSymbolType.
    ''' </summary>
    Private mbOmniDataFeedCurrent As Boolean
    ''' <summary>
    ''' Set once CheckDataInstallStatus has shown an install prompt; nothing here resets it, so
    ''' later InitializeSymbolType calls skip the check.
    ''' </summary>
    Private mbDataNotInstalledShown As Boolean
    ' data updated
    Friend ReadOnly Property InDataUpdate() As Boolean
        Get
            InDataUpdate = mbInDataUpdated
        End Get
    End Property

    '--------------------------------------------------------------
    ' Properties
    '--------------------------------------------------------------

    Public ReadOnly Property IsOmniDataCurrentFeed() As Boolean Implements EldeLin.IOmniDataBatchDownload.IsOmniDataCurrentFeed
        'Tells the class whether we are downloading data from the OmniData server
        Get
            Dim sNativeStack As String = String.Empty
            Try
                IsOmniDataCurrentFeed = mbOmniDataFeedCurrent
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Lets other code in the assembly change the feed flag without running the install checks that
    ''' CheckDataInstallStatus performs.
    ''' </summary>
    Friend Sub SetOmniDataCurrentFeedFlag(ByVal bCurrent As Boolean)
        mbOmniDataFeedCurrent = bCurrent
    End Sub

    ''' <summary>
    ''' Polls the open-objects flag every 10 ms while pumping the Windows message queue, so the UI
    ''' keeps responding; it gives up after about 15 seconds and returns the same way whether or not
    ''' the objects finished.
    ''' </summary>
    Public Sub WaitOpenObjectsFinished() Implements EldeLin.IOmniDataBatchDownload.WaitOpenObjectsFinished
        'New 10/28/11
        Dim sNativeStack As String = String.Empty
        Try
            Dim dtStart As Date = Now
            If goDBCD Is Nothing Then
                Exit Sub
            End If

            ' goDBCD is tested again on each pass because DoEvents runs other code that may change
            ' it; the deadline compares the start time plus 15 seconds against the current clock.
            Do While goDBCD IsNot Nothing AndAlso goDBCD.OpenObjectsFinished = False AndAlso dtStart.AddSeconds(15) > Now
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
            Loop

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    Public Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean) Implements EldeLin.IOmniDataBatchDownload.Initialize
        'MUST be called before DownloadBatch in order to initialize the component.

        Dim sNativeStack As String = String.Empty
        Try
            ' Runs before the new path and credentials replace the old ones.
            Terminate()

            msDataPath = sDataPath
            ' Adds the trailing separator, so "C:\Data" becomes "C:\Data\" and one already ending
            ' in "\" is left as is; an empty path makes Chars(-1) throw, which leaves
            ' mbInitialized False.
            If msDataPath.Chars(msDataPath.Length - 1) <> "\"c Then msDataPath = msDataPath & "\"
            msUser = sUser
            msPassword = sPassWord

            InitializeGlobals(True, bMaintenance, False)

            ' Reached only if every earlier step succeeded, so a failed Initialize keeps the
            ' component marked uninitialized.
            mbInitialized = True
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub 'Initialize

    ''' <summary>
    ''' Prepares one symbol type for use: it checks the install once, returns if the database is
    ''' missing, may compact the quote history, and then builds the cache.
    ''' </summary>
    Public Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean) Implements EldeLin.IOmniDataBatchDownload.InitializeSymbolType
        Dim sNativeStack As String = String.Empty
        Try
            ' One-element arrays because UpdateHistory takes parallel arrays plus a count, here 1.
            Dim anSymbolTypes(0) As enuSymbolType
            Dim abHistoryUpdated(0) As Boolean
            Dim abScannable(0) As Boolean

            If goDBCD Is Nothing Then Exit Sub

            If mbDataNotInstalledShown = False Then
                'Error checks and will show messages if necessary
                CheckDataInstallStatus("US", nSymbolType, mbOmniDataFeedCurrent)
            End If

            ' Checked after CheckDataInstallStatus because that call may have installed the
            ' database.
            If Not goDBCD.IsDatabaseInstalled("US", nSymbolType, True) Then Exit Sub

            If MustCompactHistory("US", nSymbolType, NUM_QUOTE_FILES_MARGIN) Then
                Dim eRet As MsgBoxResult
                ' Automatic runs take the Yes answer without showing the dialog.
                If bAutomatic Then
                    eRet = MsgBoxResult.Yes
                Else
                    eRet = MsgBox(
                        TL("OmniData must perform some periodic data maintenance tasks." & vbCrLf _
                           & "Selecting Yes may take a significant amount of time to process " _
                           & "if you haven’t updated your data in several months." & vbCrLf _
                           & "If you select No you can update your data later at a time of " _
                           & "your convenience." & vbCrLf _
                           & "Do you want to run these data maintenance tasks now?"),
                            MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("OmniData Maintenance"))
                End If

                If eRet = MsgBoxResult.Yes Then
                    Dim eStatus As enuLanraFentatus
                    ' The type counts as scannable only when its status is enuOK, while its
                    ' history is always marked as updated.
                    eStatus = CLanraFen.GetLanraFentatus(goDBCD.GetSymbolsDatabase("US", nSymbolType))
                    abHistoryUpdated(0) = True
                    abScannable(0) = (eStatus = enuLanraFentatus.enuOK)
                    anSymbolTypes(0) = nSymbolType
                    UpdateHistory(anSymbolTypes, abHistoryUpdated, abScannable, True, 1, False, False, False)
                End If
            End If

            ' Runs whether or not compaction took place, including when the user answered No.
            InitializeCache(nSymbolType)


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub



    ''' <summary>
    ''' Works out whether the requested symbol types have a usable database, counting a type that
    ''' allows partial batch download as usable in some modes, and prompts installation of the
    ''' requested type or the V2 options type when needed.
    ''' </summary>
    Public Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean) Implements EldeLin.IOmniDataBatchDownload.CheckDataInstallStatus
        'Checks if the main symbol database or watchlist is not installed. If the databse is not installed
        'and the user has internet access, will try to install OmniData CD updates. If the database is not installed and the user does not have full time internet
        'access, then we will show an error
        'This function includes the error checks and messages

        'MUST be called before DownloadBatch in order to initialize the component when 'NOT' using the OmniData CD.
        'There is some security problem in ShowRecipeLimitWarning when bUsingOmniDataFeed is 'not' set.

        Dim sNativeStack As String = String.Empty
        Dim anSymbolTypes() As enuSymbolType
        Dim bInstalled As Boolean
        Try

            Dim oNSLoadSave As INSLoadSave = New CLSNSData
            Dim bIsInstalled As Boolean
            Dim i, nNumSymbolTypes As Integer

            ' Stored before any early exit, so the feed flag is updated even when the country
            ' check below ends the call.
            mbOmniDataFeedCurrent = bUsingOmniDataFeed

            ' Only the US symbol database is handled; a missing key defaults to "US" and proceeds.
            If goGlobals.goIni.LoadData("Options", "CountrySymbolsDB", "US") <> "US" Then Exit Sub

            'This 'if' statement is a patch for 'AllowPartialBatchDownload' function which cause lot of security problems.
            If AllowPartialBatchDownload(nSymbolType) = False Then
                ' When the type does not allow partial download, the call ends without prompting
                ' only if all three "don't ask" settings are True; any one False lets the checks
                ' continue.
                If CIni.LoadStringBooleanFromIni(gsDalrizaINI,
                                                 "OmniData", "DontAskToInstall", False) _
                    AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI,
                                                          "OmniData", "DontAskToInstallOptionsV2", False) _
                    AndAlso CIni.LoadStringBooleanFromIni(gsDalrizaINI,
                                                          "OmniData", "DontAskToInstallFutures", False) _
                    Then Exit Sub
            End If

            ' A type of -1 stands for both stocks and futures; for example, -1 gives two entries,
            ' stock and future, before AdjustSymbolTypes.
            If nSymbolType = CType(-1, enuSymbolType) Then
                nNumSymbolTypes = 2
                ReDim anSymbolTypes(1)
                anSymbolTypes(0) = enuSymbolType.enuSymbolTypeStock
                anSymbolTypes(1) = enuSymbolType.enuSymbolTypeFuture
            Else
                nNumSymbolTypes = 1
                ReDim anSymbolTypes(0)
                anSymbolTypes(0) = nSymbolType
            End If
            AdjustSymbolTypes(anSymbolTypes, nNumSymbolTypes)
            ' Bounded by the array length, so whatever AdjustSymbolTypes leaves in the array is
            ' what gets checked.
            For i = 0 To anSymbolTypes.Length - 1
                bIsInstalled = oNSLoadSave.IsInstalled(anSymbolTypes(i), False)

                If bIsInstalled Then 'One of the symbol types is installed
                    bInstalled = True
                    ' With the combined -1 request, one installed type is enough and the loop
                    ' stops without running the history checks for the rest.
                    If nSymbolType = CType(-1, enuSymbolType) Then
                        Exit For
                    End If
                    If AllowPartialBatchDownload(anSymbolTypes(i)) = False Then
                        If ForceInstallHistory(sCountry, anSymbolTypes(i), IsFullHistoryInstalled(sCountry, nSymbolType)) Then
                            Call CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, True)
                        End If
                    End If
                Else    'Database not installed
                    If AllowPartialBatchDownload(anSymbolTypes(i)) Then
                        ' A missing database counts as installed and is marked for partial
                        ' download only when not on the feed or when only FL symbols are
                        ' downloaded.
                        If bUsingOmniDataFeed = False OrElse goGlobals.OmniDataBatchDownloadFLSymbolsOnly Then
                            'Futures and JDEV don't allow partial batch download in CD mode because they need their history installed to ba able to read from their ADF file
                            'so we won't force the installation of the symbol type even if the DB doesn't exist
                            bInstalled = True
                            SetForPartialBatchDownload(sCountry, anSymbolTypes(i), True)
                        End If
                    End If
                End If
            Next i

            ' With nothing counted as installed, installation of the requested type is prompted;
            ' otherwise a missing V2 options database is prompted only for users authorized for
            ' that module.
            If Not bInstalled Then
                CheckInstallSymbolType(sCountry, nSymbolType, bUsingOmniDataFeed, False)
                mbDataNotInstalledShown = True
            ElseIf goSecurity.AuthorizedOptionsModule2 AndAlso oNSLoadSave.IsInstalled(enuSymbolType.enuSymbolTypeOptionableEquityV2, False) = False Then
                CheckInstallSymbolType(sCountry, enuSymbolType.enuSymbolTypeOptionableEquityV2, bUsingOmniDataFeed, False)
                mbDataNotInstalledShown = True
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub 'CheckDataInstallStatus

    Public Sub Refresh(ByVal nSymbolType As enuSymbolType) Implements EldeLin.IOmniDataBatchDownload.Refresh
        Dim sNativeStack As String = String.Empty
        Try

            ' Passes True as the second argument each time.
            RefreshCache(nSymbolType, True)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub 'Refresh

    Public Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                                       ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean Implements EldeLin.IOmniDataBatchDownload.IsOptionableSymbol

        Dim sNativeStack As String = String.Empty
        Try


            IsOptionableSymbol = False

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '-------------------------------------------------------------------------------------------
    ' Returns TRUE if any of the quote database files need to be compacted
    '-------------------------------------------------------------------------------------------
    Private Function MustCompactHistory(ByVal sCountry As String, ByVal nSymbolTypes As enuSymbolType, ByVal nMargin As Integer) As Boolean
        ' Counts the quote files listed from the earliest date passed in and compares the count
        ' with the limit plus nMargin: with a margin of 15, 49 files gives False and 50 gives
        ' True.
        Dim aFileInfo() As TypeFileInfo
        Dim nNumFiles As Integer
        goDBUpdates.GetFileInfo(enuFileType.enuQuote, "US", nSymbolTypes,
           New Date(1970, 1, 1), False, aFileInfo, nNumFiles)
        MustCompactHistory = nNumFiles >= MAX_NUM_QUOTE_FILES + nMargin
    End Function 'MustCompactHistory

    Public Sub Terminate() Implements EldeLin.IOmniDataBatchDownload.Terminate
        Dim sNativeStack As String = String.Empty
        Try
            If Not mbInitialized Then Exit Sub


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub 'Terminate


    ''' <summary>
    ''' Loads the proxy settings from the proxy section of the given ini file, opens them for
    ''' editing against the same file, and then disposes the ini object.
    ''' </summary>
    Public Sub EditSettings(ByVal sIniPath As String) Implements EldeLin.IOmniDataBatchDownload.EditSettings
        Dim sNativeStack As String = String.Empty

        Try
            Dim eoCProxySettings As New CProxySettings
            Dim oIni As New CIni(sIniPath, "Ini")
            eoCProxySettings.Load(oIni, INISECTIONPROXY)
            eoCProxySettings.EditSettings(oIni, INISECTIONPROXY)

            oIni.Dispose()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Requires Initialize; downloads one symbol after converting it to the vendor form and, for
    ''' users entitled to options, also updates its optionable data.
    ''' </summary>
    Public Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements EldeLin.IOmniDataBatchDownload.DownloadSymbol
        ' 11/23/2008* THIS FUNCTION DOWNLOADS HISTORY AND VOLUME FUNDAMENTALS (NOT RECOMMENDED)

        ' IMPORTANT!*
        ' IMPORTANT!*
        ' IMPORTANT!*
        ' The return from this function is returned as the process call result from the MAIN process
        ' (not the IF asynchronous updater process) indicating completion of the udpate.  THIS CAN
        ' CAUSE THE PROCESS TO BE PARTIALLY COMPLETED.  The return code from the process needs to be
        ' revised to indicate whether it was completed.
        ' IMPORTANT!*
        ' IMPORTANT!*
        ' IMPORTANT!*

        ' Initialize
        DownloadSymbol = False

        Dim sNativeStack As String = String.Empty
        Try

            ' Cleared at the start so an abort from an earlier run does not stop this one.
            mbUserAbort = False
            If Not mbInitialized Then
                Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
            End If
            'Downloads missing symbols and the missing history from the IQFeed server
            'This function will update the futures online history
            'Note: This function doesn't update the fields (Volumes, Min7, etc...)

            'If user downlaod 'FL' only there is no need to check the install symbol type
            If Not goGlobals.DownloadFLSymbolsOnly Then
                ' Unless only FL symbols are downloaded, a symbol of a type whose database is
                ' missing, other than MG symbols and groups, returns False unless that type is set
                ' for partial batch download.
                If Not IsMGSymbol(sSymbol) AndAlso nSymbolType <> enuSymbolType.enuSymbolTypeGroup AndAlso Not goDBCD.IsDatabaseInstalled("US", nSymbolType, True) Then

                    If Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry,
                                                                       nSymbolType) Then
                        Return False
                    End If

                End If
            End If

            'Convert from the feed symbol to the vendor symbol
            sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)

            Dim ts As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Dim result As Boolean = DownloadSymbolInternal(ts)
            If (goGlobals.EntitledForOptions) Then
                ' The options update runs after the history download whatever that returned, and
                ' Or makes the result True if either one succeeded.
                result = result Or goOptionsTelvoDexager.UpdateOptionable(ts.sSymbol, ts.sCountry, ts.sExchange, ts.nType, True, True, False)
            End If
            ' Stays False when an exception is caught, because the return value was set to False
            ' on entry.
            DownloadSymbol = result

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function 'DownloadSymbol

    ''' <summary>
    ''' Builds parallel per-type arrays of dates and subscriptions for the installed symbol types
    ''' and passes them to the window-handle overload; it also sizes the two ByRef result arrays to
    ''' the type count and sets every entry to False first.
    ''' </summary>
    Public Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType,
                                  ByVal nNumSymbolTypes As Integer,
                                  ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String,
                                  ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean,
                                  ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean Implements EldeLin.IOmniDataBatchDownload.DownloadBatch

        ' Refused while another batch is running; the flags are not touched here because this call
        ' never set them.
        If mbInDataUpdated Then
            Log("There is already an OmniData update in progress.")
            Return False
        ElseIf String.Compare(GlobalCountry(), "US", True) <> 0 Then
            ' Sized even on refusal, so the caller always gets arrays matching nNumSymbolTypes.
            ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
            ReDim abFieldsListUpdated(nNumSymbolTypes - 1)
            Log("DownloadBatch2: Batch update disabled, non-US data.")
            Return False
        End If

        Dim i, nNumSymbolTypesValid As Integer

        ' These flags are set before the Try block, and its Finally clears mbInDataUpdated and
        ' mbUserAbort on every path after this point.
        mbInDataUpdated = True
        mbGuessUpdate = True
        mbForceUpdate = FORCE_COMPACT_HISTORY
        mbMaintenance = False

        mbUserAbort = False

        Try

            ' Runs before the arrays are sized because it may change the type list and its count.
            AdjustSymbolTypes(anSymbolType, nNumSymbolTypes)
            Dim adtCompleteDates(nNumSymbolTypes - 1) As Date
            Dim adtLastUpdatedDates(nNumSymbolTypes - 1) As Date
            Dim adtFundamentalsDates(nNumSymbolTypes - 1) As Date
            Dim adtFundamentalsLastUpdated(nNumSymbolTypes - 1) As Date
            Dim adtFundamentalsHistoryLastUpdated(nNumSymbolTypes - 1) As Date
            Dim aoSubscriptions(nNumSymbolTypes - 1) As CSubscriptionCollection
            Dim aeSymbolTypes(nNumSymbolTypes - 1) As enuSymbolType
            ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
            ReDim abFieldsListUpdated(nNumSymbolTypes - 1)

            For i = 0 To nNumSymbolTypes - 1
                abSymbolsDBUpdated(i) = False
                abFieldsListUpdated(i) = False
                ' An uninstalled type keeps its slot with -1 as the type, so every array stays
                ' aligned by index with the caller's list.
                If goDBCD.IsDatabaseInstalled("US", anSymbolType(i), False) Then
                    aeSymbolTypes(i) = anSymbolType(i)
                    ' Data runs use the last complete and last updated dates; subscription-only
                    ' runs use the subscriptions' last update for both.
                    If bData Then
                        adtCompleteDates(i) = goDBCD.LastCompleteDate("US", anSymbolType(i))
                        adtLastUpdatedDates(i) = goDBCD.LastUpdatedDate("US", anSymbolType(i))
                    Else
                        adtLastUpdatedDates(i) = goDBCD.SubscriptionsLastUpdatedDate("US", anSymbolType(i), False)
                        adtCompleteDates(i) = adtLastUpdatedDates(i)
                    End If
                    adtFundamentalsDates(i) = goDBCD.FundamentalsDate("US", anSymbolType(i))
                    adtFundamentalsLastUpdated(i) = goDBCD.FundamentalsLastUpdated("US", anSymbolType(i))
                    adtFundamentalsHistoryLastUpdated(i) = goDBCD.FundamentalsHistoryLastUpdated("US", anSymbolType(i))

                    aoSubscriptions(i) = New CSubscriptionCollection
                    ' Each type's subscriptions come from the settings of that type's symbols
                    ' database.
                    Call aoSubscriptions(i).Load(goDBCD.GetSymbolsDatabase("US", anSymbolType(i)).Settings, bData)
                    nNumSymbolTypesValid = nNumSymbolTypesValid + 1
                Else
                    aeSymbolTypes(i) = CType(-1, enuSymbolType)
                End If
            Next i

            ' This message box appears only when bSilent is False; silent runs log it instead.
            If nNumSymbolTypesValid = 0 Then
                If bSilent Then
                    Log("OmniData CD not installed or installation is corrupted.")
                Else
                    MsgBox(TL("OmniData CD not installed or installation is corrupted. Please install OmniData CD and try again."), MsgBoxStyle.Exclamation, TL("OmniData Not Installed"))
                End If
                Return False
            End If

            ' The overload receives both the total count and the count of installed types, along
            ' with the arrays where uninstalled slots hold -1.
            DownloadBatch = DownloadBatch(New IntPtr(nWndParent), msUser, msPassword, aeSymbolTypes,
                                          nNumSymbolTypes, nNumSymbolTypesValid,
                                          adtCompleteDates, adtLastUpdatedDates,
                                          adtFundamentalsDates, adtFundamentalsLastUpdated,
                                          adtFundamentalsHistoryLastUpdated, aoSubscriptions,
                                          abSymbolsDBUpdated,
                                          abFieldsListUpdated, True, bSilent,
                                          bData, bAnalyzeSymbolLists, sSubscriptionsToUpdate,
                                          bSelectedScansOnly, bMoveToLeftOfFL)

            ' A subscription-only run that ends without an exception records the user as entitled;
            ' the not-entitled handler below records the opposite.
            If Not bData Then
                CIni.SaveStringToIni(gsDalrizaINI,
                           "Subscriptions",
                           "Entitled", "True")
            End If 'Entitled,  OmniScan and AI require subscriptions


        Catch exc As CNSException
            Dim bRet As Boolean
            ' For a subscription-only run, a not-entitled error is an expected outcome: it is
            ' logged, Entitled is saved as False and the form is closed, with no error shown.
            If bData Or exc.ErrorCode <> enuNSError.enuNotEntitled Then
                LogException(exc, False)
                If moFrm IsNot Nothing Then moFrm.EnableAutoCloseTimer(True)
                ' Account, password and entitlement errors report a failed login with bRet False,
                ' while other errors report a general error with bRet taken from bSilent.
                If exc.ErrorCode = enuNSError.enuAccountViolation Or
                    exc.ErrorCode = enuNSError.enuInvalidUserPassword Or
                    exc.ErrorCode = enuNSError.enuNotEntitled Then
                    DownloadStatusNotify(enuDownloadStatus.enuLoginFailed, exc.Message)
                    bRet = False
                Else
                    DownloadStatusNotify(enuDownloadStatus.enuError, exc.Message)
                    bRet = bSilent
                End If
                CheckException(exc, bRet, False, "OmniData Error")
            Else
                Log("Updating subscriptions: Not entiled for OmniScan or any other subscription")
                CIni.SaveStringToIni(gsDalrizaINI,
                           "Subscriptions",
                           "Entitled", "False")
                If moFrm IsNot Nothing Then
                    moFrm.Terminate()
                    moFrm = Nothing
                End If

            End If
            Return False
        Catch exc As SocketException
            ' Socket failures are reported as an internet problem rather than a general error.
            LogException(exc, False)
            If moFrm IsNot Nothing Then moFrm.EnableAutoCloseTimer(True)
            DownloadStatusNotify(enuDownloadStatus.enuInternetProblem, exc.Message)
            CheckException(exc, bSilent, False, "OmniData Error")
            Return False
        Catch exc As Exception
            ' Any other exception is reported with its message inserted into the failure text.
            LogException(exc, False)
            If moFrm IsNot Nothing Then moFrm.EnableAutoCloseTimer(True)
            DownloadStatusNotify(enuDownloadStatus.enuError,
                       TL("Download failed: %1", exc.Message))
            CheckException(exc, bSilent, False, "OmniData Error")
            Return False
        Finally
            ' Clearing both flags here lets a later DownloadBatch start even after a failure.
            mbUserAbort = False
            mbInDataUpdated = False
        End Try

    End Function

End Class
