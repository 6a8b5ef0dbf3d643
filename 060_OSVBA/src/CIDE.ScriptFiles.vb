Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSEditor
Imports OSIndicators
Imports OSLanguage
Imports OSUtility
Imports AlbeRo

Partial Public Class CIDE

#Region "Constants"

#End Region

#Region "Public Shared Functions"
#Region "GetVBAProgID(string)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the complete VBA prog ID.
    ''' </summary>
    ''' <param name="sPath">The complete path to the file.</param>
    ''' <returns>The VBA progID/wordpad filter ID.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetVBAProgID(ByVal sPath As String, ByVal nType As enumVBAScriptType) As String
        ' This has no initial value. If the error filter accepts an exception, the error is logged
        ' and the function returns Nothing, not an empty string.
        Dim sProgID As String

        ' Declare variables
        Dim sNativeStackTrace As String = String.Empty

        ' A Catch with a When filter only catches exceptions the filter accepts. Any other
        ' exception goes up to the caller unlogged.
        Try

            ' Get the prog ID
            Select Case nType
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""

                Case enumVBAScriptType.enuIndicator
                    ' Only the file name is used, so two scripts with the same name in different
                    ' folders get the same prog ID.
                    sProgID = VBAINDICATORID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuSystem
                    sProgID = VBASYSTEMID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuStop
                    sProgID = VBASTOPID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuFilter
                    sProgID = VBAFILTERID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuMeasurement
                    sProgID = VBAMEASUREMENTID & Path.GetFileNameWithoutExtension(sPath)

                    ' Their calls should be NOPs
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""

                ' Super edit as well
                Case enumVBAScriptType.enuColorChartsFunc
                    sProgID = ""
                Case enumVBAScriptType.enuAlertFunc
                    sProgID = ""
                Case enumVBAScriptType.enuBoolFunc
                    sProgID = ""
                Case enumVBAScriptType.enuOptionTarget
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuDSSSignalRankFunc
                    sProgID = ""
                Case enumVBAScriptType.enuDSSMarketFilterFunc
                    sProgID = ""
                Case enumVBAScriptType.enuQuickIndicator
                    sProgID = ""
                Case enumVBAScriptType.enuITSFilter
                    sProgID = ""
                Case enumVBAScriptType.enuThrottle
                    sProgID = ""
                Case enumVBAScriptType.enuSWMarketState
                    sProgID = ""
                Case enumVBAScriptType.enuInvalid
                    sProgID = ""
                Case enumVBAScriptType.enuEndEnum
                    sProgID = ""

                ' The quick indicator prog ID comes from the template type.
                ' enum_SCRIPT_QUICKINDICATOR itself gets an empty ID above.
                Case enumVBAScriptType.enuQuickIndicator
                    sProgID = VBAQUICKINDICATORID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuInternalIndicator
                    sProgID = VBAINTERNALINDICATORID & Path.GetFileNameWithoutExtension(sPath)

                Case enumVBAScriptType.enuInvalid
                    sProgID = ""

                Case enumVBAScriptType.enuInvalid
                    sProgID = ""

                ' Any type not listed, such as enum_SCRIPT_BACKUPMODEL, gets an empty prog ID.
                Case Else
                    sProgID = ""
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)

            ' Log the error
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        End Try

        ' For all non-compiled types this returns an empty string. It returns Nothing only after a
        ' logged exception.
        Return sProgID
    End Function
#End Region

#Region "GetScriptFiles(enumVBAScriptType)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets all the script files of a certain type.
    ''' </summary>
    ''' <param name="nType">Type of file.</param>
    ''' <returns>An array of strings containing the file names.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetScriptFiles(ByVal nType As enumVBAScriptType) _
    As String()

        ' Declare variables
        Dim sDirectories() As String
        Dim sFiles() As String
        Dim sFilesLocal() As String
        Dim nCount As Integer
        Dim nCount2 As Integer
        Dim nCount3 As Integer
        Dim bIncludeVBNetFiles As Boolean

        ' Declare variables
        Dim sNativeStackTrace As String = String.Empty

        ' Exceptions the filter accepts are logged, and the caller then gets Nothing instead of an
        ' array.
        Try

            ' Go through all directories (enuAny: the callers' "all scripts")
            If nType = enumVBAScriptType.enuInvalid OrElse nType = enumVBAScriptType.enuAny Then

                ' Go through all general directories
                ReDim sFiles(-1)

                ' Make sure that there is a VBA directory first
                If Directory.Exists(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY) = False Then Return sFiles

                ' GetDirectories returns full paths, so the Temp test below compares against the
                ' full Temp path, ignoring case, both in GetFullPath's form (on Mono, with '/').
                ' StrComp gives 0 on a match, and any nonzero result counts as True with Option
                ' Strict Off, so every folder except Temp is read.
                sDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY)

                ' Loop through the directories and get the general files
                For nCount = 0 To sDirectories.Length - 1

                    ' On EVERY directory that is NOT the temp directory
                    If StrComp(Path.GetFullPath(sDirectories(nCount)), Path.GetFullPath(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY), CompareMethod.Text) Then

                        ' Get all the files, including the .vb files
                        sFilesLocal = GetScriptFiles(sDirectories(nCount), True)

                        ' Copy into the main array
                        ReDim Preserve sFiles(nCount3 + sFilesLocal.Length - 1)

                        ' Loop through the local array
                        For nCount2 = 0 To sFilesLocal.Length - 1

                            ' Set it
                            sFiles(nCount3) = sFilesLocal(nCount2)
                            ' nCount3 counts the files gathered so far across all folders. It is
                            ' also the next free index after each ReDim Preserve.
                            nCount3 = nCount3 + 1
                        Next
                    End If
                Next

                ' Loop through and get all the .txt files for lists.
                sFilesLocal = GetScriptFilesForProject(enuVBACompileProject.enuCompileAllLists, "")

                ' Copy into the main array
                ReDim Preserve sFiles(nCount3 + sFilesLocal.Length - 1)
                ' The list files go right after the folder files. For example, with 5 files
                ' gathered and 2 list files, the array grows to 7 and the copy starts at index 5.
                Array.Copy(sFilesLocal, 0, sFiles, nCount3, sFilesLocal.Length)
                nCount3 = nCount3 + sFilesLocal.Length

                ' Same thing for strategies
                sFilesLocal = GetScriptFilesForProject(enuVBACompileProject.enuCompileAllStrategies, "")

                ' Copy into the main array
                ReDim Preserve sFiles(nCount3 + sFilesLocal.Length - 1)
                Array.Copy(sFilesLocal, 0, sFiles, nCount3, sFilesLocal.Length)
                nCount3 = nCount3 + sFilesLocal.Length

                ' Send back the array
                ReDim Preserve sFiles(nCount3 - 1)
                ' Each ReDim above sized the array exactly, so this final ReDim leaves the length
                ' at nCount3. If nothing was found, ReDim(-1) gives an empty array, not Nothing.
                Return sFiles
            Else

                ' Not all the files do not include VBNet files
                bIncludeVBNetFiles = (nType = enumVBAScriptType.enuInvalid)
                ' The flag is passed as bGlobalOnly. So backtest system specs are looked for only
                ' in the reserved type folders, and every other type in all VBA subfolders. .vb
                ' files are always included there. For the types in that function's exclusion
                ' list, this returns Nothing.
                Return GetScriptFilesForSpecificType(nType, bIncludeVBNetFiles)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)

            ' Log the error
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        End Try

        ' This is reached only after an exception was caught and logged.
        Return Nothing
    End Function
