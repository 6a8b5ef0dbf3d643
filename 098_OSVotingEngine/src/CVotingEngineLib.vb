' Acts as the COM-visible entry point of the voting engine: it builds the SDK libraries for
' indicators, stops, systems, data store, neural network, genetic algorithm and base, sets up
' their error handling, and creates plottable objects from ProgIDs. The start-up order matters.
' InitError builds the libraries first. InitVotingEngine then starts a background scan that fills
' the shared modSDK collections. WaitInitVotingEngine blocks until that scan finishes, compiles
' and registers VBA scripts, and reports the first plugin flagged in the scan. The factory methods
' turn a ProgID into an assembly path through the shared path lists, pick a VBA wrapper by prefix
' or load the type from the assembly, and copy the Library from the registered prototype. Nearly
' every public member logs exceptions through a FilterNativeException-guarded catch.
Option Strict On
Option Explicit On

Imports OSUtility.CException
Imports EldeLin.modOTError

''' <summary>
''' The ComClass attribute exposes the public members to COM under these fixed class and interface
''' GUIDs, so COM clients that are already registered depend on them staying unchanged.
''' </summary>
<Microsoft.VisualBasic.ComClass("F485BFA8-AB32-41D8-9645-5991903623B0", "4E5F07C1-215A-49FA-B9B5-95F00DED5DF2")> _
Public Class CVotingEngineLib
    Implements System.IDisposable, EldeLin.IOTVBAScriptNotify, EldeLin.IVotingEngineLib


#Region "CVotingEngineLib Variables"

    ''' <summary>
    ''' These library fields are created when the object is constructed and replaced with fresh
    ''' instances by InitError, which also hooks up their error handling. Dispose sets the
    ''' indicator, stops and systems references back to Nothing.
    ''' </summary>
    Private moStopsLib As New OSStops.CStopsLib
    Private moSystemsLib As New WelmeLor.CSystemsLib
    Private moIndicatorsLib As New OSIndi.CNSIndicatorMain
    Private moDataStoreLib As New OSDataStoreAPI.CDataStoreLib
    Private msLogFileName As String
    ''' <summary>
    ''' Protected, so derived classes can also reach it. InitVotingEngine passes it the plottable
    ''' factory and the strategy-block loader through InitSDK.
    ''' </summary>
    Protected moBaseLib As New EldeLin.CBaseLib
    Private moLanguageLib As New OSLanguage.CLanguageLib
    ''' <summary>
    ''' Holds the TCP remoting channel returned by InitializeRemoteChannel, so that
    ''' TerminateRemoteChannel, which Dispose calls, can shut down the same channel.
    ''' </summary>
    Private moChannel As System.Runtime.Remoting.Channels.Tcp.TcpChannel
    ''' <summary>
    ''' Shared by all instances and created lazily in LoadPlottableStrategyBlock. It caches strategy
    ''' blocks under "ProgID;number" keys, so every plottable that yields the same key gets the same
    ''' block instance.
    ''' </summary>
    Private Shared mcolStrategyBlocks As System.Collections.Generic.SortedList(Of String, EldeLin.CStrategyBlockBase)
#End Region

