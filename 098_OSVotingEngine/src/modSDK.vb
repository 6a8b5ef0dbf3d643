Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSGraphs
Imports OSUtility

Public Module modSDK

    Public gcolAllStops As SortedList
    Friend gcolAllStopsPath As SortedList
    Public gcolAllStopObjects As SortedList(Of String, CPlottableBase)


    Friend gcolAllFilters As SortedList
    Friend gcolAllfiltersPath As SortedList


    Public gcolAllIndicators As SortedList
    Public gcolAllIndicatorsByShortName As SortedList

    Friend gcolAllIndicatorsPath As SortedList
    Public gcolAllIndicatorObjects As SortedList(Of String, EldeLin.CPlottableBase)


    Public gcolAllSystems As SortedList
    Friend gcolAllSystemsPath As SortedList
    Public gcolAllSystemObjects As SortedList(Of String, EldeLin.CPlottableBase)

    'this is set externally and used for initialization purposes
    Private msLogFileName As String
    'the following are used for initializing the strategy blocks
    Public gcolAllStrategyBlocks As SortedList(Of String, String)
    Friend gcolAllStrategyBlocksPath As SortedList(Of String, String)

    'customers that were already prompted for an authorization key
    Private mcolPromptedForKey As New List(Of Integer)


    ''' <summary>
    ''' If set, then when initializing, the SDK DLLs attempt to write to this log file
    ''' </summary>
    ''' <param name="sLogFileName">path of the text file</param>
    ''' <remarks></remarks>
    Public Sub SetLogFileName(ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try

            msLogFileName = sLogFileName

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Used to make sure TLIApplication is available for use by this app
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ValidateTLIIsInstalled()
        Dim sNativeInfo As String = String.Empty
        Try
            'Verify that TLI.TLIApplication is registered
            If OSUtility.modTypeLibUtils.SafeGetObject("", "TLI.TLIApplication") Is Nothing Then
                EldeLin.modOTError.Log("TLI.TLIApplication not found! Can't use VB system libraries!")
                EldeLin.modOTError.CriticalError("TLI.TLIApplication (tlbinfo32.dll) not found! Reinstall the product, or contact technical support!")
            End If
            Exit Sub
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True if the provided file is a .nsl.dll type file
    ''' </summary>
    ''' <param name="sPath">FileToCheck</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsDotNetPlugIn(ByVal sPath As String) As Boolean
        Return (System.IO.Path.GetFileName(sPath).ToUpper.EndsWith(".NSL.DLL"))
    End Function

    ''' <summary>
    ''' A comma separated string of parameter values
    ''' </summary>
    ''' <param name="afParams">System parameters</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function Parameters2String(ByVal afParams() As Single) As String
        Dim sNativeInfo As String = String.Empty
        Try

            Dim sParameter As String
            Dim nIndex As Integer

            sParameter = ""
            If (afParams.GetLength(0) > 0) Then
                For nIndex = 0 To (afParams.GetLength(0) - 1)
                    sParameter = sParameter & afParams(nIndex) & ", "
                Next
                sParameter = Left(sParameter, Len(sParameter) - 2)
            End If

            Return sParameter

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A comma separated string of parameter values
    ''' </summary>
    ''' <param name="oPlottable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Parameters2String(ByVal oPlottable As EldeLin.CPlottableBase) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sParameter As String
            Dim nIndex As Integer

            sParameter = ""
            If (oPlottable.NumParameters > 0) Then
                For nIndex = 0 To (oPlottable.NumParameters - 1)
                    sParameter = sParameter & oPlottable.ParameterValue(nIndex) & ", "
                Next
                sParameter = Left(sParameter, Len(sParameter) - 2)
            End If

            Return sParameter

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    Friend Sub AddVBAScript(ByVal nType As EldeLin.enumVBAScriptType, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colObjects As SortedList(Of String, EldeLin.CPlottableBase), ByVal sVBAProgIDPrefix As String)

        Dim sScripts() As String
        Dim nIndex As Integer
        Dim oPlottable As EldeLin.CPlottableBase
        Dim sProgID As String
        Dim sKey As String

        sScripts = OSVBA.CIDE.GetScriptFiles(nType)

        For nIndex = 0 To sScripts.Length - 1

            sProgID = sVBAProgIDPrefix & System.IO.Path.GetFileNameWithoutExtension(sScripts(nIndex))

            If Not colVBAPaths.Contains(sProgID) Then
                colVBAPaths.Add(sProgID, sScripts(nIndex))
            End If

            oPlottable = CVotingEngineLib.CreatePlottableObject(sScripts(nIndex), sProgID)

            'For indicators the name is the short name
            If (nType = enumVBAScriptType.enuIndicator) Then
                sKey = oPlottable.ShortName
            Else
                sKey = oPlottable.Name
            End If

            If colVBAObjects.ContainsKey(sKey) = False Then colVBAObjects.Add(sKey, sProgID)

            If colObjects IsNot Nothing Then
                If colObjects.ContainsKey(sKey) = False Then
                    colObjects.Add(sKey, oPlottable)
                Else
                    oPlottable.Dispose()
                End If
            End If

        Next

    End Sub


    Friend Sub DeleteVBAScript(ByVal sProgId As String, ByVal colVBAObjects As SortedList, ByVal colVBAPaths As SortedList, ByVal colActualObjects As SortedList(Of String, EldeLin.CPlottableBase))

        Dim sKey As String

        sKey = ""
        If colVBAObjects.ContainsValue(sProgId) Then
            sKey = colVBAObjects.GetKey(colVBAObjects.IndexOfValue(sProgId))
            colVBAObjects.Remove(sKey)
            colVBAPaths.Remove(sProgId)

            If colActualObjects IsNot Nothing Then
                colActualObjects.Item(sKey).Dispose()
                colActualObjects.Remove(sKey)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads base and user defined indicators
    ''' </summary>
    ''' <param name="sAppPath">SDK location</param>
    ''' <param name="colPaths">Out parameter for the paths used</param>
    ''' <remarks></remarks>
    Public Sub InitializeIndicators(ByVal sAppPath As String, ByVal colPaths As SortedList)

        Dim oLibrary As EldeLin.CLibraryBase
        Dim sNativeInfo As String = String.Empty
        Try

            gcolAllIndicators = New SortedList(New CaseInsensitiveComparer)
            gcolAllIndicatorsByShortName = New SortedList(New CaseInsensitiveComparer)
            gcolAllIndicatorsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllIndicatorObjects = New SortedList(Of String, EldeLin.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

            'Default indicators
            'we need to get a reference to the library first, so that we can assign it each indicator.Library
            'this reference is consumed in InitializeIndicatorsByDllPath
            oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sAppPath & "\Dlls\OSIndicators.dll")

            InitializeIndicatorsByDllPath(sAppPath & "\Dlls\OSIndicators.dll", oLibrary, False, False)
            If gcolAllIndicators.Count = 0 Then EldeLin.modOTError.CriticalError(EldeLin.modLocalize.TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\OSIndicators.dll") & "Reinstall the product, or contact technical support.")
            'Plugin Indicators
            InitializeIndicatorsByPath(modAppUtils.UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False, False)

            'SDK indicators
            InitializeIndicatorsByPath(modAppUtils.UserAppPath, modAppUtils.UserAppPath & "\SDK\", "*.nsl*", colPaths, True, True)


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Initializes all indicators found in the specified path
    ''' </summary>
    ''' <param name="sDir">Directory to look in</param>
    ''' <param name="sFile">Files to look at</param>
    ''' <param name="colPaths">Out parameter for the indicators and the path they were found in</param>
    ''' <param name="bGenerateWrapper">bool whether this folder is for generating wrappers (in the sdk folder)</param>
    ''' <remarks></remarks>
    Friend Sub InitializeIndicatorsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bGenerateWrapper As Boolean, ByVal bSDK As Boolean)

        Dim oLibrary As EldeLin.CLibraryBase
        Dim sPath As String
        Dim sExt As String
        Dim nNumObjects As Integer
        Dim bExcluded As Boolean
        Dim bIncluded As Boolean

        If System.IO.Directory.Exists(sDir) Then

            'enumerate the DLLs only
            sPath = Dir(sDir & sFile, FileAttribute.Normal)

            bExcluded = (ExcludeMZ1(sDir, sPath, colPaths, True, False))

            Do While Len(sPath) > 0

                bIncluded = True
                If StrComp(sPath, "BrisaNex.nsl.dll", CompareMethod.Text) = 0 Then
                    bIncluded = Not bExcluded
                End If

                If bIncluded Then
                    If bSDK Then
                        'Check if it is in the sdk folder, that it needs a key to access.
                        bIncluded = SDKAuthorized(sDir, sPath)
                    End If
                End If

                If bIncluded Then

                    sExt = System.IO.Path.GetExtension(sPath)

                    If StrComp(sExt, ".DLL", CompareMethod.Text) = 0 Or StrComp(sExt, ".nsl", CompareMethod.Text) = 0 Then
                        'we need to get a reference to the library first, so that we can assign it each indicator.Library
                        'this reference is consumed in InitializeIndicatorsByDllPath
                        oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sDir & sPath)
                        nNumObjects = InitializeIndicatorsByDllPath(sDir & sPath, oLibrary, bGenerateWrapper, True)

                        If nNumObjects >= 0 Then
                            If colPaths.ContainsKey(sPath) Then
                                colPaths(sPath) = CInt(colPaths.Item(sPath)) + nNumObjects
                            Else
                                colPaths.Add(sPath, nNumObjects)
                            End If
                        Else
                            File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                        End If
                    End If
                End If

                sPath = Dir()

                bExcluded = (ExcludeMZ1(sDir, sPath, colPaths, True, False))

            Loop 'on no more path

        End If

    End Sub

    ''' <summary>
    ''' Initializes all indicators found in the specified .dll
    ''' </summary>
    ''' <param name="sPath">Path of the .dll which contains the indicators</param>
    ''' <returns>Number of indicators</returns>
    ''' <remarks></remarks>
    Private Function InitializeIndicatorsByDllPath(ByVal sPath As String, ByVal oLibrary As EldeLin.CLibraryBase, ByVal bGenerateWrapper As Boolean, ByVal bAuthorize As Boolean) As Integer

        Dim sProgIDs() As String
        Dim nIndex As Int16
        Dim nNumEnabled As Integer
        Dim oIndicator As EldeLin.CIndicatorBase
        Dim nCustomer As Integer
        Dim dDllModified As Date
        Dim bExcludeMZ1 As Boolean
        Dim sFile As String

        'ignore TLS, you are fast enough :)
        If OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CIndicatorBase), sProgIDs, nIndex) Then

            dDllModified = System.IO.File.GetLastWriteTime(sPath)

            'Ok, now, this only registers indicators... does not touch that which will be used down the line
            'this is going to cause problems down the line
            'why not run the ValidateClass method of TLI before puffing an instance of the thing?

            For nIndex = 0 To nIndex - 1

                oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, sProgIDs(nIndex))

                oIndicator.Library = oLibrary

                'this whole business on security should better live inside CVotingEngineLib
                If bAuthorize Then
                    nCustomer = oIndicator.LibraryID
                    If Not goSecurity.AuthorizedSystem(nCustomer) Then
                        If Not mcolPromptedForKey.Contains(nCustomer) Then
                            goSecurity.SystemsAuthorization(oLibrary, nCustomer, sPath)
                            mcolPromptedForKey.Add(nCustomer)
                        End If
                    End If
                End If

                'for now, load the second money-zone only if the user is authorized to see it based on security
                sFile = System.IO.Path.GetFileName(sPath)

                If StrComp(sFile, "BrisaNexTwo.nsl.dll", CompareMethod.Text) = 0 Then
                    If goSecurity.AuthorizedMoneyZone2() = False Then
                        Continue For
                    Else
                        If bExcludeMZ1 = False Then
                            ExcludeMZ1(Path.GetDirectoryName(sPath), sFile, Nothing, True, False)
                            bExcludeMZ1 = True
                        End If
                    End If
                End If

                If StrComp(Trim(oIndicator.Name), oIndicator.Name, CompareMethod.Text) <> 0 Then
                    'ERROR, indicator name cannot contain white space
                    EldeLin.modOTError.Log(EldeLin.modLocalize.TL("Indicator name cannot contain white space. Indicator '%1', defined in %2, is not valid!", oIndicator.Name, sProgIDs(nIndex)))
                    oIndicator.Dispose()
                ElseIf Err.Number = 0 Then
                    'ERROR, indicator name cannot be "Indicator"
                    If StrComp(oIndicator.Name, "Indicator", CompareMethod.Text) = 0 Or StrComp(oIndicator.Name, "Float", CompareMethod.Text) = 0 Then
                        EldeLin.modOTError.Log(EldeLin.modLocalize.TL("Indicator '%1', defined in %2, is not valid! 'Indicator', and 'Float' are reserved indicator names.", oIndicator.Name, sProgIDs(nIndex)))
                        oIndicator.Dispose()
                    ElseIf gcolAllIndicators.Contains(oIndicator.Name) Then
                        'ERROR, indicator name cannot appear twice
                        EldeLin.modOTError.Log(EldeLin.modLocalize.TL("Indicator name is not unique! Indicator '%1' is defined in: %2 and in %3", oIndicator.Name, gcolAllIndicators(oIndicator.Name), sProgIDs(nIndex)))
                        oIndicator.Dispose()
                    Else
                        gcolAllIndicators.Add(oIndicator.Name, sProgIDs(nIndex))
                        If Not gcolAllIndicatorsByShortName.ContainsKey(oIndicator.ShortName) Then
                            gcolAllIndicatorsByShortName.Add(oIndicator.ShortName, sProgIDs(nIndex))
                        End If
                        gcolAllIndicatorsPath.Add(sProgIDs(nIndex), sPath)
                        gcolAllIndicatorObjects.Add(oIndicator.Name, oIndicator)
                        If oIndicator.Proprietary = False Then nNumEnabled = nNumEnabled + 1
                        If bGenerateWrapper Then AddSDKWrapper(oIndicator, sProgIDs(nIndex), dDllModified)
                    End If
                Else
                    Err.Clear()
                End If

            Next

        Else

            Return -1

        End If

        If nNumEnabled > 0 Then EldeLin.modOTError.Log(sPath & ": ".PadRight(55) & EldeLin.modLocalize.TL("indicator-plugins: ").PadRight(25) & nNumEnabled)
        Return sProgIDs.Length

    End Function

    Friend Sub TerminateIndicators()

        If gcolAllIndicatorObjects IsNot Nothing Then
            For Each oPlottable As CIndicatorBase In gcolAllIndicatorObjects.Values
                oPlottable.Dispose()
            Next
        End If

        gcolAllIndicatorObjects = New SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

    End Sub

    Private Sub AddSDKWrapper(ByVal oIndicator As EldeLin.CIndicatorBase, ByVal sProgID As String, ByVal dDllModified As Date)

        Dim oWrapper As OSVBA.CCreateWrapper

        oWrapper = OSVBA.CCreateWrapper.GetInstance
        oWrapper.Init(oIndicator, sProgID)
        oWrapper.GenerateWrapper()
        OSVBA.modSDKWrapper.AddToModule(oWrapper.GetWrapper, sProgID, dDllModified)

    End Sub

    ''' <summary>
    ''' Loads base and user defined stops
    ''' </summary>
    ''' <param name="sAppPath">SDK location</param>
    ''' <param name="colPaths">Out parameter for the paths used</param>
    ''' <remarks></remarks>
    Public Sub InitializeStops(ByVal sAppPath As String, ByVal colPaths As SortedList)

        Dim oLibrary As EldeLin.CLibraryBase
        Dim sNativeInfo As String = String.Empty
        Try

            gcolAllStops = New SortedList(New CaseInsensitiveComparer)
            gcolAllStopsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllStopObjects = New SortedList(Of String, EldeLin.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

            'Default Stops
            'we need to get a reference to the library first, so that we can assign it each stop.Library
            'this reference is consumed in InitializeStopsByDllPath
            oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sAppPath & "\Dlls\OSStops.dll")
            InitializeStopsByDllPath(sAppPath & "\Dlls\OSStops.dll", oLibrary)
            If gcolAllStops.Count = 0 Then EldeLin.modOTError.CriticalError(EldeLin.modLocalize.TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\OSStops.dll") & "Reinstall the product, or contact technical support.")

            'Plugin Stops
            InitializeStopsByPath(modAppUtils.UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False)

            'SDK stops
            InitializeStopsByPath(modAppUtils.UserAppPath, modAppUtils.UserAppPath & "\SDK\", "*.nsl*", colPaths, True)

            Exit Sub
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Initializes all Stops found in the specified path
    ''' </summary>
    ''' <param name="sDir">Directory to look in</param>
    ''' <param name="sFile">Files to look at</param>
    ''' <param name="colPaths">Out parameter for the Stops and the path they were found in</param>
    ''' <remarks></remarks>
    Private Sub InitializeStopsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bSDK As Boolean)

        Dim sPath As String
        Dim sExt As String
        Dim nNumObjects As Integer
        Dim oLibrary As EldeLin.CLibraryBase
        Dim bAuthorized As Boolean

        If System.IO.Directory.Exists(sDir) Then

            'enumerate the DLLs only
            sPath = Dir(sDir & sFile, FileAttribute.Normal)

            Do While Len(sPath) > 0

                bAuthorized = True
                If bSDK Then bAuthorized = (SDKAuthorized(sDir, sPath))

                sExt = System.IO.Path.GetExtension(sPath)

                If bAuthorized Then

                    If StrComp(sExt, ".DLL", CompareMethod.Text) = 0 Or StrComp(sExt, ".nsl", CompareMethod.Text) = 0 Then
                        'we need to get a reference to the library first, so that we can assign it each stop.Library
                        'this reference is consumed in InitializeStopsByDllPath
                        oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sDir & sPath)

                        nNumObjects = InitializeStopsByDllPath(sDir & sPath, oLibrary)

                        If nNumObjects >= 0 Then
                            If colPaths.ContainsKey(sPath) Then
                                colPaths(sPath) = CInt(colPaths.Item(sPath)) + nNumObjects
                            Else
                                colPaths.Add(sPath, nNumObjects)
                            End If
                        Else
                            File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                        End If
                    End If
                End If

                sPath = Dir()

            Loop 'on no more path

        End If

    End Sub


    ''' <summary>
    ''' initializes all stops in a strategy .dll
    ''' </summary>
    ''' <param name="sPath">path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InitializeStopsByDllPath(ByVal sPath As String, ByVal oLibrary As EldeLin.CLibraryBase) As Integer

        Dim sProgIDs() As String
        Dim nIndex As Int16
        Dim oStop As EldeLin.CStopBase
        Dim nNumEnabled As Integer

        'ignore TLS, you are fast enough :)
        If OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CStopBase), sProgIDs, nIndex) Then

            'Ok, now, this only registers Stops... does not touch that which will be used down the line
            'this is going to cause problems down the line
            'why not run the ValidateClass method of TLI before puffing an instance of the thing?

            For nIndex = 0 To nIndex - 1

                oStop = CVotingEngineLib.CreatePlottableObject(sPath, sProgIDs(nIndex))
                oStop.Library = oLibrary

                If gcolAllStops.Contains(oStop.Name) Then
                    'ERROR, stop name cannot appear twice
                    EldeLin.modOTError.Log(EldeLin.modLocalize.TL("Stop name is not unique! Stop '%1' is defined in: %2 and in %3", oStop.Name, gcolAllStops(oStop.Name), sProgIDs(nIndex)))
                    MsgBox(EldeLin.modLocalize.TL("Stop name is not unique! Stop '%1' is defined in:\n- %2 \n\tand in \n- %3", oStop.Name, gcolAllStops(oStop.Name), sProgIDs(nIndex)), MsgBoxStyle.Exclamation, "Duplicate Stop")
                    oStop.Dispose()
                Else
                    gcolAllStops.Add(oStop.Name, sProgIDs(nIndex))
                    gcolAllStopsPath.Add(sProgIDs(nIndex), sPath)
                    gcolAllStopObjects.Add(oStop.Name, oStop)
                    If oStop.Proprietary = False Then nNumEnabled = nNumEnabled + 1
                End If

            Next

        Else


            Return -1

        End If

        If nNumEnabled > 0 Then EldeLin.modOTError.Log(sPath & ": ".PadRight(55) & EldeLin.modLocalize.TL("stop-plugins: ").PadRight(25) & nNumEnabled)
        Return sProgIDs.Length

    End Function

    Friend Sub TerminateStops()

        If gcolAllStopObjects IsNot Nothing Then
            For Each oPlottable As CStopBase In gcolAllStopObjects.Values
                oPlottable.Dispose()
            Next
        End If

        gcolAllStopObjects = New SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

    End Sub

    ''' <summary>
    ''' Loads all user defined filters
    ''' </summary>
    ''' <param name="sAppPath">SDK location</param>
    ''' <param name="colPaths">Out parameter for the paths used</param>
    ''' <remarks></remarks>
    Public Sub InitializeFilters(ByVal sAppPath As String, ByVal colPaths As SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            gcolAllFilters = New SortedList(New CaseInsensitiveComparer)
            gcolAllfiltersPath = New SortedList(New CaseInsensitiveComparer)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads base and user defined systems
    ''' </summary>
    ''' <param name="sAppPath">SDK location</param>
    ''' <param name="colPaths">Out parameter for the paths used</param>
    ''' <remarks></remarks>
    Public Sub InitializeSystems(ByVal sAppPath As String, ByVal colPaths As SortedList)

        Dim oLibrary As EldeLin.CLibraryBase
        Dim sNativeInfo As String = String.Empty
        Try

            gcolAllSystems = New SortedList(New CaseInsensitiveComparer)
            gcolAllSystemsPath = New SortedList(New CaseInsensitiveComparer)
            gcolAllSystemObjects = New SortedList(Of String, EldeLin.CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

            'Default systems
            'we need to get a reference to the library first, so that we can assign it each system.Library
            'this reference is consumed in InitializeSystemsByDllPath
            oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sAppPath & "\Dlls\WelmeLor.dll")
            InitializeSystemsByDllPath(sAppPath & "\Dlls\WelmeLor.dll", oLibrary, False)
            If gcolAllSystems.Count = 0 Then EldeLin.modOTError.CriticalError(EldeLin.modLocalize.TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\WelmeLor.dll") & "Reinstall the product, or contact technical support.")
            'Plugin systems
            InitializeSystemsByPath(modAppUtils.UserAppPath, sAppPath & "\Plugins\", "*.nsl*", colPaths, False)

            'SDK systems
            InitializeSystemsByPath(modAppUtils.UserAppPath, modAppUtils.UserAppPath & "\SDK\", "*.nsl*", colPaths, True)


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Initializes all systems found in the specified path
    ''' </summary>
    ''' <param name="sDir">Directory to look in</param>
    ''' <param name="sFile">Files to look at</param>
    ''' <param name="colPaths">Out parameter for the systems and the path they were found in</param>
    ''' <remarks></remarks>
    Public Sub InitializeSystemsByPath(ByVal sAppPath As String, ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList, ByVal bSDK As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oLibrary As EldeLin.CLibraryBase

            Dim nNumObjects As Integer
            Dim sPath As String
            Dim sExt As String
            Dim bExcluded As Boolean

            If Not System.IO.Directory.Exists(sDir) Then Exit Sub

            'enumerate the DLLs only
            sPath = Dir(sDir & sFile, FileAttribute.Normal)

            Do While Len(sPath) > 0

                bExcluded = False
                If bSDK Then bExcluded = (Not (SDKAuthorized(sDir, sPath)))

                If Not (bExcluded) Then

                    sExt = System.IO.Path.GetExtension(sPath)

                    If StrComp(sExt, ".DLL", CompareMethod.Text) = 0 Or StrComp(sExt, ".nsl", CompareMethod.Text) = 0 Then

                        'we need to get a reference to the library first, so that we can assign it each system.Library
                        'this reference is consumed in InitializeSystemsByDllPath
                        oLibrary = GetLibraryByPath(modAppUtils.UserAppPath, sDir & sPath)

                        nNumObjects = InitializeSystemsByDllPath(sDir & sPath, oLibrary, True)

                        If nNumObjects >= 0 Then
                            If colPaths.ContainsKey(sPath) Then
                                colPaths(sPath) = CInt(colPaths.Item(sPath)) + nNumObjects
                            Else
                                colPaths.Add(sPath, nNumObjects)
                            End If
                        Else
                            File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                        End If

                    End If

                End If

                sPath = Dir()

            Loop 'on no more path
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Function ExcludeMZ1(ByVal sDir As String, ByVal sPath As String, ByRef colPaths As SortedList, ByVal bIndicator As Boolean, ByVal bSystem As Boolean) As Boolean
        'This is for getting rid of MoneyZone one and only using 2, for indicators and systems, if you are authorized

        If StrComp(sPath, "BrisaNexTwo.nsl.dll", CompareMethod.Text) = 0 Then
            If goSecurity.AuthorizedMoneyZone2() Then
                If colPaths IsNot Nothing Then
                    If colPaths.Contains("BrisaNex.nsl.dll") Then
                        'Don't add to the colPaths
                        colPaths.Remove("BrisaNex.nsl.dll")
                    Else
                        'It's already been removed so go to the next loop.
                        Return True
                    End If
                End If

                If bIndicator Then
                    'Remove the files
                    RemoveLoadedIndicatorFromCollections(sDir & "\BrisaNex" & ".nsl.dll")
                ElseIf bSystem Then
                    'Remove the loadedsystems
                    RemoveLoadedSystemsFromCollections(sDir & "\BrisaNex" & ".nsl.dll")
                End If
            End If
        End If

        Return False

    End Function

    Private Function SDKAuthorized(ByVal sDir As String, ByVal sPath As String) As Boolean

        Try
            'If it is in the sdk folder, we need to check the authorization code of the plugin.
            Return CType(Activator.CreateInstanceFrom(sDir & sPath, sPath.Substring(0, sPath.IndexOf(".")) & ".CAuthorize").Unwrap(), ISDKAuthorize).Authorized(goSecurity.CustomerNumber)
        Catch ex As Exception
            Return True
        End Try

    End Function

    Private Sub RemoveLoadedIndicatorFromCollections(ByVal sPath As String)
        'Has to be put on the loading, or else the add code will throw an already registered error.
        Try
            Dim oIndicator As EldeLin.CIndicatorBase
            Dim oRegistered As EldeLin.CPlottableBase = Nothing
            Dim sProgIDs() As String
            Dim nIndex As Int16
            Dim nLoop As Integer

            If OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CIndicatorBase), sProgIDs, nIndex) Then
                For nLoop = 0 To nIndex - 1
                    oIndicator = CVotingEngineLib.CreatePlottableObject(sPath, sProgIDs(nLoop))
                    gcolAllIndicators.Remove(oIndicator.Name)
                    If gcolAllIndicatorsByShortName.ContainsKey(oIndicator.ShortName) AndAlso StrComp(CStr(gcolAllIndicatorsByShortName(oIndicator.ShortName)), sProgIDs(nLoop), CompareMethod.Text) = 0 Then
                        gcolAllIndicatorsByShortName.Remove(oIndicator.ShortName)
                    End If
                    gcolAllIndicatorsPath.Remove(sProgIDs(nLoop))
                    If gcolAllIndicatorObjects.TryGetValue(oIndicator.Name, oRegistered) Then oRegistered.Dispose()
                    gcolAllIndicatorObjects.Remove(oIndicator.Name)
                    oIndicator.Dispose()
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub RemoveLoadedSystemsFromCollections(ByVal sPath As String)
        'Has to be put on the loading, or else the add code will throw an already registered error.
        Try
            Dim oSystem As EldeLin.CSystemBase
            Dim oRegistered As EldeLin.CPlottableBase = Nothing
            Dim sProgIDs() As String
            Dim nIndex As Int16
            Dim nLoop As Integer

            If OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CSystemBase), sProgIDs, nIndex) Then
                For nLoop = 0 To nIndex - 1
                    oSystem = CVotingEngineLib.CreatePlottableObject(sPath, sProgIDs(nLoop))
                    gcolAllSystems.Remove(oSystem.ShortName)
                    gcolAllSystemsPath.Remove(sProgIDs(nLoop))
                    If gcolAllSystemObjects.TryGetValue(oSystem.ShortName, oRegistered) Then oRegistered.Dispose()
                    gcolAllSystemObjects.Remove(oSystem.ShortName)
                    oSystem.Dispose()
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Initializes all systems found in a .dll
    ''' </summary>
    ''' <param name="sPath">path</param>
    ''' <returns>number of original systems</returns>
    ''' <remarks></remarks>
    Public Function InitializeSystemsByDllPath(ByVal sPath As String, ByVal oLibrary As EldeLin.CLibraryBase, ByVal bAuthorize As Boolean) As Integer

        Dim sSystems() As String
        Dim nIndex As Int16
        Dim oSystem As EldeLin.CSystemBase
        Dim nNumEnabled As Integer
        Dim nCustomer As Integer
        Dim sNativeInfo As String = String.Empty

        Try

            If OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CSystemBase), sSystems, nIndex) Then

                For nIndex = 0 To nIndex - 1

                    oSystem = CVotingEngineLib.CreatePlottableObject(sPath, sSystems(nIndex))
                    oSystem.Library = oLibrary

                    If bAuthorize Then
                        nCustomer = oSystem.LibraryID
                        If Not goSecurity.AuthorizedSystem(nCustomer) Then
                            If Not mcolPromptedForKey.Contains(nCustomer) Then
                                goSecurity.SystemsAuthorization(oLibrary, nCustomer, sPath)
                                mcolPromptedForKey.Add(nCustomer)
                            End If
                        End If
                    End If

                    If gcolAllSystems.Contains(CType(oSystem, EldeLin.CPlottableBase).ShortName) Then
                        'ERROR, system name cannot appear twice
                        EldeLin.modOTError.Log(EldeLin.modLocalize.TL("System name is not unique! System '%1' is defined in: %2 and in %3", oSystem.ShortName, gcolAllSystems(oSystem.ShortName), sSystems(nIndex)))
                        oSystem.Dispose()
                    Else
                        gcolAllSystems.Add(oSystem.ShortName, sSystems(nIndex))
                        gcolAllSystemsPath.Add(sSystems(nIndex), sPath)
                        gcolAllSystemObjects.Add(oSystem.ShortName, oSystem)
                        If oSystem.Proprietary = False Then nNumEnabled = nNumEnabled + 1
                    End If

                Next

            Else
                Return -1
            End If

            If nNumEnabled > 0 Then EldeLin.modOTError.Log(sPath & ": ".PadRight(55) & EldeLin.modLocalize.TL("system-plugins: ").PadRight(25) & nNumEnabled)

            Return sSystems.Length

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Private Function GetLibraryByPath(ByVal sAppPath As String, ByVal sPath As String) As EldeLin.CLibraryBase
        Dim oLib As EldeLin.CLibraryBase
        Dim sKeys() As String
        Dim nIndex As Int16

        OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CLibraryBase), sKeys, nIndex)

        If nIndex > 0 Then
            'bind it to the first entry found
            oLib = CType(Activator.CreateInstanceFrom(sPath, sKeys(0)).Unwrap(), EldeLin.CLibraryBase)
            oLib.AppPath = sAppPath
            oLib.InitError(sAppPath, msLogFileName)

            Return oLib
        Else
            Return Nothing
        End If

    End Function

    Friend Sub TerminateSystems()

        If gcolAllSystemObjects IsNot Nothing Then
            For Each oPlottable As CSystemBase In gcolAllSystemObjects.Values
                oPlottable.Dispose()
            Next
        End If

        gcolAllSystemObjects = New SortedList(Of String, CPlottableBase)(StringComparer.CurrentCultureIgnoreCase)

    End Sub


    ''' <summary>
    ''' Given a progID and its type return the name of the object as specified by the NSL
    ''' </summary>
    ''' <param name="sProgId">ProgID</param>
    ''' <param name="nType">Type</param>
    ''' <param name="bFound">[Out] True if PorgId & Type successfully located</param>
    ''' <returns>the name of the object</returns>
    ''' <remarks></remarks>
    Public Function GetNameFromProgId(ByVal sProgId As String, ByVal nType As EldeLin.enuPlotType, ByRef bFound As Boolean) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sKey As String

            sKey = Nothing

            bFound = False

            Select Case nType

                Case EldeLin.enuPlotType.enuPlotTypeIndicator

                    If gcolAllIndicators.ContainsValue(sProgId) Then
                        sKey = gcolAllIndicators.GetKey(gcolAllIndicators.IndexOfValue(sProgId))
                        bFound = True
                    End If

                Case EldeLin.enuPlotType.enuPlotTypeSystem

                    If gcolAllSystems.ContainsValue(sProgId) Then
                        sKey = gcolAllSystems.GetKey(gcolAllSystems.IndexOfValue(sProgId))
                        bFound = True
                    End If

            End Select

            Return sKey

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Given a name and its type return the ProgID
    ''' </summary>
    ''' <param name="sName">Name</param>
    ''' <param name="nType">Type</param>
    ''' <param name="bFound">[Out] True if the name/type was found </param>
    ''' <returns>Progid</returns>
    ''' <remarks></remarks>
    Public Function GetProgIDFromName(ByVal sName As String, ByVal nType As EldeLin.enuPlotType, ByRef bFound As Boolean) As String
        Dim sNativeInfo As String = String.Empty
        Try

            Dim sKey As String

            sKey = Nothing

            bFound = False

            Select Case nType

                Case EldeLin.enuPlotType.enuPlotTypeIndicator

                    If gcolAllIndicators.ContainsKey(sName) Then
                        sKey = gcolAllIndicators.Item(sName)
                        bFound = True
                    End If

                Case EldeLin.enuPlotType.enuPlotTypeSystem

                    If gcolAllSystems.ContainsKey(sName) Then
                        sKey = gcolAllSystems.Item(sName)
                        bFound = True
                    End If

            End Select

            Return sKey

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads all strategyblocks (indicators/filters/stops/systems) for Quickplot
    ''' </summary>
    ''' <param name="sAppPath">SDK location</param>
    ''' <param name="colPaths">Out parameter for the paths used</param>
    ''' <remarks></remarks>
    Public Sub InitializeStrategyBlocks(ByVal sAppPath As String, ByVal colPaths As SortedList)

        Dim sNativeInfo As String = String.Empty
        Try
            Dim sDir As String
            Dim sFile As String

            gcolAllStrategyBlocks = New SortedList(Of String, String)
            gcolAllStrategyBlocksPath = New SortedList(Of String, String)

            'Default strategyblocks
            InitializeStrategyBlocksByDllPath(sAppPath & "\Dlls\OSVotingEngine.dll")
            If gcolAllStrategyBlocks.Count = 0 Then EldeLin.modOTError.CriticalError(EldeLin.modLocalize.TL("The installation is corrupt! %1 is missing or not properly registered. ", sAppPath & "\Dlls\OSVotingEngine.dll") & "Reinstall the product, or contact technical support.")

            'Plugin strategyblocks
            sDir = sAppPath & "\Plugins\"
            sFile = "*.nsl*"
            InitializeStrategyBlocksByPath(sDir, sFile, colPaths)

            sDir = modAppUtils.UserAppPath & "\SDK\"
            InitializeStrategyBlocksByPath(sDir, sFile, colPaths)

            Exit Sub
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Initializes all Strategy Blocks found in the specified path
    ''' </summary>
    ''' <param name="sDir">Directory to look in</param>
    ''' <param name="sFile">Files to look at</param>
    ''' <param name="colPaths">Out parameter for the systems and the path they were found in</param>
    ''' <remarks></remarks>
    Private Sub InitializeStrategyBlocksByPath(ByVal sDir As String, ByVal sFile As String, ByVal colPaths As SortedList)

        Dim sPath As String
        Dim sExt As String
        Dim nNumObjects As Integer

        If Not System.IO.Directory.Exists(sDir) Then Exit Sub

        'enumerate the DLLs only
        sPath = Dir(sDir & sFile, FileAttribute.Normal)

        Do While Len(sPath) > 0

            sExt = System.IO.Path.GetExtension(sPath)

            If StrComp(sExt, ".DLL", CompareMethod.Text) = 0 Or StrComp(sExt, ".nsl", CompareMethod.Text) = 0 Then
                nNumObjects = InitializeStrategyBlocksByDllPath(sDir & sPath)
                If nNumObjects >= 0 Then
                    If colPaths.ContainsKey(sPath) Then
                        colPaths(sPath) = CInt(colPaths.Item(sPath)) + nNumObjects
                    Else
                        colPaths.Add(sPath, nNumObjects)
                    End If
                Else
                    File.Move(sDir & sPath, sDir & sPath & ".IncompatibleVersion")
                End If
            End If

            sPath = Dir()

        Loop 'on no more path

    End Sub


    ''' <summary>
    ''' Initializes all StrategyBlocks found in a .dll
    ''' </summary>
    ''' <param name="sPath">path</param>
    ''' <returns>number of original StrategyBlocks</returns>
    ''' <remarks></remarks>
    Private Function InitializeStrategyBlocksByDllPath(ByVal sPath As String) As Integer

        Dim oStrategyBlock As EldeLin.CStrategyBlockBase
        Dim sProgIDs() As String
        Dim nNumEnabled As Integer
        Dim nIndex As Int16

        If Not OSUtility.modTypeLibUtils.GetObjectsByBaseTypeNET(sPath, GetType(EldeLin.CStrategyBlockBase), sProgIDs, nIndex) Then
            Return -1
        Else
            For nNumEnabled = 0 To nIndex - 1

                oStrategyBlock = CVotingEngineLib.CreateStrategyBlock(sPath, sProgIDs(nNumEnabled))

                If gcolAllStrategyBlocks.ContainsKey(oStrategyBlock.Name) Then
                    'ERROR, StrategyBlock name cannot appear twice
                    EldeLin.modOTError.Log(EldeLin.modLocalize.TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in: %2 and in %3", oStrategyBlock.Name, gcolAllStrategyBlocks(oStrategyBlock.Name), sProgIDs(nNumEnabled)))
                    MsgBox(EldeLin.modLocalize.TL("StrategyBlock name is not unique! StrategyBlock '%1' is defined in:\n- %2 \n\tand in \n- %3", oStrategyBlock.Name, gcolAllStrategyBlocks(oStrategyBlock.Name), sProgIDs(nNumEnabled)), MsgBoxStyle.Exclamation, "Duplicate StrategyBlock")
                Else
                    gcolAllStrategyBlocks.Add(oStrategyBlock.Name, sProgIDs(nNumEnabled))
                    gcolAllStrategyBlocksPath.Add(sProgIDs(nNumEnabled), sPath)
                End If
            Next nNumEnabled
        End If

        If nNumEnabled > 0 Then EldeLin.modOTError.Log(sPath & ": ".PadRight(55) & EldeLin.modLocalize.TL("stategyblock-plugins: ").PadRight(25) & nNumEnabled)

        ' The count found: a plug-in without strategy blocks leaves sProgIDs unset.
        Return nIndex

    End Function

    ''' <summary>
    ''' Moves the old version setting to the strategy version and stores the current version
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateVersion(ByRef oIni As CIni)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sOldSDKVersion As String

            sOldSDKVersion = oIni.LoadData("Default", "Version", "")
            If oIni.LoadData("General", "StrategyVersion", "") = "" Then
                oIni.SaveData("General", "StrategyVersion", sOldSDKVersion)
                oIni.SaveData("Default", "Version", "2005 R1")
            Else
                oIni.SaveData("Default", "Version", "2005 R1")
            End If

            Exit Sub
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

End Module