#End Region

#Region "GetScriptFilesGlobal()"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets all the global files for strategies, indicators, filters and signal ranks.
    ''' </summary>
    ''' <returns>An array of strings containing the file names.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function GetScriptFilesGlobal() As String()

        ' Declare variables
        Dim sFilesReturn() As String
        ' This function has no Try block. An exception from a folder read reaches
        ' GetScriptFilesForProject, which logs it.
        Dim sFiles() As String

        ' Start the global array
        ReDim sFilesReturn(-1)

        ' Get all indicators
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuIndicator, True)
        ' Each block grows the array by the new count, then copies at Length minus that count,
        ' which is the start of the new tail. For example, 3 indicators then 2 systems give a
        ' length of 5, with the systems copied at index 3. The types are appended in the fixed
        ' order below.
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all systems
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuSystem, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all stops
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuStop, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all generic blob constants
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuAny, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all strategy templates
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuAny, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all option target templates
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuAny, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all rank templates
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuAny, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Get all signal ranks
        sFiles = GetScriptFilesForSpecificType(enumVBAScriptType.enuDSSSignalRankFunc, True)
        ReDim Preserve sFilesReturn(sFilesReturn.Length + sFiles.Length - 1)
        sFiles.CopyTo(sFilesReturn, sFilesReturn.Length - sFiles.Length)

        ' Send back the array
        Return sFilesReturn

    End Function