#Region "Remoting Support"

    ''' <summary>
    ''' Opens the remoting channel through OSUtility.CRemoting and keeps it in moChannel.
    ''' TypeFilterLevel.Full lets remoted calls deserialize any serializable type rather than only
    ''' the low-level set.
    ''' </summary>
    Public Sub InitializeRemoteChannel()

        ' Filled by FilterNativeException while the catch filter is evaluated, and then appended
        ' to the logged stack trace.
        Dim sNativeException As String = String.Empty

        Try
            moChannel = OSUtility.CRemoting.InitializeRemoteChannel(0, False, System.Runtime.Serialization.Formatters.TypeFilterLevel.Full)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            ' This catch block runs only when FilterNativeException returns True. Otherwise the
            ' exception keeps travelling to the caller. When it does run, the exception is logged
            ' and swallowed, so a Function that ends here returns its type's default value
            ' (Nothing, False or 0). The same pattern guards almost every public member below.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Passes moChannel to OSUtility.CRemoting for shutdown and then clears the field, so a later
    ''' call only ever sees Nothing.
    ''' </summary>
    Private Sub TerminateRemoteChannel()

        OSUtility.CRemoting.TerminateRemoteChannel(moChannel)
        moChannel = Nothing

    End Sub

#End Region

#Region "Error Class Exposure"

    ''' <summary>
    ''' Initializes error logging for this engine and then, inside an inner Try, recreates every
    ''' owned library and initializes error handling in each one with the same path and log file. A
    ''' failure inside the inner block is logged with a label naming the failed step and then
    ''' rethrown, which hands it to the outer filtered catch.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

        Dim sNativeException As String = String.Empty

        ' Step counter. It is set to N just before step N starts, so when an exception arrives i
        ' names the step that failed. It reaches 17 only after every step succeeds.
        Dim i As Integer

        Try
            ' This runs before the inner Try, so the logger used by its catch (modOTError.Log) is
            ' already initialized when a labelled step fails. A failure here carries no step
            ' label.
            EldeLin.modOTError.InitError(sPath, sLogFileName)

            Try

                i = 1
                ' Runs under step 1, so a failure in SetLogFileName is reported with the same
                ' label as a failure creating the indicator library.
                modSDK.SetLogFileName(sLogFileName)

                moIndicatorsLib = New OSIndi.CNSIndicatorMain
                i = 2
                moStopsLib = New OSStops.CStopsLib
                i = 3
                moSystemsLib = New WelmeLor.CSystemsLib
                i = 4
                ' The neural-network and genetic-algorithm libraries go into module-level globals
                ' in modMain instead of fields. Within this class they are assigned only here, and
                ' AddFilterException, ErrorOccurred and ResetError call them afterwards.
                OSVotingEngine.modMain.goNeuralNetworkLib = New OSNeuralNetworkSolver.CNeuralNetworkLib
                i = 5
                OSVotingEngine.modMain.goGeneticAlgorithmLib = New OSGeneticAlgorithmSolver.CGeneticAlgorithmLib
                i = 6
                moDataStoreLib = New OSDataStoreAPI.CDataStoreLib
                i = 7
                moBaseLib = New EldeLin.CBaseLib
                i = 8

                'The log file name is saved for exception thrown by the native WIndows code
                msLogFileName = sLogFileName

                'The error handling is also initialized for each SDK library
                moDataStoreLib.InitError(sPath, sLogFileName)
                ' From here on each owned library receives the same path and log file. The order
                ' matches the Select labels below, starting with step 8 for the data store.
                i = 9
                OSVotingEngine.modMain.goGeneticAlgorithmLib.InitError(sPath, sLogFileName)
                i = 10
                moIndicatorsLib.InitError(sPath, sLogFileName)
                i = 11
                OSLanguage.modErrorLanguage.InitError(sPath, sLogFileName)
                i = 12
                OSVotingEngine.modMain.goNeuralNetworkLib.InitError(sPath, sLogFileName)
                i = 13
                moStopsLib.InitError(sPath, sLogFileName)
                i = 14
                moSystemsLib.InitError(sPath, sLogFileName)
                i = 15
                OSVBA.modVBA.InitError(sPath, sLogFileName)
                i = 16
                OSUtility.modUtility.InitError(sPath, sLogFileName)
                ' 17 marks full success and falls into Case Else if anything after this point were
                ' to throw.
                i = 17

            Catch ex As Exception

                Dim sStep As String

                ' Maps the counter to a readable step. For example, if creating the GA library
                ' throws, i is still 5 and the logged text is "Unable to create the GA library
                ' object 5". If the systems InitError call throws, i is 14 and the text is "Unable
                ' to initialize systems error handling 14".
                Select Case i
                    Case 0
                        sStep = "Pre-other libraries " & i.ToString
                    Case 1
                        sStep = "Unable to create the indicator library object " & i.ToString
                    Case 2
                        sStep = "Unable to create the stops library object " & i.ToString
                    Case 3
                        sStep = "Unable to create the systems library object " & i.ToString
                    Case 4
                        sStep = "Unable to create the NN library object " & i.ToString
                    Case 5
                        sStep = "Unable to create the GA library object " & i.ToString
                    Case 6
                        sStep = "Unable to create the DataStore library object " & i.ToString
                    Case 7
                        sStep = "Unable to create the Base library object " & i.ToString
                    Case 8
                        sStep = "Unable to initialize DataStore error handling " & i.ToString
                    Case 9
                        sStep = "Unable to initialize GA error handling " & i.ToString
                    Case 10
                        sStep = "Unable to initialize indicators error handling " & i.ToString
                    Case 11
                        sStep = "Unable to initialize Language error handling " & i.ToString
                    Case 12
                        sStep = "Unable to initialize NN error handling " & i.ToString
                    Case 13
                        sStep = "Unable to initialize stops error handling " & i.ToString
                    Case 14
                        sStep = "Unable to initialize systems error handling " & i.ToString
                    Case 15
                        sStep = "Unable to initialize VBA error handling " & i.ToString
                    Case 16
                        sStep = "Unable to initialize utility error handling " & i.ToString
                    Case Else
                        sStep = "Unable to initialize " & i.ToString & " error handling (unknown label)"
                End Select

                ' Writes the step label to the log before rethrowing, so the outer filter's
                ' LogError entry follows a line that says which library failed.
                EldeLin.modOTError.Log(sStep)

                Throw ex
            End Try
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Convenience overload that registers the exception type name with error number 0 across all
    ''' libraries.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)

        Dim sNativeException As String = String.Empty

        Try
            AddFilterException(sExceptionTypeName, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fans the exception-type filter out to this engine's own error module and then to every SDK
    ''' library and module, so an exception of that type is treated the same way wherever it arises.
    ''' The two modMain library globals must already have been created by InitError.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)

        Dim sNativeException As String = String.Empty

        Try
            EldeLin.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
            moDataStoreLib.AddFilterException(sExceptionTypeName, nErrorNr)
            OSVotingEngine.modMain.goGeneticAlgorithmLib.AddFilterException(sExceptionTypeName, nErrorNr)
            moIndicatorsLib.AddFilterException(sExceptionTypeName, nErrorNr)
            OSLanguage.modErrorLanguage.AddFilterException(sExceptionTypeName, nErrorNr)
            OSVotingEngine.modMain.goNeuralNetworkLib.AddFilterException(sExceptionTypeName, nErrorNr)
            moStopsLib.AddFilterException(sExceptionTypeName, nErrorNr)
            moSystemsLib.AddFilterException(sExceptionTypeName, nErrorNr)
            OSVBA.modVBA.AddFilterException(sExceptionTypeName, nErrorNr)
            OSUtility.modUtility.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Re-runs security initialization only when the global security object exists. Unlike
    ''' Initialize, this does nothing instead of failing when goSecurity is Nothing.
    ''' </summary>
    Public Sub ReInitialize()

        Dim sNativeException As String = String.Empty

        Try
            If Not modMain.goSecurity Is Nothing Then modMain.goSecurity.Initialize()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Function ErrorOccurred() As Boolean

        Dim sNativeException As String = String.Empty

        Try
            ' VB's Or does not short-circuit, so every library's ErrorOccurred is queried on each
            ' call. The result is True when any of the eleven sources reports an error.
            Return EldeLin.modOTError.ErrorOccurred() Or moIndicatorsLib.ErrorOccurred() Or _
                moStopsLib.ErrorOccurred() Or moSystemsLib.ErrorOccurred() Or _
                OSUtility.modUtility.ErrorOccurred() Or OSLanguage.modErrorLanguage.ErrorOccurred() Or _
                OSVBA.modVBA.ErrorOccurred() Or OSVotingEngine.modMain.goGeneticAlgorithmLib.ErrorOccurred() Or _
                OSVotingEngine.modMain.goNeuralNetworkLib.ErrorOccurred() Or moDataStoreLib.ErrorOccurred() Or _
                moBaseLib.ErrorOccurred()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Clears the error state in the same eleven sources that ErrorOccurred checks, so a following
    ''' ErrorOccurred returns False unless a new error is raised.
    ''' </summary>
    Public Sub ResetError()

        Dim sNativeException As String = String.Empty

        Try
            EldeLin.modOTError.ResetError()
            moIndicatorsLib.ResetError()
            moStopsLib.ResetError()
            moSystemsLib.ResetError()
            OSUtility.modUtility.ResetError()
            OSLanguage.modErrorLanguage.ResetError()
            OSVBA.modVBA.ResetError()
            OSVotingEngine.modMain.goGeneticAlgorithmLib.ResetError()
            OSVotingEngine.modMain.goNeuralNetworkLib.ResetError()
            moDataStoreLib.ResetError()
            moBaseLib.ResetError()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sNativeException As String = String.Empty

        Try
            ' Raises error -1 when bErrorHasBeenSolved is True and -2 otherwise, on purpose, so
            ' the filtered logging path can be exercised. IIf returns Object, which is why CInt is
            ' needed under Option Strict.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub TestIndicatorsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sNativeException As String = String.Empty

        Try
            ' Passes the flag to the indicator library's own test so that its error path, rather
            ' than this class's, gets exercised. The systems and stops variants below do the same
            ' for their libraries.
            moIndicatorsLib.TestErrorHandling(bErrorHasBeenSolved)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub TestSystemsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sNativeException As String = String.Empty

        Try
            moSystemsLib.TestErrorHandling(bErrorHasBeenSolved)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub TestStopsErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sNativeException As String = String.Empty

        Try
            moStopsLib.TestErrorHandling(bErrorHasBeenSolved)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

#End Region
#Region "Misc"
    Public Sub SetDebugMode(ByVal bDebug As Boolean)

        Dim sNativeException As String = String.Empty

        Try
            ' Sets the process-wide debug flag in EldeLin.modMain, which affects every component
            ' that reads gbDebug, not just this instance.
            EldeLin.modMain.gbDebug = bDebug
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Map of plugin paths to integer values. InitVotingEngine creates it, the background worker
    ''' fills it through the modSDK Initialize calls, and ValidatePlugins scans it for entries whose
    ''' value is 0.
    ''' </summary>
    Private mcolPaths As System.Collections.SortedList
    ''' <summary>
    ''' Set to True only as the last step of InitVotingEngineDoIt. WaitInitVotingEngine polls it,
    ''' and nothing in this class resets it afterwards.
    ''' </summary>
    Private mbInitialized As Boolean

    ''' <summary>
    ''' Starts the engine: it registers this instance globally, makes sure the SDK folder exists,
    ''' creates a new mcolPaths and queues the scan onto the thread pool, so the call returns before
    ''' the scan has finished. The caller must then call WaitInitVotingEngine before relying on the
    ''' SDK collections or the compiled VBA scripts.
    ''' </summary>
    Public Sub InitVotingEngine(ByVal sAppPath As String)

        Dim sNativeException As String = String.Empty

        Try
            ' Publishes this object through the IVotingEngineLib interface so other libraries can
            ' reach CloneDP and the Create methods without referencing this class.
            EldeLin.modMain.goIVotingEngineLib = Me

            ' The folder is created under the path passed in, whereas the background worker reads
            ' OSUtility.modAppUtils.AppPath, so the two paths are not necessarily the same.
            If Not System.IO.Directory.Exists(sAppPath + "\SDK") Then System.IO.Directory.CreateDirectory(sAppPath + "\SDK")

            ' A new list is created before the worker is queued, so the worker never sees Nothing.
            ' Calling this method again replaces the list that any earlier worker still holds.
            mcolPaths = New System.Collections.SortedList

            ' The worker runs at the same time as the rest of this method and as the caller, and
            ' it signals completion only through mbInitialized.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf InitVotingEngineDoIt)

            ' When error tracing is on, writes an 80-character underscore separator and the
            ' current time so each start-up can be told apart in the trace output.
            If gtsOptimize.TraceError Then Trace.WriteLine(New String("_"c, 80) & ControlChars.NewLine & Now & ControlChars.NewLine)

            ' Hands the base library two callbacks: one to build plottable objects and one to
            ' attach cached strategy blocks. This lets EldeLin create them without a reference
            ' back to this assembly.
            moBaseLib.InitSDK(AddressOf CreatePlottableObject, AddressOf LoadPlottableStrategyBlock)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Blocks until the background scan sets mbInitialized or 60 seconds pass, whichever comes
    ''' first, and then continues either way. It then compiles the VBA project, registers the
    ''' script-based plottables, and returns the first plugin key that ValidatePlugins flags, or
    ''' Nothing.
    ''' </summary>
    Public Function WaitInitVotingEngine() As String

        Dim sNativeException As String = String.Empty
        Dim dtStart As Date
        Dim sRes As String

        Try
            dtStart = Now
            ' Polls every 10 ms and pumps pending events while waiting, so the calling UI thread
            ' stays responsive. If the timeout passes first, the steps below run against whatever
            ' the worker has loaded so far.
            While (mbInitialized = False) AndAlso Now < dtStart.AddSeconds(60)
                EldeLin.modMain.goProcess.DoEvents(True)
                System.Threading.Thread.Sleep(10)
            End While

            ' The VBA project is compiled before AddVBAScript runs, so the scripts being
            ' registered have already been compiled.
            OSVBA.modSDKWrapper.Compile()

            ' Regular VBA indicators, filters, stops and systems are registered only with PRO
            ' authorization. Quick and internal indicators below are registered for every user.
            If modMain.goSecurity.AuthorizedPRO() Then
                AddVBAScript(EldeLin.enumVBAScriptType.enuIndicator, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects, "VBAIndicator.")
                AddVBAScript(EldeLin.enumVBAScriptType.enuFilter, modSDK.gcolAllFilters, modSDK.gcolAllfiltersPath, Nothing, "VBAFilter.")
                AddVBAScript(EldeLin.enumVBAScriptType.enuStop, modSDK.gcolAllStops, modSDK.gcolAllStopsPath, modSDK.gcolAllStopObjects, "VBAStop.")
                AddVBAScript(EldeLin.enumVBAScriptType.enuSystem, modSDK.gcolAllSystems, modSDK.gcolAllSystemsPath, modSDK.gcolAllSystemObjects, "VBASystem.")
            End If
            ' Each call passes the script kind, the shared name, path and object collections to
            ' update, and the ProgID prefix that the private CreatePlottableObject later uses to
            ' pick the matching VBA wrapper class.
            AddVBAScript(EldeLin.enumVBAScriptType.enuQuickIndicator, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects, "VBAQuickIndicator.")
            AddVBAScript(EldeLin.enumVBAScriptType.enuInternalIndicator, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects, "VBAInternalIndicator.")

            ' The result is the string WaitInitVotingEngine returns: the first flagged key of
            ' mcolPaths, or Nothing when no key is flagged.
            sRes = ValidatePlugins(mcolPaths)

            Return sRes
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function


    ''' <summary>
    ''' Thread-pool worker queued by InitVotingEngine. It ignores oState. It loads indicators,
    ''' stops, systems, filters and strategy blocks, in that order, into the shared modSDK
    ''' collections and records plugin paths in mcolPaths.
    ''' </summary>
    Private Sub InitVotingEngineDoIt(ByVal oState As Object)
        Dim sAppPath As String

        sAppPath = OSUtility.modAppUtils.AppPath
        modSDK.InitializeIndicators(sAppPath, mcolPaths)
        modSDK.InitializeStops(sAppPath, mcolPaths)
        modSDK.InitializeSystems(sAppPath, mcolPaths)
        modSDK.InitializeFilters(sAppPath, mcolPaths)
        modSDK.InitializeStrategyBlocks(sAppPath, mcolPaths)

        ' This must follow the indicator and system scans, because it hands the freshly filled
        ' indicator, short-name and system collections to the language library.
        moLanguageLib.InitSDK(modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsByShortName, modSDK.gcolAllSystems)

        ' Set last, so WaitInitVotingEngine does not proceed until every load above has returned.
        mbInitialized = True

    End Sub

    Public Sub SetTradePlanManager(ByVal oTradePlanManager As EldeLin.ITradePlanManager)
        'Add method to register manager

        Dim sNativeException As String = String.Empty

        Try
            ' Stores the manager in a module-level global rather than on this instance, so every
            ' user of goTradePlanManager sees the last manager registered here. SetFulcrumManager
            ' below works the same way for goFulcrumManager.
            goTradePlanManager = oTradePlanManager
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub SetFulcrumManager(ByVal oFulcrumManager As EldeLin.IFulcrumManager)
        'Add method to register manager

        Dim sNativeException As String = String.Empty

        Try
            goFulcrumManager = oFulcrumManager
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the shared indicator, stop, system and strategy-block collections into parallel ByRef
    ''' arrays. Element i of each value array lines up with element i of the matching key array.
    ''' When a collection is empty, ReDim with upper bound -1 yields a zero-length array rather than
    ''' Nothing.
    ''' </summary>
    Public Sub GetSDKProgIDs(ByRef asIndicators() As String, _
                             ByRef asIndicatorsKey() As String, _
                             ByRef asStops() As String, _
                             ByRef asStopsKey() As String, _
                             ByRef asSystems() As String, _
                             ByRef asSystemsKey() As String, _
                             ByRef asBlocks() As String, _
                             ByRef asBlocksKey() As String _
                             )

        Dim sNativeException As String = String.Empty

        Dim i As Integer

        Try
            ReDim asIndicators(gcolAllIndicators.Count - 1)
            ReDim asIndicatorsKey(gcolAllIndicators.Count - 1)
            ReDim asStops(gcolAllStops.Count - 1)
            ReDim asStopsKey(gcolAllStops.Count - 1)
            ReDim asSystems(gcolAllSystems.Count - 1)
            ReDim asSystemsKey(gcolAllSystems.Count - 1)
            ReDim asBlocks(gcolAllStrategyBlocks.Count - 1)
            ReDim asBlocksKey(gcolAllStrategyBlocks.Count - 1)

            ' Reads each entry by position with GetByIndex and GetKey, so values and keys keep the
            ' collection's sorted order and stay paired.
            For i = 0 To gcolAllIndicators.Count - 1
                asIndicators(i) = CStr(gcolAllIndicators.GetByIndex(i))
                asIndicatorsKey(i) = CStr(gcolAllIndicators.GetKey(i))
            Next
            For i = 0 To gcolAllStops.Count - 1
                asStops(i) = CStr(gcolAllStops.GetByIndex(i))
                asStopsKey(i) = CStr(gcolAllStops.GetKey(i))
            Next
            For i = 0 To gcolAllSystems.Count - 1
                asSystems(i) = CStr(gcolAllSystems.GetByIndex(i))
                asSystemsKey(i) = CStr(gcolAllSystems.GetKey(i))
            Next
            ' Strategy blocks are copied in bulk through Values and Keys. Both enumerate in the
            ' same order, which keeps the two arrays paired just like the loops above.
            gcolAllStrategyBlocks.Values.CopyTo(asBlocks, 0)
            gcolAllStrategyBlocks.Keys.CopyTo(asBlocksKey, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub


    Public Function ContainsIndicator(ByVal sName As String) As Boolean

        Dim sNativeException As String = String.Empty

        Try
            ' gcolAllIndicators is keyed by indicator name and maps to ProgIDs (see
            ' CreateIndicatorObjectByName), so this tests for a name, not a ProgID.
            Return gcolAllIndicators.ContainsKey(sName)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the first key, in sorted order, whose value in colPaths is 0, subject to one
    ''' exception. Keys containing "DChannelSystem" are returned only when AuthorizedMoneyZone2 is
    ''' granted and the key starts with "BrisaNex"; otherwise they are skipped. Example: {"A.dll"→1,
    ''' "B.dll"→0} returns "B.dll". If nothing qualifies, sRes stays Nothing and Nothing is
    ''' returned.
    ''' </summary>
    Private Function ValidatePlugins(ByVal colPaths As System.Collections.SortedList) As String

        Dim i As Integer
        Dim sRes As String

        For i = 0 To colPaths.Count - 1
            If CInt(colPaths.GetByIndex(i)) = 0 Then
                If InStr(CStr(colPaths.GetKey(i)), "DChannelSystem", CompareMethod.Text) > 0 Then
                    ' InStr is 1-based, so the value 1 means the text appears at the very start of
                    ' the key, not merely somewhere inside it.
                    If modMain.goSecurity.AuthorizedMoneyZone2 AndAlso InStr(CStr(colPaths.GetKey(i)), "BrisaNex", CompareMethod.Text) = 1 Then
                        sRes = CStr(colPaths.GetKey(i))
                        Exit For
                    End If
                Else
                    sRes = CStr(colPaths.GetKey(i))
                    Exit For
                End If
            End If
        Next

        Return sRes

    End Function
