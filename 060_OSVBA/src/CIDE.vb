Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSLanguage
Imports OSUtility
Imports OSEditor

<ComClass("8ACD09A8-0637-4511-B981-A87D3601782E", "88E0F746-54F9-47D9-89C5-7FAD352FD703", "BC46EE3D-0AED-4CC4-9C8A-B11D5914DAE1")>
Partial Public Class CIDE
    Implements IDisposable, EldeLin.ICIDE

    ''' <summary>
    ''' These values build and split runtime error reports. Changing them changes the text that
    ''' error readers parse.
    ''' </summary>
    Public Const sERRORFILENAME As String = "FileName"
    Public Const sERRORLINE As String = "Line"
    Public Const sERRORITEMSEP As String = ";"
    Public Const sERRORVALUESEP As String = ":"

    Public Const VBAINDICATORID As String = "VBAIndicator."
    Public Const VBASYSTEMID As String = "VBASystem."
    Public Const VBASTOPID As String = "VBAStop."
    Public Const VBAFILTERID As String = "VBAFilter."
    Public Const VBAMEASUREMENTID As String = "VBAMeasurement."
    Public Const VBAQUICKINDICATORID As String = "VBAQuickIndicator."
    Public Const VBAINTERNALINDICATORID As String = "VBAInternalIndicator."
    Public Const MODULEPREFIX As String = "_mod"
    ''' <summary>
    ''' The folder names start with a backslash and are joined by plain concatenation. For example,
    ''' UserAppPath &amp; "\VBA" &amp; "\Temp" gives "&lt;UserAppPath&gt;\VBA\Temp". The base path
    ''' therefore needs no trailing separator.
    ''' </summary>
    Public Const VBA_DIRECTORY As String = "\VBA"
    Public Const VBA_EXTENSION As String = ".txt"
    Public Const VBNET_EXTENSION As String = ".vb"
    Friend Const VBA_TEMPDIRECTORY As String = "\Temp"
    Friend Const VBA_STRATEGIES As String = "\Strategies"
    Friend Const VBA_LISTS As String = "\Lists"
    Friend Const VBA_COLORCHARTS As String = "\ColorCharts"
    Friend Const VBA_TRADEPLANS As String = "\TradePlans"
    Friend Const VBA_SETUPS As String = "\Setups"
    Friend Const VBA_DYNAMICTRENDS As String = "\DynamicTrends"
    Friend Const VBA_OPTIONTARGETS As String = "\OptionTargets"
    Friend Const VBA_TRADESCOPES As String = "\TradeScopes"
    Friend Const VBA_DSSSIGNALRANKS As String = "\DSSSignalRanks"
    Friend Const VBA_DSSMARKETFILTERS As String = "\DSSMarketFilters"
    Friend Const VBA_ALERTS As String = "\Alerts"
    Friend Const VBA_QUICKINDICATORS As String = "\QuickIndicators"
    Friend Const VBA_INTERNALINDICATORS As String = "\InternalIndicators"
    Friend Const VBA_ITS As String = "\ITS"
    Friend Const VBA_STRATEGYWIZARD As String = "\StrategyWizard"
    Friend Const VBA_THROTTLE As String = "\Throttle"


    Private Const msGLOBAL As String = "Global"

    Friend Const PREFIX As String = "tmpVBA"

    Private mcolVBCompilers As SortedList(Of String, CVBCompiler)
    Private mcolCompileNotification As Hashtable

    ' A collection of the latest version of the dynamically generated dlls (one per project)
    Private mcolCompiledDlls As HashSet(Of String)
    Private mcolLoadedReferences As HashSet(Of String)

    ' This holds the next unique ID to be issued to an IOTVBAScriptNotify object
    Private mnNotifyUniqueID As Integer


    Friend WithEvents mfrmIDE As frmIDE

    ' This object listens to file changes with regards to VBA scripts
    Private moListener As CListener

    ' This allow us to say if wether or not we can cancel a compile based on whether or not we have thread abort logic
    Private mbEnableCancelation As Boolean

    ' This collection holds objects that want notification on file activity with regards to VBA scripts.  Notifications need to be
    ' handled wether or not the script was edited repeatedly while running.  If the script is being edited many times and it is associated 
    ' with an indicator whose parameters are changing frequently, an error will be displayed in Inview for every change.  Thus, any object
    ' implementing a notification should dispose of any error windows available and only display one while the script is under change.
    Private mcolNotify As SortedList(Of Integer, EldeLin.IOTVBAScriptNotify)

    ' This collection will be used to hold a map of line numbers of binary files to associate line numbers back to counterpart locations in vba files.
    Private moHashNameLineTable As Dictionary(Of String, SortedList(Of Integer, Integer))

    Private Shared msStatsFile As String

    ' This is used to store all the projects that have had all of their files removed. We will need to clean up files belonging to these
    ' projects the next time we get a file system event. We do not clean as we detect the removal of the file because the compile process
    ' will try to access the file resulting in the dreaded "File in use by another process" message.
    Private mcolProjectsCleanup As Specialized.StringCollection

    Private mbUpdateDelegatesAndNotifyChanges As Boolean

#Region " Members for internal indicator leveraging"
    Private mcolInternalIndicators As Dictionary(Of String, String) ' Holds cache of indicator names => ScriptId
    Private mcolInternalIndicatorNames As HashSet(Of String)
    Private mbInternalIndicatorsLoaded As Boolean
#End Region

    ''' <summary>
    ''' The IDE with its window, compilers and notification lists; CIDE.GetInstance makes the one instance.
    ''' </summary>
    Public Sub New()
        mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
        mcolCompileNotification = New Hashtable
        mcolCompiledDlls = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        mcolLoadedReferences = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
        mcolNotify = New SortedList(Of Integer, EldeLin.IOTVBAScriptNotify)
        moHashNameLineTable = New Dictionary(Of String, SortedList(Of Integer, Integer))
        mcolProjectsCleanup = New Specialized.StringCollection
        mcolInternalIndicators = New Dictionary(Of String, String)
        mcolInternalIndicatorNames = New HashSet(Of String)
        mbUpdateDelegatesAndNotifyChanges = True
        msStatsFile = UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY & "\Compiled.ini"
        Directory.CreateDirectory(UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY)

        mfrmIDE = New frmIDE
        moListener = New CListener(mfrmIDE)
        ' The script run-time writes the scripts' debug output to the IDE through the listener.
        OSLanguage._modMain._Initialize(moListener)
    End Sub

    Public Function InitCompileGlobals() As Boolean

        Dim sStackInfo As String = String.Empty

        Try

            '- Clean up the temp directory
            CleanupUnusedGlobalReferences()

            '- Will cleanup the scripts directory of any unwanted scripts
            CleanupUnusedScripts()

            ' Will update the scripts that have had their script ID changed because of a namespace change.
            UpdateDalrizaScripts()

            ' Will delete all the files generated from a previous version so that we do not get mixed files after an upgrade of the software
            If Directory.Exists(UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY) Then
                ' The temp directory is wiped only after a version change. UpdateVersion runs
                ' after the delete, so if the delete throws, the next startup tries the wipe
                ' again.
                If VersionChanged() Then
                    goProcess.ProcessMajor = "Cleaning up temporary files..."
                    DeleteAllVBAFiles(UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY, "*", True)
                    UpdateVersion()
                    goProcess.ProcessMajor = ""
                End If
            End If

            Const SKIPDEBUG As Boolean = False
            ' Startup runs the whole build: the global scripts, the projects, strategies, lists and the rest.
            Dim nCompileType As EldeLin.enuVBACompileProject = EldeLin.enuVBACompileProject.enuCompileAll, sProject As String = String.Empty
            Dim bBuildSuccesful As Boolean, bDebug As Boolean = False, bVBNet As Boolean = False, bForce As Boolean = False
            Dim sErrorList As String
            Dim CriteriaDate As Date = Nothing
            Dim isChanged As Boolean
            Dim gFunctionsChanged As List(Of String)


            ' Used when we compile the globals and modules.  This version is used when we initially load up the scripts on start up
            gFunctionsChanged = Me.GetFunctionsChangedSinceLastBuild(EldeLin.enuVBACompileProject.enuCompileGlobal, msGLOBAL)
            bBuildSuccesful = CompileDLLs(nCompileType, sProject, SKIPDEBUG, bDebug, bVBNet, CriteriaDate, gFunctionsChanged, _
             bForce, isChanged, sErrorList)

            ' This mask must match the one compiled above, so delegates are refreshed for exactly
            ' the projects that were just built.
            Me.UpdateDelegates(nCompileType)

            ' Subscribers are told only after the delegates are updated, so any delegate they
            ' fetch comes from the new build.
            Me.NotifyAllChanges()

            ' A caught, logged error makes this return False.
            Return bBuildSuccesful

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)

        End Try

    End Function

    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sStackInfo As String = String.Empty

        Try
            '- Terminate all child objects (they will be terminating themselves)
            _Terminate()

            ' Empty collections are assigned instead of Nothing, so a GetDelegate or
            ' RemoveVBAScriptNotification call after disposal finds nothing rather than failing.
            mcolVBCompilers = New SortedList(Of String, CVBCompiler)(StringComparer.CurrentCultureIgnoreCase)
            mcolCompileNotification = Nothing

            moListener.Dispose()
            moListener = Nothing
            mcolNotify = New SortedList(Of Integer, EldeLin.IOTVBAScriptNotify)

            '- Destroy this object
            goIDE = Nothing
            Me.mfrmIDE.Dispose()
            Me.mfrmIDE = Nothing

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)

        End Try
    End Sub

    Private Function DumpNotifyObjects() As Boolean
        Dim oCurrentNotify As ICompileNotification

        For Each oCurrentNotify In mcolCompileNotification.Values()
            Dim localoCurrentNotify As EldeLin.CTechnicalFormulaBase = TryCast(oCurrentNotify, EldeLin.CTechnicalFormulaBase)
        Next oCurrentNotify

        Return True
    End Function

    Public Function NumNotifyObjects() As Integer
        Dim sStackInfo As String = String.Empty

        Try
            ' Returns 0 when an error is caught and logged.
            Return mcolCompileNotification.Count()

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

    Public Function NotifyObjectsStackTrace() As String

        Dim sStackInfo As String = String.Empty
        Dim sInfo As String
        Dim oCurrentNotify As ICompileNotification

        Try
            sInfo = ""
            For Each oCurrentNotify In mcolCompileNotification.Values()
                ' Every registered compile notification must be a CPlottableBase. One that is not
                ' makes the cast throw, and the whole dump is lost.
                sInfo &= "--- " & CType(oCurrentNotify, EldeLin.CPlottableBase).Name & "; " & oCurrentNotify.Key() & " ---------------------------------------" & vbNewLine & oCurrentNotify.StackTrace() & vbNewLine & vbNewLine
            Next oCurrentNotify

            Return sInfo

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)

        End Try
    End Function

    Public ReadOnly Property NumCompiledDlls() As Integer
        Get
            Dim sStackInfo As String = String.Empty

            Try
                ' This catch has no filter, so sStackInfo stays empty in the log. The property
                ' returns 0 after an error.
                Return mcolCompiledDlls.Count

            Catch exc As Exception
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
            End Try
        End Get
    End Property