#End Region

#Region "GetScriptFilesForSpecificType(enumVBAScriptType, Boolean)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets all the script files of a certain type.
    ''' </summary>
    ''' <param name="nScriptType">Type of file to get.</param>
    ''' <param name="bGlobalOnly">Indicates if only the global files should be picked up.</param>
    ''' <returns>The list of files.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function GetScriptFilesForSpecificType(ByVal nScriptType As enumVBAScriptType, _
                                                          ByVal bGlobalOnly As Boolean) As String()

        ' Declare variables
        Dim sDirectories() As String
        Dim sFiles() As String
        ' sFilesReturn starts as Nothing. ReDim Preserve on a Nothing array creates a new one, so
        ' a missing VBA folder or no matches gives an empty array.
        Dim sFilesReturn() As String
        Dim nCount As Integer
        Dim nCount2 As Integer
        Dim nCount3 As Integer

        ' Check if it is one of the ones that has no VBA files
        If nScriptType = enumVBAScriptType.enuInvalid _
        Or nScriptType = enumVBAScriptType.enuBoolFunc _
        Or nScriptType = enumVBAScriptType.enuAlertFunc _
        Or nScriptType = enumVBAScriptType.enuColorChartsFunc _
        Or nScriptType = enumVBAScriptType.enuOptionTarget _
        Or nScriptType = enumVBAScriptType.enuInvalid _
        Or nScriptType = enumVBAScriptType.enuInvalid _
        Or nScriptType = enumVBAScriptType.enuITSFilter _
        Or nScriptType = enumVBAScriptType.enuSWMarketState _
        Or nScriptType = enumVBAScriptType.enuThrottle Then

            ' ALL are nested in sub directories- so they cannot be processed with GetDirectories.
            Return Nothing
        End If

        ' Make sure that there is a VBA directory first
        If Directory.Exists(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY) Then

            ' Go through all directories
            sDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY)

            ' Loop through the directories
            For nCount = 0 To sDirectories.Length - 1

                ' Check if we just want global
                If bGlobalOnly = False OrElse IsGlobalDirectory(sDirectories(nCount)) Then

                    ' Get all the script files available
                    sFiles = GetScriptFiles(sDirectories(nCount), True)

                    ' Copy into the main array
                    ReDim Preserve sFilesReturn(nCount3 + sFiles.Length - 1)

                    ' Loop through the local array
                    For nCount2 = 0 To sFiles.Length - 1

                        ' Is this the script type we are interested in?
                        If DetermineScriptType(sFiles(nCount2)) = nScriptType Then

                            ' Yes
                            ' Set it
                            sFilesReturn(nCount3) = sFiles(nCount2)
                            ' Room is made for every file in the folder, but only files whose
                            ' DetermineScriptType matches are kept. nCount3 advances only for
                            ' those, and the final ReDim trims the unused slots.
                            nCount3 = nCount3 + 1
                        End If
                    Next
                End If
            Next
        End If

        ' Send back the array
        ReDim Preserve sFilesReturn(nCount3 - 1)
        ' Nothing is returned only for the types in the early exclusion check. Otherwise the
        ' result is an array, which may be empty.
        Return sFilesReturn

    End Function
#End Region

#Region "Private GetScriptFiles(String, Boolean)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets all the script files of a certain type.
    ''' </summary>
    ''' <param name="sDirectory">Directory to retrieve from.</param>
    ''' <param name="bIncludeVBNetFiles">Include .NET files or not.</param>
    ''' <returns>An array of strings containing the file names.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function GetScriptFiles(ByVal sDirectory As String, _
                                           ByVal bIncludeVBNetFiles As Boolean) As String()

        ' Declare variables
        Dim sFiles() As String
        ' Directory.GetFiles throws if the folder does not exist, so callers check
        ' Directory.Exists first. The order of the returned names is not guaranteed to be sorted.
        Dim sVBNets() As String

        ' Get the files in the directory
        sFiles = Directory.GetFiles(sDirectory, "*.txt")

        ' The .txt files come first and the .vb files follow them. A three-letter pattern like
        ' "*.txt" also matches longer extensions that begin with "txt".
        If bIncludeVBNetFiles = True Then

            ' Loop through VB files now
            sVBNets = Directory.GetFiles(sDirectory, "*.vb")
            ReDim Preserve sFiles(sFiles.Length + sVBNets.Length - 1)
            ' For example, with 4 .txt and 2 .vb files the array grows to 6, and the .vb names are
            ' copied starting at index 4.
            Array.Copy(sVBNets, 0, sFiles, sFiles.Length - sVBNets.Length, sVBNets.Length)
        End If

        ' Send back
        Return sFiles
    End Function