#End Region
#Region "Misc-Previously VBA Lib"

    ''' <summary>
    ''' Initializes security unconditionally, unlike ReInitialize, and logs the managed and native
    ''' IDs of the calling thread, which is expected to be the application's main thread.
    ''' </summary>
    Public Sub Initialize()

        Dim sNativeException As String = String.Empty

        Dim sThreadNr As String

        Try
            modMain.goSecurity.Initialize()

            If System.Threading.Thread.CurrentThread IsNot Nothing Then
                sThreadNr = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString()
            Else
                sThreadNr = "N/A"
            End If

            ' AppDomain.GetCurrentThreadId returns the operating-system thread ID, which can
            ' differ from ManagedThreadId. Logging both lets native crash information be matched
            ' to managed log lines.
            Log("Application Main Thread Id: Managed={0}, Non-Managed={1}", sThreadNr, System.AppDomain.GetCurrentThreadId())
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    ''' <summary>
    ''' Instance wrapper for COM clients, which cannot call the Shared method directly.
    ''' </summary>
    Public Sub ForceGC()

        Dim sNativeException As String = String.Empty

        Try
            ForceGCShared()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Shared Sub ForceGCShared()

        Dim sNativeException As String = String.Empty

        Try
            System.GC.Collect()
            ' Waiting for pending finalizers means that objects found unreachable by this
            ' collection have had their finalizers run before the method returns.
            System.GC.WaitForPendingFinalizers()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try
    End Sub


    ''' <summary>
    ''' Hands out the shared modSDK lists themselves. SortedList is a reference type, so any change
    ''' the caller makes affects every other user of those lists.
    ''' </summary>
    Public Sub GetSDKCollections(ByRef colAllStops As System.Collections.SortedList, _
                                  ByRef colAllIndicators As System.Collections.SortedList, _
                                  ByRef colAllSystems As System.Collections.SortedList _
                                 )

        Dim sNativeException As String = String.Empty

        Try
            colAllStops = gcolAllStops
            colAllIndicators = gcolAllIndicators
            colAllSystems = gcolAllSystems
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public ReadOnly Property VBAScriptNotifyName() As String Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyName

        Get

            Dim sNativeException As String = String.Empty

            Try
                ' A fixed name that identifies this listener to the VBA notification source.
                Return "CVotingEngineLib"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
            End Try

        End Get

    End Property

    Public ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyPriority

        Get

            Dim sNativeException As String = String.Empty

            Try
                Return EldeLin.enumNotifyPriority.enuMedium
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
            End Try

        End Get

    End Property

    Public Property VBAScriptNotifyUniqueID() As Integer Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyUniqueID

        Get

            Dim sNativeException As String = String.Empty

            Try
                ' Returns the ID last assigned through the setter, or 0 if it has never been set.
                ' The ID is kept in mnVBAScriptUniqueID below.
                Return mnVBAScriptUniqueID
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
            End Try

        End Get

        Set(ByVal nVBAScriptUniqueID As Integer)

            mnVBAScriptUniqueID = nVBAScriptUniqueID

        End Set

    End Property

    Private mnVBAScriptUniqueID As Integer = 0

    ''' <summary>
    ''' Called when VBA scripts change. It re-runs AddVBAScript for the three indicator kinds,
    ''' systems and stops against the shared collections. Unlike WaitInitVotingEngine, it does not
    ''' check the PRO authorization first and does not register filters.
    ''' </summary>
    Public Sub VBAScriptChanged(ByRef anType() As EldeLin.enumVBAScriptType, _
                                ByRef asProgID() As String _
                               ) Implements EldeLin.IOTVBAScriptNotify.VBAScriptChanged

        Dim sNativeException As String = String.Empty

        Try
            AddVBAScript(EldeLin.enumVBAScriptType.enuIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, "VBAIndicator.")
            AddVBAScript(EldeLin.enumVBAScriptType.enuQuickIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, "VBAQuickIndicator.")
            AddVBAScript(EldeLin.enumVBAScriptType.enuInternalIndicator, gcolAllIndicators, gcolAllIndicatorsPath, gcolAllIndicatorObjects, "VBAInternalIndicator.")
            AddVBAScript(EldeLin.enumVBAScriptType.enuSystem, gcolAllSystems, gcolAllSystemsPath, gcolAllSystemObjects, "VBASystem.")
            AddVBAScript(EldeLin.enumVBAScriptType.enuStop, gcolAllStops, gcolAllStopsPath, gcolAllStopObjects, "VBAStop.")
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub VBAScriptDeleted(ByVal nType As EldeLin.enumVBAScriptType, ByVal sProgId As String) Implements EldeLin.IOTVBAScriptNotify.VBAScriptDeleted

        Dim sNativeException As String = String.Empty

        Try
            ' Removes the ProgID from the name, path and object collections for its script kind.
            ' All three indicator kinds share the indicator collections.
            Select Case nType
                Case EldeLin.enumVBAScriptType.enuIndicator
                    DeleteVBAScript(sProgId, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects)
                Case EldeLin.enumVBAScriptType.enuQuickIndicator
                    DeleteVBAScript(sProgId, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects)
                Case EldeLin.enumVBAScriptType.enuInternalIndicator
                    DeleteVBAScript(sProgId, modSDK.gcolAllIndicators, modSDK.gcolAllIndicatorsPath, modSDK.gcolAllIndicatorObjects)
                Case EldeLin.enumVBAScriptType.enuSystem
                    DeleteVBAScript(sProgId, modSDK.gcolAllSystems, modSDK.gcolAllSystemsPath, modSDK.gcolAllSystemObjects)
                Case EldeLin.enumVBAScriptType.enuStop
                    DeleteVBAScript(sProgId, modSDK.gcolAllStops, modSDK.gcolAllStopsPath, modSDK.gcolAllStopObjects)
                Case EldeLin.enumVBAScriptType.enuFilter
                    ' Filters have no object collection, so Nothing is passed in its place,
                    ' matching how filters are registered in WaitInitVotingEngine.
                    DeleteVBAScript(sProgId, modSDK.gcolAllFilters, modSDK.gcolAllfiltersPath, Nothing)
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuInvalid
                    'nop
                Case EldeLin.enumVBAScriptType.enuStop
                    'nop
                Case EldeLin.enumVBAScriptType.enuStop
                    'nop
                Case EldeLin.enumVBAScriptType.enuFilter
                    'nop
                Case EldeLin.enumVBAScriptType.enuFilter
                    'nop
                Case EldeLin.enumVBAScriptType.enuIndicator
                    'nop
                Case EldeLin.enumVBAScriptType.enuSystem
                    'nop
                Case EldeLin.enumVBAScriptType.enuSystem
                    'nop
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Sub

    Public Sub VBAScriptChangedFinalCall() Implements EldeLin.IOTVBAScriptNotify.VBAScriptChangedFinalCall
        Dim s As String
        s = ""
    End Sub

    Public Sub DelegatesUpdated(ByVal nType As EldeLin.enuVBACompileProject) Implements EldeLin.IOTVBAScriptNotify.DelegatesUpdated

        Dim s As String
        s = ""

    End Sub