#Region ":IDE Functions:"

    Public Property UpdateDelegatesAndNotifyChanges As Boolean
        Get
            Return mbUpdateDelegatesAndNotifyChanges
        End Get
        Set(ByVal Value As Boolean)
            mbUpdateDelegatesAndNotifyChanges = Value
        End Set
    End Property


    Private Sub mfrmIDE_Compile(sender As Object, nCompileType As EldeLin.enuVBACompileProject, sProject As String, ByVal bForce As Boolean, ByRef sErrors As String) Handles mfrmIDE.Compile
        Dim sStackInfo As String = String.Empty

        Try
            ' Editor builds never run in debug mode. Date.MinValue puts no date limit on the
            ' build.
            Compile(nCompileType, sProject, False, False, False, bForce, Date.MinValue, sErrors)
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, True)
        End Try
    End Sub

    Private Sub mfrmIDE_Delete(ByVal sFileFullPath As String) Handles mfrmIDE.Delete
        '- This routine gets called intercepts scripts about to be deleted.  This routine needs to alert all objects registered for
        '  Needs to ask user if he wants to delete formula
        '  notification (preferably through events) of this change.  As part of the delete, the temporary file needs to also be
        '  removed from the disk
        Dim sStackInfo As String = String.Empty
        Dim oNotify As EldeLin.IOTVBAScriptNotify
        Dim nScriptType As EldeLin.enumVBAScriptType, sProgID As String

        Try

            ' Type and ProgID come from the path and are passed to subscribers after the file
            ' itself is gone.
            nScriptType = DetermineScriptType(sFileFullPath)
            sProgID = GetVBAProgID(sFileFullPath)

            If File.Exists(sFileFullPath) Then
                File.Delete(sFileFullPath)
            End If

            ' Will delete the Win pad file
            Dim sTempFilePath As String = UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY & "\" & Path.GetFileNameWithoutExtension(sFileFullPath) & VBA_EXTENSION
            If File.Exists(sTempFilePath) Then
                File.Delete(sTempFilePath)
            End If

            '- Notification of the incoming change
            For i As EldeLin.enumNotifyPriority = EldeLin.enumNotifyPriority.enuHighest1 To EldeLin.enumNotifyPriority.enuLowest Step -1
                For Each oNotify In mcolNotify.Values
                    If oNotify.VBAScriptNotifyPriority = i Then
                        ' A subscriber must not add or remove notifications during this call,
                        ' because that changes mcolNotify while it is being enumerated. If a
                        ' subscriber throws, the ones after it are skipped.
                        oNotify.VBAScriptDeleted(nScriptType, sProgID)
                    End If
                Next
            Next

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, True)

        End Try

    End Sub

    Public Sub UpdateEditorCollection(ByVal sDllPath As String)
        Dim sStackInfo As String = String.Empty

        Try
            ' The DLL path is passed straight to the editor so that its SDK wrapper shows up in
            ' the editor's collection.
            mfrmIDE.GetEditor.AddSDKWrapperIntoCollection(sDllPath)

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    Public Sub AddVBAScriptNotification(ByVal oNotify As EldeLin.IOTVBAScriptNotify)

        '- Check if they were not already there, back them up to the collection
        '   Note: Not checking for duplicates in case the priorities change
        Dim sStackInfo As String = String.Empty

        Try

            If oNotify IsNot Nothing Then
                ' IDs start at 1, and 0 means not registered. Adding the same object twice stores
                ' it under two IDs, but the object keeps only the newer one, so removing it drops
                ' only that entry. Overflowing Integer throws, and the error is logged without
                ' registering the object.
                mnNotifyUniqueID += 1
                oNotify.VBAScriptNotifyUniqueID = mnNotifyUniqueID
                mcolNotify.Add(oNotify.VBAScriptNotifyUniqueID, oNotify)
            End If

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try

    End Sub

    Public Sub RemoveVBAScriptNotification(ByVal oNotify As EldeLin.IOTVBAScriptNotify)
        Dim sStackInfo As String = String.Empty

        Try

            If mcolNotify Is Nothing Then
                Return
            End If

            ' The lookup uses only the object's current ID; it does not check that the stored
            ' object is the same one. A Nothing argument throws, and the error is logged.
            If mcolNotify.ContainsKey(oNotify.VBAScriptNotifyUniqueID) Then
                mcolNotify.Remove(oNotify.VBAScriptNotifyUniqueID)
                oNotify.VBAScriptNotifyUniqueID = 0
            End If

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try

    End Sub

    Public Sub ShowIDE(ByVal bAuthorizedPro As Boolean) Implements EldeLin.ICIDE.ShowIDE
        Dim sStackInfo As String = String.Empty

        Try

            ' The editor is reinitialized and the file list reloaded only when the window is
            ' hidden. An already visible editor keeps its state, but LoadUI runs every time.
            If Not mfrmIDE.Visible Then
                mfrmIDE.Initialize(bAuthorizedPro)
                mfrmIDE.SetFiles(Me.GetScriptFiles(EldeLin.enumVBAScriptType.enuAny), bAuthorizedPro)
            End If
            mfrmIDE.Show()
            mfrmIDE.LoadUI()

            ' The window is restored before Focus so that a minimized editor actually comes
            ' forward.
            If mfrmIDE.WindowState = FormWindowState.Minimized Then
                mfrmIDE.WindowState = FormWindowState.Normal
            End If

            mfrmIDE.Focus()

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    Public Sub HideIDE() Implements EldeLin.ICIDE.HideIDE
        Dim sStackInfo As String = String.Empty

        Try
            mfrmIDE.Hide()
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    Public Sub SaveIDESettings() Implements EldeLin.ICIDE.SaveIDESettings
        Dim sStackInfo As String = String.Empty

        Try
            mfrmIDE.SaveUI()
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Will basically initialize the edit control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeEditorControl()
        Dim sStackInfo As String = String.Empty

        Try
            mfrmIDE.InitializeEditorControl()

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub

#End Region

#Region ":Internal Compile Routines:"

    ''' <summary>
    ''' Hashtable.Add throws on a duplicate key. There is no Try here, so the exception goes to the
    ''' caller.
    ''' </summary>
    Friend Sub AddCompileNotification(ByVal oNotify As ICompileNotification)
        '- This routine will be called every time an object gets created during a compile
        '- Keep a list of them so that we can notify them when this thing is done compiling
        '- Must be friend as it is needed by the ICompileNotification objects

        mcolCompileNotification.Add(oNotify.Key(), oNotify)
    End Sub

    ''' <summary>
    ''' Removing a key that is not present does nothing.
    ''' </summary>
    Friend Sub RemoveCompileNotification(ByVal oNotify As ICompileNotification)
        '- This routine will be called every time an object gets removed during a subsequent compile (i.e. delete)
        '- Keep a list of them so that we can notify them when this thing is done compiling
        '- Must be friend as it is needed by the ICompileNotification objects

        mcolCompileNotification.Remove(oNotify.Key())
    End Sub

    ''' <summary>
    ''' The first compiled assembly, in mcolVBCompilers key order, that yields a delegate wins.
    ''' Uncompiled compilers are skipped. Nothing is returned when no assembly has the method.
    ''' </summary>
    Friend Function GetDelegate(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As System.Delegate Implements EldeLin.ICIDE.GetDelegate

        Dim vbCompiler As CVBCompiler, delegateNew As System.Delegate

        '- No notifies to add, parse through all the available assemblies, create a new one if needed
        For Each vbCompiler In mcolVBCompilers.Values
            If vbCompiler.Compiled Then
                delegateNew = vbCompiler.GetDelegateFromAssembly(sModuleName, sMethodName, typeDelegate, atParamType, tReturnType)
                If delegateNew IsNot Nothing Then
                    Return delegateNew
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Walks the stack from the throwing frame outward and keeps only the frames before the first
    ''' one whose type lies in this class's namespace. Once a host frame is reached, bFilterOut
    ''' stays False and the loop ends. If the first frame is already host code, the report is empty.
    ''' </summary>
    Friend Sub AddRuntimeError(ByVal sSymbol As String, ByVal sName As String, ByVal oEx As Exception)
        Dim sErrorReport As String = "", i As Integer, oStackTrace As StackTrace, oStackFrame As StackFrame
        Dim bFilterOut As Boolean = True

        '- Bring it back to our picturebox with a delegate call
        Dim lineNumberHashTable As SortedList(Of Integer, Integer)
        Dim lineNumberFromBinary As Integer

        '- Format the error display reporting
        oStackTrace = New StackTrace(oEx, True)
        If moHashNameLineTable.ContainsKey(sName) Then
            lineNumberHashTable = moHashNameLineTable(sName)
        Else
            lineNumberHashTable = New SortedList(Of Integer, Integer)
        End If
        Do While bFilterOut And (i < oStackTrace.FrameCount)
            oStackFrame = oStackTrace.GetFrame(i)
            bFilterOut = bFilterOut And (oStackFrame.GetMethod.ReflectedType.FullName.IndexOf(Me.GetType.Namespace) < 0)
            If bFilterOut Then

                sErrorReport &= sERRORFILENAME & sERRORVALUESEP & " " & sName & sERRORITEMSEP & " "

                ' Convert from the VBABinary file to the VBA file based on the Hash table given
                lineNumberFromBinary = oStackFrame.GetFileLineNumber()
                ' Line numbers with no entry in the map are reported as they are. A script name
                ' with no map gets an empty table, so all its lines are raw.
                If lineNumberHashTable.ContainsKey(lineNumberFromBinary) Then
                    lineNumberFromBinary = lineNumberHashTable(lineNumberFromBinary)
                End If

                ' Each kept frame gives a line such as "FileName: MyInd; Line: 12;  Symbol :X;
                ' <message>". The separators come from the constants that readers of this text
                ' depend on.
                sErrorReport &= sERRORLINE & sERRORVALUESEP & " " & lineNumberFromBinary & sERRORITEMSEP & " "
                sErrorReport &= " Symbol :" & sSymbol & ";  "

                sErrorReport &= oEx.Message & vbCrLf

            End If
            i += 1

        Loop

        ' The report is built on the calling thread and shown on the UI thread. BeginInvoke does
        ' not wait for the display.
        If gfrmThreadSynch.InvokeRequired Then
            gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf DisplayRuntimeError), sErrorReport)

        Else
            DisplayRuntimeError(sErrorReport)

        End If
    End Sub

    Private Sub DisplayRuntimeError(ByVal sStackTrace As String)

        mfrmIDE.SwitchToTab(frmIDE.enuSwitchToTab.enuRuntime)
        mfrmIDE.ShowRuntimeMessage(sStackTrace, True)


    End Sub

#End Region

#Region ":Functions accessible cross-boundaries:"

    Public Function CompileAll(ByVal bDebug As Boolean, ByVal bForce As Boolean) As Boolean

        Dim sStackInfo As String = String.Empty
        Dim errs As String

        Try

            ' Only the indicator project is compiled, with no project name and no date filter.
            ' Compile errors are dropped, and the return value tells the caller whether the build
            ' succeeded.
            CompileAll = Compile(EldeLin.enuVBACompileProject.enuCompileGlobal, "", bDebug, False, False, bForce, Date.MinValue, errs)

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackInfo)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

#End Region

End Class