#End Region

#Region "GetScriptFilesForProject(enuVBACompileProject, String)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Gets all the script files of a certain type.
    ''' </summary>
    ''' <param name="nCompileType">Type of file.</param>
    ''' <param name="sProject">Project directory to get.</param>
    ''' <returns>An array of strings containing the file names.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Function GetScriptFilesForProject(ByVal nCompileType As enuVBACompileProject, _
                                                     ByVal sProject As String) As String()

        ' Declare variables
        Dim sFiles(-1) As String
        ' These start as empty arrays, not Nothing. A Boolean, Float, Filters or Ranks folder that
        ' is missing therefore adds zero items instead of failing on Length.
        Dim sSubFiles(-1) As String
        Dim sRankFiles(-1) As String
        Dim sFileSearchPath As String
        Dim sSubDirectories() As String
        Dim nCount As Integer

        ' Declare variables
        Dim sNativeStackTrace As String = String.Empty

        ' Every Case that does not return on its own falls through to "Return sFiles". A missing
        ' project folder therefore gives an empty array.
        Try

            ' Get which project we are talking about
            Select Case nCompileType
                Case enuVBACompileProject.enuCompileInvalid
                    ' This returns an empty array, not Nothing.
                    Return sFiles

                Case enuVBACompileProject.enuCompileGlobal
                    ' The global set covers indicators, systems, stops, blob constants, the three
                    ' template types and signal ranks, taken only from the reserved folders.
                    Return GetScriptFilesGlobal()

                Case enuVBACompileProject.enuCompileInvalid
                    ' Only backtest system specs in the reserved folders are returned, including
                    ' .vb files.
                    Return GetScriptFilesForSpecificType(enumVBAScriptType.enuInvalid, True)

                Case enuVBACompileProject.enuCompileAllLists

                    ' Go through every directory
                    If Directory.Exists(OSUtility.modAppUtils.UserAppPath + "\VBA\Lists") Then

                        ' Go through all directories
                        sSubDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath + "\VBA\Lists")

                        ' Loop through the directories
                        For nCount = 0 To sSubDirectories.Length - 1

                            ' Get all the script files available
                            sSubFiles = GetScriptFilesForProject(enuVBACompileProject.enuCompileLists, Path.GetFileNameWithoutExtension(sSubDirectories(nCount)))

                            ' Copy into the main array
                            ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                            ' Each plan's files are appended at the end of sFiles. For example,
                            ' with 3 files so far and 2 new ones, the length becomes 5 and the
                            ' copy starts at index 3.
                            Array.Copy(sSubFiles, 0, sFiles, sFiles.Length - sSubFiles.Length, sSubFiles.Length)
                        Next
                    End If

                Case enuVBACompileProject.enuCompileLists

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\Lists\" & sProject
                    ' sProject is appended directly, so an empty sProject searches the Lists root
                    ' itself. Plan folders return .txt files only.
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileColorCharts

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\ColorCharts\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileAllColorCharts

                    ' Go through every directory
                    If Directory.Exists(OSUtility.modAppUtils.UserAppPath + "\VBA\ColorCharts") Then

                        ' Go through all directories
                        sSubDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath + "\VBA\ColorCharts")

                        ' Loop through the directories
                        For nCount = 0 To sSubDirectories.Length - 1

                            ' Get all the script files available
                            sSubFiles = GetScriptFilesForProject(enuVBACompileProject.enuCompileColorCharts, Path.GetFileNameWithoutExtension(sSubDirectories(nCount)))

                            ' Copy into the main array
                            ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                            Array.Copy(sSubFiles, 0, sFiles, sFiles.Length - sSubFiles.Length, sSubFiles.Length)
                        Next
                    End If

                Case enuVBACompileProject.enuCompileTradePlans

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\TradePlans\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileAllTradePlans

                    ' Go through every directory
                    If Directory.Exists(OSUtility.modAppUtils.UserAppPath + "\VBA\TradePlans") Then

                        ' Go through all directories
                        sSubDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath + "\VBA\TradePlans")

                        ' Loop through the directories
                        For nCount = 0 To sSubDirectories.Length - 1

                            ' Get all the script files available
                            sSubFiles = GetScriptFilesForProject(enuVBACompileProject.enuCompileTradePlans, Path.GetFileNameWithoutExtension(sSubDirectories(nCount)))

                            ' Copy into the main array
                            ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                            Array.Copy(sSubFiles, 0, sFiles, sFiles.Length - sSubFiles.Length, sSubFiles.Length)
                        Next
                    End If

                Case enuVBACompileProject.enuCompileSetups

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\Setups\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileDynamicTrends

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\DynamicTrends\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileDSSSignalRanks

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\DSSSignalRanks\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileDSSMarketFilters

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\DSSMarketFilters\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                ' This case ignores sProject and always reads the OptionTargets root.
                Case enuVBACompileProject.enuCompileOptionTargets

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\OptionTargets"
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileTradeScopes

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\TradeScopes\" & sProject
                    Dim nOriginalFileCount As Integer

                    ' Get everything from the files from Boolean and Float
                    If Directory.Exists(sFileSearchPath & "\Boolean") Then

                        ' Get general files
                        sFiles = GetScriptFiles(sFileSearchPath & "\Boolean", False)
                    End If

                    ' Only the Boolean and Float subfolders are read. Files directly in the trade
                    ' scope folder are not returned.
                    If Directory.Exists(sFileSearchPath & "\Float") Then

                        ' Get general files
                        sSubFiles = GetScriptFiles(sFileSearchPath & "\Float", False)
                    End If

                    ' Copy into the main array
                    nOriginalFileCount = sFiles.Length
                    ' The original count is saved before the ReDim, because afterwards
                    ' sFiles.Length already includes the new slots. For example, 4 Boolean and 3
                    ' Float files give 7, with the Float files copied at index 4.
                    ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                    Array.Copy(sSubFiles, 0, sFiles, nOriginalFileCount, sSubFiles.Length)

                Case enuVBACompileProject.enuCompileUserDefined

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\" & sProject
                    ' With an empty sProject this reads the VBA root itself. This case and the
                    ' three after it also return .vb files.
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, True)
                    End If

                Case enuVBACompileProject.enuCompileAlerts

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\Alerts\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, True)
                    End If

                Case enuVBACompileProject.enuCompileQuickIndicators

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\QuickIndicators\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, True)
                    End If

                Case enuVBACompileProject.enuCompileInternalIndicators

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\InternalIndicators\" & sProject
                    If Directory.Exists(sFileSearchPath) Then

                        ' Return array
                        Return GetScriptFiles(sFileSearchPath, True)
                    End If

                Case enuVBACompileProject.enuCompileAllStrategies

                    ' Go through every directory
                    If Directory.Exists(OSUtility.modAppUtils.UserAppPath + "\VBA\Strategies") Then

                        ' Go through all directories
                        sSubDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath + "\VBA\Strategies")

                        ' Loop through the directories
                        For nCount = 0 To sSubDirectories.Length - 1

                            ' Get all the script files available
                            sSubFiles = GetScriptFilesForProject(enuVBACompileProject.enuCompileStrategies, Path.GetFileNameWithoutExtension(sSubDirectories(nCount)))

                            ' Copy into the main array
                            ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                            Array.Copy(sSubFiles, 0, sFiles, sFiles.Length - sSubFiles.Length, sSubFiles.Length)
                        Next
                    End If

                Case enuVBACompileProject.enuCompileStrategies

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\Strategies\" & sProject

                    ' Get everything from the files from Boolean and Float
                    If Directory.Exists(sFileSearchPath & "\Boolean") Then

                        ' Get general files
                        sFiles = GetScriptFiles(sFileSearchPath & "\Boolean", False)
                    End If

                    ' If the Float folder is missing, sSubFiles stays empty, and the copy below
                    ' adds nothing to the Boolean files.
                    If Directory.Exists(sFileSearchPath & "\Float") Then

                        ' Get general files
                        sSubFiles = GetScriptFiles(sFileSearchPath & "\Float", False)
                    End If

                    ' Copy into the main array
                    nCount = sFiles.Length
                    ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                    ' nCount holds the Boolean count from before the ReDim, so it marks where the
                    ' Float files start.
                    Array.Copy(sSubFiles, 0, sFiles, nCount, sSubFiles.Length)

                Case enuVBACompileProject.enuCompileAllITS

                    ' Go through every directory
                    If Directory.Exists(OSUtility.modAppUtils.UserAppPath + "\VBA\ITS") Then

                        ' Go through all directories
                        sSubDirectories = Directory.GetDirectories(OSUtility.modAppUtils.UserAppPath + "\VBA\ITS")

                        ' Loop through the directories
                        For nCount = 0 To sSubDirectories.Length - 1

                            ' Get all the script files available
                            sSubFiles = GetScriptFilesForProject(enuVBACompileProject.enuCompileITS, Path.GetFileNameWithoutExtension(sSubDirectories(nCount)))

                            ' Copy into the main array
                            ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length - 1)
                            Array.Copy(sSubFiles, 0, sFiles, sFiles.Length - sSubFiles.Length, sSubFiles.Length)
                        Next
                    End If

                Case enuVBACompileProject.enuCompileITS

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\ITS\" & sProject
                    ' The plan's own files come first, then Filters, then Ranks. For example, 2, 3
                    ' and 1 files give a total of 6, with Filters copied at index 2 and Ranks at
                    ' index 5.
                    If Directory.Exists(sFileSearchPath) Then
                        sFiles = GetScriptFiles(sFileSearchPath, False)
                    End If
                    If Directory.Exists(sFileSearchPath & "\Filters") Then
                        sSubFiles = GetScriptFiles(sFileSearchPath & "\Filters", False)
                    End If
                    If Directory.Exists(sFileSearchPath & "\Ranks") Then
                        sRankFiles = GetScriptFiles(sFileSearchPath & "\Ranks", False)
                    End If

                    ' Copy into the main array
                    nCount = sFiles.Length
                    ReDim Preserve sFiles(sFiles.Length + sSubFiles.Length + sRankFiles.Length - 1)
                    Array.Copy(sSubFiles, 0, sFiles, nCount, sSubFiles.Length)
                    Array.Copy(sRankFiles, 0, sFiles, nCount + sSubFiles.Length, sRankFiles.Length)

                Case enuVBACompileProject.enuCompileWizard

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\StrategyWizard\" & sProject
                    If Directory.Exists(sFileSearchPath) Then
                        sFiles = GetScriptFiles(sFileSearchPath, False)
                    End If

                Case enuVBACompileProject.enuCompileThrottle

                    ' Get specific directory
                    sFileSearchPath = OSUtility.modAppUtils.UserAppPath + "\VBA\Throttle\" & sProject
                    If Directory.Exists(sFileSearchPath) Then
                        sFiles = GetScriptFiles(sFileSearchPath, False)
                    End If

                    ' Do not include these cases
                Case enuVBACompileProject.enuCompileInvalid, _
                     enuVBACompileProject.enuCompileInvalid, _
                     enuVBACompileProject.enuCompileInvalid
                    ' These project types never return script files.
                    Return sFiles
                Case Else
                    ' Unlisted project types also return an empty array, not Nothing.
                    Return sFiles
            End Select

            ' Send back
            Return sFiles

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)

            ' Log the error
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        End Try

        ' This is reached only after an exception was caught and logged.
        Return Nothing
    End Function