#End Region

#Region "Translated Base Code (su)"

    ''' <summary>
    ''' Creates the plottable from a known assembly path and, for assembly-loaded types, also loads
    ''' the user's saved settings.
    ''' </summary>
    Public Shared Function CreatePlottableObjectWithUserSettings(ByVal sPath As String, ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sPath, sProgID, True, bHeatmap, bMarketVision)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Default form: no user settings, heatmap or market-vision mode.
    ''' </summary>
    Public Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sPath, sProgID, False, False, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Same as above but with heatmap and market-vision flags, and still without user settings.
    ''' </summary>
    Public Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sPath, sProgID, False, bHeatmap, bMarketVision)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Core factory. The ProgID prefix, compared case-insensitively, chooses a VBA wrapper class;
    ''' any other ProgID is instantiated from the assembly at sPath. Indicators are then wrapped,
    ''' and the Library is copied from the registered prototype. Any failure is logged together with
    ''' the ProgID and path and rethrown as OSUtility.CException, unlike the public overloads, which
    ''' swallow filtered exceptions.
    ''' </summary>
    Private Shared Function CreatePlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.CPlottableBase

        Dim oIndicator As EldeLin.CPlottableBase

        Try

            ' Example: "VBAQuickIndicator.MyAvg" fails this test, because its first 13 characters
            ' are not "VBAIndicator.", and then matches the next branch, which creates
            ' CVBAIndicator(sPath, True, False). "vbastop.X" matches the stop branch because the
            ' comparison is case-insensitive.
            If StrComp(Left(sProgID, ("VBAIndicator.").Length), ("VBAIndicator."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAIndicator(sPath, False, False)
            ElseIf StrComp(Left(sProgID, ("VBAQuickIndicator.").Length), ("VBAQuickIndicator."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAIndicator(sPath, True, False)
            ElseIf StrComp(Left(sProgID, ("VBAInternalIndicator.").Length), ("VBAInternalIndicator."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAIndicator(sPath, False, True)
            ElseIf StrComp(Left(sProgID, ("VBASystem.").Length), ("VBASystem."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBASystem(sPath)
            ElseIf StrComp(Left(sProgID, ("VBAStop.").Length), ("VBAStop."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAStop(sPath)
            ElseIf StrComp(Left(sProgID, ("VBAFilter.").Length), ("VBAFilter."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAFilter(sPath)
            ElseIf StrComp(Left(sProgID, ("VBAMeasurement.").Length), ("VBAMeasurement."), CompareMethod.Text) = 0 Then
                oIndicator = New OSVBA.CVBAMeasurement(sPath)
            Else
                ' Loads the assembly file at sPath and creates the type named by sProgID. Unwrap
                ' returns the object from its handle, and DirectCast requires it to derive from
                ' CPlottableBase.
                oIndicator = DirectCast(System.Activator.CreateInstanceFrom(sPath, sProgID).Unwrap, EldeLin.CPlottableBase)

                ' Heatmap, market-vision and user settings apply only to objects loaded from an
                ' assembly. VBA-created objects skip these steps.
                If bHeatmap Then oIndicator.MakeHeatmap()
                If bMarketVision Then oIndicator.MakeMarketVision()

                If bLoadUserSettings Then
                    ' User settings are read from the global INI, under the object's ShortName.
                    OSUtility.CPlottableUtil.LoadPlottable(oIndicator, True, True, OSUtility.modUtilityMain.goGlobals.goIni, oIndicator.ShortName, False)
                End If
            End If

            If oIndicator IsNot Nothing Then
                ' Every CIndicatorBase result, whether from VBA or from an assembly, is replaced
                ' by an OSLanguage.CIndicatorWrapper around it before the Library is copied.
                If TypeOf oIndicator Is EldeLin.CIndicatorBase Then oIndicator = New OSLanguage.CIndicatorWrapper(DirectCast(oIndicator, EldeLin.CIndicatorBase))

                ' Copies the Library from the prototype registered at start-up. Indicators are
                ' matched by Name and systems by ShortName. When no prototype exists, the Library
                ' set by the object itself is kept.
                If TypeOf oIndicator Is EldeLin.CIndicatorBase AndAlso gcolAllIndicatorObjects.ContainsKey(oIndicator.Name) Then
                    oIndicator.Library = gcolAllIndicatorObjects.Item(oIndicator.Name).Library
                ElseIf TypeOf oIndicator Is EldeLin.CSystemBase AndAlso gcolAllSystemObjects.ContainsKey(oIndicator.ShortName) Then
                    oIndicator.Library = gcolAllSystemObjects.Item(oIndicator.ShortName).Library
                End If

            End If

            Return oIndicator
        Catch ex As Exception

            EldeLin.modOTError.Log("CreatePlottableObject(" & sProgID & "): Invalid version detected of: '" & sPath & "'!")

            ' Err.Number and Err.Description come from the caught exception, and ex is kept as the
            ' inner exception for callers that need the details.
            Throw New OSUtility.CException(Err.Number, Err.Description, ex)

        End Try

    End Function

    ''' <summary>
    ''' Resolves the path from the ProgID alone, with no user settings, heatmap or market-vision
    ''' mode.
    ''' </summary>
    Public Shared Function CreatePlottableObject(ByVal sProgID As String) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sProgID, False, False, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Resolves the path from the ProgID and loads user settings, heatmap and market-vision as
    ''' requested.
    ''' </summary>
    Public Shared Function CreatePlottableObjectWithUserSettings(ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sProgID, True, bHeatmap, bMarketVision)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Finds the assembly path for the ProgID and builds the object from that path. When no path is
    ''' registered, it falls back to COM activation by ProgID. Every failure in the fallback returns
    ''' Nothing, whereas a failure in the path-based build propagates as CException.
    ''' </summary>
    Private Shared Function CreatePlottableObject(ByVal sProgID As String, ByVal bLoadUserSettings As Boolean, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.CPlottableBase

        Dim oPlottable As EldeLin.CPlottableBase = Nothing
        Dim sPath As String

        ' A ProgID without a dot is treated as a bare class name and matched against key endings
        ' in indicator, system and stop paths, in that order, but not filter paths. A match
        ' replaces sProgID with the full registered key.
        If sProgID.IndexOf(".") < 0 Then
            sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
            If sPath Is Nothing Then sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
            If sPath Is Nothing Then sPath = FindPathByClassName(gcolAllStopsPath, sProgID, sProgID)
        Else
            ' A dotted ProgID is looked up as an exact key. A missing key in a non-generic
            ' SortedList yields Nothing, which moves the search on to the next list, ending with
            ' filters.
            sPath = CStr(gcolAllIndicatorsPath(sProgID))
            If sPath Is Nothing Then sPath = CStr(gcolAllSystemsPath(sProgID))
            If sPath Is Nothing Then sPath = CStr(gcolAllStopsPath(sProgID))
            If sPath Is Nothing Then sPath = CStr(gcolAllfiltersPath(sProgID))
        End If

        If sPath IsNot Nothing Then
            oPlottable = CreatePlottableObject(sPath, sProgID, bLoadUserSettings, bHeatmap, bMarketVision)
        Else
            Try
                ' With AuthorizedMoneyZone2, any ProgID containing "BrisaNex" is not created.
                ' Without it, only ProgIDs containing "BrisaNexTwo" are refused. IndexOf is
                ' case-sensitive here, unlike the prefix tests above.
                If modMain.goSecurity.AuthorizedMoneyZone2 AndAlso sProgID.IndexOf("BrisaNex") >= 0 Then Return Nothing
                If Not modMain.goSecurity.AuthorizedMoneyZone2 AndAlso sProgID.IndexOf("BrisaNexTwo") >= 0 Then Return Nothing
                ' CreateObject with an empty server name creates the COM object on the local
                ' machine. A failed creation or cast is caught by the bare Catch below and turned
                ' into Nothing.
                oPlottable = CType(CreateObject(sProgID, ""), EldeLin.CPlottableBase)
            Catch
                Return Nothing
            End Try
        End If

        Return oPlottable

    End Function

    ''' <summary>
    ''' Called back by the base library for every plottable. It acts only on the NN score indicator,
    ''' identified by its ToString. For that indicator it builds or reuses the cached strategy block
    ''' for its ProgID and number, attaches it, and records the strategy name. Every other plottable
    ''' is returned unchanged.
    ''' </summary>
    Public Shared Function LoadPlottableStrategyBlock(ByVal oPlottable As EldeLin.CPlottableBase) As EldeLin.CPlottableBase

        Dim sNativeException As String = String.Empty

        Dim sProgID As String
        Dim sNN As String
        Dim sIniName As String

        Try
            ' The shared cache is created on first use, so it holds blocks for every instance and
            ' lasts for the life of the process.
            If mcolStrategyBlocks Is Nothing Then
                mcolStrategyBlocks = New System.Collections.Generic.SortedList(Of String, EldeLin.CStrategyBlockBase)
            End If

            ' String parameter 1 holds the strategy ProgID and numeric parameter 0 its suffix
            ' number.
            If StrComp(oPlottable.ToString, "OSARMSupport.CIndicatorNNScore", CompareMethod.Text) = 0 Then
                'Create New Block from the settings and add the block to the indicator

                sProgID = CStr(oPlottable.ParameterValueString(1))
                ' Strategy name may contain a number at the end.
                sNN = "NN Score"
                ' Example: parameter 0 = 3 gives UniqueID "NN Score3". A value of 0 or less leaves
                ' "NN Score". CInt rounds to the nearest integer, so 2.6 becomes 3.
                If oPlottable.ParameterValue(0) > 0 Then
                    sNN += CStr(CInt(oPlottable.ParameterValue(0)))
                End If
                ' Example: ProgID "Trend" with parameter 0 = 3 gives key "Trend;3", and parameter
                ' 0 = 0 gives "Trend;0". Two plottables with the same key share one block
                ' instance, so settings changed on that block are seen by both.
                Dim sBlockKey As String = sProgID & ";" & CStr(CInt(oPlottable.ParameterValue(0)))
                If Not mcolStrategyBlocks.ContainsKey(sBlockKey) Then
                    Dim oColourStrategyBlock As CBlockScoring = New CBlockScoring
                    oColourStrategyBlock.UniqueID = sNN
                    ' Settings come from BaseDirectory\Strategies\<ProgID>.ots. If the file does
                    ' not exist, the new block keeps its defaults but is still cached.
                    sIniName = System.AppDomain.CurrentDomain.BaseDirectory & "Strategies\" & sProgID & ".ots"
                    If IO.File.Exists(sIniName) Then
                        oColourStrategyBlock.LoadSettings(sIniName, "", "", "")
                    End If
                    mcolStrategyBlocks.Add(sBlockKey, oColourStrategyBlock)
                End If
                If mcolStrategyBlocks.ContainsKey(sBlockKey) Then
                    ' The plottable gets the cached block itself, not a copy made here, together
                    ' with the strategy ProgID as its name.
                    oPlottable.StrategyBlock = mcolStrategyBlocks.Item(sBlockKey)
                    oPlottable.StrategyName = sProgID
                End If
            End If

            Return oPlottable
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Obsolete with error set to True turns any use from .NET code into a compile error. The
    ''' method remains callable through the COM interface generated by ComClass.
    ''' </summary>
    <Obsolete("Method should only be used from within VB60!", True)> _
    Public Function CreatePlottableObjectVB(ByVal sProgID As String) As EldeLin.INSPlottable

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sProgID)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    <Obsolete("Method should only be used from within VB60!", True)> _
    Public Function CreatePlottableObjectWithUserSettingsVB(ByVal sProgID As String, ByVal bHeatmap As Boolean, ByVal bMarketVision As Boolean) As EldeLin.INSPlottable

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObjectWithUserSettings(sProgID, bHeatmap, bMarketVision)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Resolves only through the indicator path list and builds the object without user settings.
    ''' It returns Nothing when no path is found, and the Library is taken from the prototype
    ''' registered under the indicator's Name.
    ''' </summary>
    Public Shared Function CreateIndicatorObject(ByVal sProgID As String) As EldeLin.CIndicatorBase

        Dim sNativeException As String = String.Empty

        Try
            Dim oIndicator As EldeLin.CIndicatorBase = Nothing
            Dim sPath As String

            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllIndicatorsPath(sProgID))
            End If
            If sPath IsNot Nothing Then
                oIndicator = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CIndicatorBase)
                If gcolAllIndicatorObjects.ContainsKey(oIndicator.Name) Then
                    oIndicator.Library = gcolAllIndicatorObjects.Item(oIndicator.Name).Library
                End If
            End If
            Return oIndicator
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a new CDP carrying the source's symbol, market, period, manager, COT and seasonality
    ''' settings, and the same ProfitData and OptionData. Bars are copied only when
    ''' bIncludeActualData is True. oDP must really be a CDP, or the cast fails and the call ends in
    ''' the filtered catch.
    ''' </summary>
    Public Function CloneDP(ByVal oDP As EldeLin.CNSDPBase, ByVal bIncludeActualData As Boolean) As EldeLin.CNSDPBase Implements EldeLin.IVotingEngineLib.CloneDP

        Dim sNativeException As String = String.Empty

        Try
            Dim oSourceDP As CDP
            Dim oDestDP As CDP

            oSourceDP = CType(oDP, CDP)

            'Create the new DP
            oDestDP = New CDP
            oDestDP.Initialize(oSourceDP.Symbol, oSourceDP.Country, oSourceDP.Exchange, oSourceDP.SymbolType, oSourceDP.TickSize, oSourceDP.Period, oSourceDP.TradePeriodPC, oSourceDP.GetDPMgr, oSourceDP.COTCmdtyData, oSourceDP.SeasonalityData, True)
            oDestDP.ProfitData = oDP.ProfitData
            oDestDP.OptionData = oDP.OptionData

            If bIncludeActualData Then
                ' Passes the source's record count together with its open, high, low, close,
                ' volume, date and open-interest arrays, so the copy receives every bar the source
                ' holds.
                oDestDP.AddBarsToDP(oSourceDP.NumRec, oSourceDP.ArrOpen, oSourceDP.ArrHigh, oSourceDP.ArrLow, oSourceDP.ArrClose, oSourceDP.ArrVolume, oSourceDP.ArrDate, oSourceDP.ArrOpenInt, False, True)
            End If

            Return oDestDP
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' IVotingEngineLib entry point that goes straight to the private core factory with a known
    ''' path, skipping ProgID resolution. Heatmap and market-vision are always off.
    ''' </summary>
    Public Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean) As EldeLin.CPlottableBase Implements EldeLin.IVotingEngineLib.CreateVBAPlottableObject

        Dim sNativeException As String = String.Empty

        Try
            Return CreatePlottableObject(sPath, sProgID, bLoadUserSettings, False, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    Public Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As EldeLin.CIndicatorBase Implements EldeLin.IVotingEngineLib.CreateIndicatorObjectByName

        Dim sNativeException As String = String.Empty

        Try
            Dim oIndicator As EldeLin.CIndicatorBase = Nothing
            Dim sProgID As String
            Dim sPath As String

            ' Translates the display name to a ProgID first. An unknown name returns Nothing
            ' without any attempt to create the object.
            If Not gcolAllIndicators.ContainsKey(sIndicatorName) Then Return Nothing
            sProgID = CStr(gcolAllIndicators(sIndicatorName))
            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllIndicatorsPath(sProgID))
            End If

            If sPath IsNot Nothing Then
                oIndicator = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CIndicatorBase)
                If gcolAllIndicatorObjects.ContainsKey(oIndicator.Name) Then
                    oIndicator.Library = gcolAllIndicatorObjects.Item(oIndicator.Name).Library
                End If
            End If

            Return oIndicator
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    Public Function CreateIndicatorObjectByShortName(ByVal sIndicatorShortName As String) As EldeLin.CIndicatorBase Implements EldeLin.IVotingEngineLib.CreateIndicatorObjectByShortName

        Dim sNativeException As String = String.Empty

        Try
            Dim oIndicator As EldeLin.CIndicatorBase = Nothing
            Dim sProgID As String
            Dim sPath As String

            ' Same as CreateIndicatorObjectByName, except the lookup goes through the collection
            ' keyed by short name.
            If Not gcolAllIndicatorsByShortName.ContainsKey(sIndicatorShortName) Then Return Nothing
            sProgID = CStr(gcolAllIndicatorsByShortName(sIndicatorShortName))
            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllIndicatorsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllIndicatorsPath(sProgID))
            End If

            If sPath IsNot Nothing Then
                oIndicator = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CIndicatorBase)
                If gcolAllIndicatorObjects.ContainsKey(oIndicator.Name) Then
                    oIndicator.Library = gcolAllIndicatorObjects.Item(oIndicator.Name).Library
                End If
            End If

            Return oIndicator
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    Public Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As EldeLin.CSystemBase Implements EldeLin.IVotingEngineLib.CreateSystemObjectByShortName

        Dim sNativeException As String = String.Empty

        Try
            Dim oSystem As EldeLin.CSystemBase = Nothing
            Dim sProgID As String
            Dim sPath As String

            ' gcolAllSystems is keyed by system short name and maps to ProgIDs. Only system paths
            ' are searched for the assembly.
            If Not gcolAllSystems.ContainsKey(sSystemShortName) Then Return Nothing
            sProgID = CStr(gcolAllSystems(sSystemShortName))
            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllSystemsPath(sProgID))
            End If

            If sPath IsNot Nothing Then
                oSystem = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CSystemBase)
                ' Here the prototype is looked up by the system's Name, whereas CreateSystemObject
                ' and the core factory look systems up by ShortName.
                If gcolAllSystemObjects.ContainsKey(oSystem.Name) Then
                    oSystem.Library = gcolAllSystemObjects.Item(oSystem.Name).Library
                End If
            End If

            Return oSystem
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Resolves the ProgID only among system paths and returns Nothing when no path is registered.
    ''' The Library is copied from the prototype keyed by ShortName.
    ''' </summary>
    Public Shared Function CreateSystemObject(ByVal sProgID As String) As EldeLin.CSystemBase

        Dim sNativeException As String = String.Empty

        Try
            Dim oSystem As EldeLin.CSystemBase = Nothing
            Dim sPath As String

            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllSystemsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllSystemsPath(sProgID))
            End If
            If sPath IsNot Nothing Then
                oSystem = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CSystemBase)
                If gcolAllSystemObjects.ContainsKey(oSystem.ShortName) Then
                    oSystem.Library = gcolAllSystemObjects.Item(oSystem.ShortName).Library
                End If
            End If
            Return oSystem
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Resolves the ProgID only among stop paths. Unlike the indicator and system factories, it
    ''' copies no Library here beyond what the core factory does.
    ''' </summary>
    Public Shared Function CreateStopObject(ByVal sProgID As String) As EldeLin.CStopBase

        Dim sNativeException As String = String.Empty

        Try
            Dim oStop As EldeLin.CStopBase = Nothing
            Dim sPath As String

            If sProgID.IndexOf(".") < 0 Then
                sPath = FindPathByClassName(gcolAllStopsPath, sProgID, sProgID)
            Else
                sPath = CStr(gcolAllStopsPath(sProgID))
            End If
            If sPath IsNot Nothing Then oStop = CType(CreatePlottableObject(sPath, sProgID), EldeLin.CStopBase)

            Return oStop
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    Public Shared Function CreateStrategyBlock(ByVal sProgID As String) As EldeLin.CStrategyBlockBase

        Dim sNativeException As String = String.Empty

        Try
            ' A ProgID with no registered path yields Nothing, which the two-argument overload
            ' treats as "use this assembly".
            Return CreateStrategyBlock(CStr(gcolAllStrategyBlocksPath(sProgID)), sProgID)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the ProgID with ProgIDFixup and then creates the block from sPath. When sPath is
    ''' Nothing or empty, the block comes from the currently executing assembly instead.
    ''' </summary>
    Public Shared Function CreateStrategyBlock(ByVal sPath As String, ByVal sProgID As String) As EldeLin.CStrategyBlockBase

        Dim sNativeException As String = String.Empty

        Try
            ' Ensures that a ProgID which mentions VotingEngine uses this assembly's
            ' OSVotingEngine namespace before the type is looked up.
            sProgID = ProgIDFixup(sProgID, "OSVotingEngine")

            If sPath IsNot Nothing AndAlso sPath.Length > 0 Then
                Return CType(OSUtility.modTypeLibUtils.CreateDotNetObject(sProgID, sPath, False), EldeLin.CStrategyBlockBase)
            End If

            Return CType(OSUtility.modTypeLibUtils.CreateDotNetObject(sProgID, System.Reflection.Assembly.GetExecutingAssembly.Location, False), EldeLin.CStrategyBlockBase)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' ProgIDs with the VBA indicator, quick indicator, system or stop prefix are built through the
    ''' plottable factory using sPath. All other ProgIDs, including internal indicators, filters and
    ''' measurements, go to OSUtility.SafeCreateObject by ProgID alone, and sPath is not used.
    ''' </summary>
    Public Shared Function SafeCreateVBObject(ByVal sPath As String, ByVal sProgID As String) As Object

        Dim sNativeException As String = String.Empty

        Try
            If StrComp(Left(sProgID, ("VBAIndicator.").Length), ("VBAIndicator."), CompareMethod.Text) = 0 OrElse _
               StrComp(Left(sProgID, ("VBAQuickIndicator.").Length), ("VBAQuickIndicator."), CompareMethod.Text) = 0 OrElse _
               StrComp(Left(sProgID, ("VBASystem.").Length), ("VBASystem."), CompareMethod.Text) = 0 OrElse _
               StrComp(Left(sProgID, ("VBAStop.").Length), ("VBAStop."), CompareMethod.Text) = 0 Then
                Return CreatePlottableObject(sPath, sProgID)
            Else
                Return OSUtility.modTypeLibUtils.SafeCreateObject(sProgID)
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try

    End Function

    ''' <summary>
    ''' When the ProgID contains "VotingEngine" anywhere, ignoring case, its first dot-separated
    ''' segment is replaced with sNameSpace. Example: "VotingEngine.CBlockA" becomes
    ''' "OSVotingEngine.CBlockA". A ProgID without a dot, such as "VotingEngineX", is replaced by
    ''' sNameSpace as a whole. Other ProgIDs are returned unchanged.
    ''' </summary>
    Friend Shared Function ProgIDFixup(ByVal sProgID As String, ByVal sNameSpace As String) As String

        If InStr(sProgID, "VotingEngine", CompareMethod.Text) > 0 Then
            Dim asStrings() As String = sProgID.Split("."c)
            If asStrings.Length > 0 Then
                asStrings(0) = sNameSpace
                sProgID = String.Join(".", asStrings)
            End If
        End If

        Return sProgID

    End Function

    ''' <summary>
    ''' Searches a ProgID→path list for the first key, in sorted order, that ends with "." plus the
    ''' class name, ignoring case. On a match it returns the path and leaves the full key in
    ''' sProgId. Without a match it restores sProgId and returns Nothing.
    ''' </summary>
    Private Shared Function FindPathByClassName(ByVal colPlottable As System.Collections.SortedList, _
                                         ByVal sClassName As String, _
                                         ByRef sProgId As String _
                                        ) As String

        Dim i As Integer
        Dim sTmp As String

        sTmp = sProgId
        ' sProgId is overwritten with each key examined, which is how a match hands the full key
        ' back to the caller. The original value is kept in sTmp.
        sProgId = ""

        ' Adding the leading dot means that only whole class names match. Example: "CMovAvg"
        ' becomes ".CMovAvg", which matches key "Lib.CMovAvg" but not "Lib.XCMovAvg".
        sClassName = "." & sClassName
        For i = 0 To (colPlottable.Count - 1)
            sProgId = DirectCast(colPlottable.GetKey(i), String)
            If String.Compare(sProgId, sClassName, True) = 0 Then
                Return DirectCast(colPlottable.GetByIndex(i), String)
            End If
            ' Right takes the last 8 characters of "Lib.CMovAvg", which are ".CMovAvg", so the
            ' comparison succeeds and the path stored for that key is returned.
            If String.Compare(Right(sProgId, sClassName.Length), sClassName, True) = 0 Then
                Return DirectCast(colPlottable.GetByIndex(i), String)
            End If
        Next i

        ' Restores the caller's original ProgID when no key matches, so a failed search leaves the
        ' caller's value unchanged.
        sProgId = sTmp

        Return Nothing

    End Function

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Releases the indicator, stops and systems library references, shuts down the remoting
    ''' channel and terminates the shared indicator, system and stop loads in modSDK.
    ''' SuppressFinalize then stops the runtime from finalizing this object.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose

        Dim sNativeException As String = String.Empty

        Try
            moIndicatorsLib = Nothing

            moStopsLib = Nothing

            moSystemsLib = Nothing

            TerminateRemoteChannel()

            modSDK.TerminateIndicators()
            modSDK.TerminateSystems()
            modSDK.TerminateStops()

            System.GC.SuppressFinalize(Me)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sNativeException, False)
        End Try
    End Sub

#End Region

End Class