#End Region

#Region "IsGlobalDirectory(String)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Indicates if the directory is global.
    ''' </summary>
    ''' <param name="sDirectory">The directory to check.</param>
    ''' <returns>Indicates if the directory is global.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Friend Shared Function IsGlobalDirectory(ByVal sDirectory As String) As Boolean

        ' Declare variables
        Dim nType As enumVBAScriptType
        ' The loop goes over every integer value from enum_SCRIPT_INDICATOR to
        ' enum_SCRIPT_ITBSYSTEMBOOTSTRAP. A type whose value falls outside that range is never
        ' treated as global. The match is on the full path and ignores case, so a path with a
        ' trailing backslash or a relative path never matches.
        Dim sVBAPath As String

        ' Set the path
        sVBAPath = OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY

        ' Loop through all the 'reserverd' types
        For nType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuEndEnum

            ' Check if it is a match
            If SamePath(sDirectory, sVBAPath & GetScriptDirectory(nType, "")) Then Return True
        Next

        ' Send back
        Return False
    End Function
#End Region

#Region "Private IsReservedDirectory(String)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Indicates if the directory is reserved.
    ''' </summary>
    ''' <param name="sDirectory">The directory to check.</param>
    ''' <returns>Indicates if the directory is reserved.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function IsReservedDirectory(ByVal sDirectory As String) As Boolean
        ' The VBA root comes from UserAppPath, so sDirectory must be a full path in that same form
        ' for any of the checks to match.
        Return IsReservedDirectory(OSUtility.modAppUtils.UserAppPath & VBA_DIRECTORY, sDirectory)
    End Function

#End Region

#Region "Private IsReservedDirectory(String, String)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Indicates if the directory is reserved.
    ''' </summary>
    ''' <param name="sVBAPath">The path to the VBA files.</param>
    ''' <param name="sDirectory">The directory to check.</param>
    ''' <returns>Indicates if the directory is reserved.</returns>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' True when both paths name the same folder, ignoring case and whether "\" or "/" separates the folders.
    ''' </summary>
    Private Shared Function SamePath(ByVal sPath1 As String, ByVal sPath2 As String) As Boolean
        Return StrComp(sPath1.Replace("\"c, "/"c), sPath2.Replace("\"c, "/"c), CompareMethod.Text) = 0
    End Function

    Private Shared Function IsReservedDirectory(ByVal sVBAPath As String, ByVal sDirectory As String) As Boolean

        ' Declare variables
        Dim nType As enumVBAScriptType
        ' The cheap path comparisons run first, and the disk is read only when none of them match.
        Dim sFiles() As String

        ' Loop through all the 'reserverd' types
        For nType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuEndEnum

            ' Check if it is a match
            If SamePath(sDirectory, sVBAPath & GetScriptDirectory(nType, "")) Then Return True
        Next

        ' Check for special ones
        If SamePath(sDirectory, sVBAPath & VBA_STRATEGIES) Then
            ' Strategies, Lists and Temp are not script types in the loop above, so they are
            ' checked by name here.
            Return True

        ElseIf SamePath(sDirectory, sVBAPath & VBA_LISTS) Then
            Return True

        ElseIf SamePath(sDirectory, sVBAPath & VBA_TEMPDIRECTORY) Then
            Return True

        ElseIf Directory.Exists(sDirectory) = True Then

            ' Check if there are any tmpVBA dll
            sFiles = Directory.GetFiles(sDirectory, "tmpVBA*.dll")

            ' See if there are any
            If sFiles.Length <> 0 Then
                ' Any tmpVBA*.dll file marks the folder as reserved, whatever its contents.
                Return True
            End If

            ' Check for a txt file that starts with Native
            sFiles = Directory.GetFiles(sDirectory, "*.txt")
            ' Only the first .txt file that GetFiles returns is read, and it counts only if its
            ' text starts with '#NATIVE. Which file is first depends on the order GetFiles
            ' returns. A read error here is not caught.
            If sFiles.Length <> 0 Then

                ' Found a text file
                If File.ReadAllText(sFiles(0)).StartsWith("'#NATIVE") = True Then

                    ' Yes
                    Return True
                End If
            End If
        End If

        ' Send back
        Return False
    End Function
#End Region

#Region "DeleteAllVBAStrategyDLLs(string)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Deletes the tmpVBA strategy DLLs that should be in a strategy directory.
    ''' </summary>
    ''' <param name="sPath">Base VBA path.</param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Sub DeleteAllVBAStrategyDLLs(ByVal sPath As String)

        ' Declare variables
        Dim sNativeStackTrace As String = String.Empty
    End Sub
#End Region

#Region "DeleteAllVBAFiles(String, String, Boolean)"
    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Deletes all the VBA files and DLLs that match the filter.
    ''' </summary>
    ''' <param name="sPath">Path the VBA directory.</param>
    ''' <param name="sFilter">Filter to check for.</param>
    ''' <param name="bDeletteStatsFile">Indicates if the stats file should be removed for the DLL or not.</param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, _
                                        ByVal sFilter As String, _
                                        ByVal bDeletteStatsFile As Boolean)

        ' Declare variables
        Dim sNativeStackTrace As String = String.Empty

        ' Exceptions that the filter accepts are logged and not rethrown, so the caller cannot
        ' tell whether the delete finished.
        Try

            ' Delete and flush the files
            DeleteAllVBAFiles(sPath, sFilter, bDeletteStatsFile, Nothing)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackTrace)

            ' Log the error
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, False)
        End Try
    End Sub
#End Region

#End Region

End Class
