' Gathers host helpers for CUtility along with the plumbing for per-profile results databases. The
' OS, folder, registry, clock and file-replacement helpers each stand alone. The results code
' creates or opens a DAO database file under UserAppPath\Results, makes sure its tables and query
' definitions exist, and passes it to SetDBResults or SetDBResultsDSS, which close any previous
' database and rebuild the condition manager around the new one. DelayCall and NotifyTimer share
' moTimers, which keeps each one-shot timer referenced from scheduling until it has fired. Every
' public member logs exceptions that modOTError.FilterNativeException accepts instead of throwing
' them, and a function that logs one returns Nothing.
Option Strict On

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.ServiceModel
Imports System.ServiceModel.Description

Partial Public Class CUtility

    ''' <summary>
    ''' Table names in each results database. InitializeResultsInternal creates the first four in
    ''' every profile's file, and the strategy-finder table only when the profile is named
    ''' HOT_STRATEGY_FINDER_PROFILE.
    ''' </summary>
    Private Const CONDITION_INFO_TABLE As String = "ConditionInfo"
    Private Const SYMBOL_INFO_TABLE As String = "SymbolInfo"
    Private Const PATTERN_ANALYSIS_TABLE As String = "PatternAnalysis"
    Private Const PATTERN_RESULTS_TABLE As String = "PatternResults"
    Private Const STRATEGY_FINDER_RESULTS_TABLE As String = "StrategyFinderResults"
    ''' <summary>
    ''' The strategy-finder table is created only for this profile name, compared
    ''' case-insensitively.
    ''' </summary>
    Private Const HOT_STRATEGY_FINDER_PROFILE As String = "StrategyFinder"

    ''' <summary>
    ''' Maps each pending DelayCall request to its timer, so the timer stays reachable until
    ''' NotifyTimer removes and disposes it. Access is locked on the dictionary itself because timer
    ''' callbacks run on thread-pool threads while DelayCall runs on the caller's thread.
    ''' </summary>
    Private ReadOnly moTimers As New Dictionary(Of CCallbackData, System.Threading.Timer)

#Region "Public Methods"
    ''' <summary>
    ''' Lower-cases and trims the text, then upper-cases the first character and each character that
    ''' follows a space. For example, "  hELLO wORLD " becomes "Hello World". Empty or all-blank
    ''' input returns the original string unchanged, because NiceCase was assigned before trimming.
    ''' </summary>
    Public Shared Function NiceCase(ByVal sStr As String) As String
        Dim lPos As Integer
        Const vbMethod As String = "NiceCase"
        Dim sNativeInfo As String = String.Empty

        Try
            NiceCase = sStr

            sStr = LCase(Trim(sStr))

            If Len(sStr) = 0 Then Exit Function

            ' lPos is still 0 here, so this upper-cases the first character.
            Mid(sStr, lPos + 1, 1) = UCase(Mid(sStr, lPos + 1, 1))
            lPos = InStr(sStr, " ")

            ' The second test stops a trailing space from pointing past the end. Trimming already
            ' removed trailing spaces, so after the first word the loop ends when InStr finds no
            ' further space.
            While lPos > 0 And lPos + 1 <= Len(sStr)
                Mid(sStr, lPos + 1, 1) = UCase(Mid(sStr, lPos + 1, 1))
                ' The search resumes one position past the last space found. Consecutive spaces
                ' therefore upper-case a space, which has no effect, and then the following
                ' letter.
                lPos = InStr(lPos + 1, sStr, " ")
            End While

            NiceCase = sStr
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets the machine clock to the given moment. The value is converted to UTC first because
    ''' SetSystemTime takes UTC fields, not local time. Each SYSTEMTIME field is a 16-bit short, so
    ''' every component is narrowed with CShort. The day-of-week field is left at its default.
    ''' </summary>
    Public Shared Sub SetDate(ByVal dDate As Date)

        Dim vbMethod As String = "SetDate"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim typSystemTime As SYSTEMTIME = Nothing
            Dim dtDate As Date

            dtDate = dDate.ToUniversalTime

            typSystemTime.wYear = CShort(dtDate.Year)
            typSystemTime.wMonth = CShort(dtDate.Month)
            typSystemTime.wDay = CShort(dtDate.Day)
            typSystemTime.wHour = CShort(dtDate.Hour)
            typSystemTime.wMinute = CShort(dtDate.Minute)
            typSystemTime.wSecond = CShort(dtDate.Second)
            typSystemTime.wMilliseconds = CShort(dtDate.Millisecond)

            SetSystemTime(typSystemTime)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Returns the OS full name followed by its version in parentheses, with any leading "Microsoft
    ''' " removed. For example, "Microsoft Windows X (1.2.3)" becomes "Windows X (1.2.3)".
    ''' </summary>
    Public Function OSDescription() As String

        Const vbMethod As String = "OSDescription"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sOS As String
            Dim nPos As Integer

            Try
                sOS = My.Computer.Info.OSFullName + " (" + GetOSVersion() + ")"
            Catch ex As Exception

                'COMMENT: on XP we were getting this back in one instance: "Win32Error"
                'So we used this as a fallback.  The info in CWindowsOSInfo seems much
                'better for other OS'es and can be easily extended if needed.
                Dim OSInfo As New CWindowsOSInfo
                ' If the full name or version lookup throws, CWindowsOSInfo supplies the whole
                ' string. The failure is only logged, so callers still get a description.
                sOS = OSInfo.Description
                modOTError.Log(ex.GetType().ToString() + "; " + ex.Message)

            End Try

            ' The prefix test ignores case, and only one leading occurrence is stripped.
            If sOS.StartsWith("Microsoft ", System.StringComparison.CurrentCultureIgnoreCase) Then
                sOS = sOS.Substring("Microsoft ".Length)
            End If

            Return sOS
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads the Version property of the first Win32_OperatingSystem WMI instance. It falls back to
    ''' My.Computer.Info.OSVersion when no instance exists or the query throws. A Version value that
    ''' is not a String yields Nothing, not the fallback.
    ''' </summary>
    Private Shared Function GetOSVersion() As String

        Try
            Dim obj = GetManagementObject("Win32_OperatingSystem")

            If obj Is Nothing Then Return My.Computer.Info.OSVersion

            Return TryCast(obj("Version"), String)
        Catch ex As Exception

            Return My.Computer.Info.OSVersion

        End Try

    End Function

    ''' <summary>
    ''' Returns the first non-null instance of the given WMI class, or Nothing when the class has no
    ''' instances. Exceptions from the WMI query are left to the caller, which GetOSVersion catches.
    ''' </summary>
    Private Shared Function GetManagementObject(ByVal className As String) As System.Management.ManagementObject

        Dim mc As New System.Management.ManagementClass(className)

        For Each obj As System.Management.ManagementObject In mc.GetInstances()

            If obj IsNot Nothing Then Return obj

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns a fixed vendor subfolder of the all-users application data folder, creating it if it
    ''' is missing. Returns an empty string when the system reports no such special folder. The
    ''' shared overload below does the same for a caller-chosen folder name.
    ''' </summary>
    Public Function GetDirectoryCommonApplicationData() As String

        Const vbMethod As String = "GetDirectoryCommonApplicationData"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sDir As String

            sDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)  ' "C:\Documents and Settings\All Users\Application Data"
            If sDir.Length = 0 Then
                Return ""
            End If

            sDir = sDir & "\Dalriza Systems"

            If Directory.Exists(sDir) = False Then
                Directory.CreateDirectory(sDir)
            End If

            GetDirectoryCommonApplicationData = sDir
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Same as the parameterless overload, except the subfolder is sProduct. For example, sProduct
    ''' "Tools" gives "&lt;common app data&gt;\Tools". Directory.CreateDirectory also creates any
    ''' nested parts of sProduct.
    ''' </summary>
    Public Shared Function GetDirectoryCommonApplicationData(ByVal sProduct As String) As String

        Const vbMethod As String = "GetDirectoryCommonApplicationData(ByVal sProduct As String)"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sDir As String

            sDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)  ' "C:\Documents and Settings\All Users\Application Data"

            If sDir.Length = 0 Then
                Return String.Empty
            End If

            sDir = sDir & "\" & sProduct

            If Directory.Exists(sDir) = False Then
                Directory.CreateDirectory(sDir)
            End If

            GetDirectoryCommonApplicationData = sDir
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the program registered to open a file extension under HKEY_CLASSES_ROOT. The
    ''' extension maps to a file type, and the file type's shell\open\command value gives the
    ''' command line. Any failure in the lookup, such as an empty or unregistered extension or a
    ''' missing key, returns an empty string.
    ''' </summary>
    Public Function GetAssociatedProgram(ByVal sFileExtension As String) As String

        Const vbMethod As String = "GetAssociatedProgram"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oTypeStr As RegistryKey
            Dim oShellStr As RegistryKey
            Dim sFileType As String
            Dim sCommand As String()

            ' Both variables start at the root key so that Finally always has something to close,
            ' even if the lookup fails before the subkeys are opened.
            oTypeStr = Registry.ClassesRoot
            oShellStr = Registry.ClassesRoot

            Try
                ' A missing leading dot is added, so "txt" and ".txt" look up the same key. An
                ' empty extension throws here and falls to the Catch below.
                If sFileExtension.Substring(0, 1) <> "." Then
                    sFileExtension = "." & sFileExtension
                End If

                oTypeStr = oTypeStr.OpenSubKey(sFileExtension.Trim)

                sFileType = CStr(oTypeStr.GetValue(""))

                oShellStr = oShellStr.OpenSubKey(sFileType & "\shell\open\command")

                ' Splitting on double quotes separates a quoted program path from its arguments.
                ' For "\"C:\App\x.exe\" \"%1\"", element 0 is empty and element 1 is the path. For
                ' an unquoted command, element 0 holds the whole line.
                sCommand = Split(CStr(oShellStr.GetValue(Nothing)), """")

                If sCommand(0).Trim.Length > 0 Then
                    ' Only the %1 placeholder is removed. Any other arguments in an unquoted
                    ' command stay in the result.
                    GetAssociatedProgram = sCommand(0).Replace("%1", "")
                Else
                    GetAssociatedProgram = sCommand(1).Replace("%1", "")
                End If
            Catch
                GetAssociatedProgram = ""
            Finally
                If oTypeStr IsNot Nothing Then oTypeStr.Close()
                If oShellStr IsNot Nothing Then oShellStr.Close()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Updates files in sRootPath from a resources subfolder when that subfolder's Version.txt
    ''' holds a different version than the one recorded in the INI database. sRootPath must end with
    ''' a path separator because file names are appended to it directly. Each replaced file is first
    ''' moved into a new backup folder, the new version is recorded, and the user is told which
    ''' files were replaced unless goGlobals.AutoTesting is set.
    ''' </summary>
    Public Sub ReplaceFiles(ByVal sRootPath As String, ByVal sBackupDir As String, ByVal sExtension As String, _
                            ByVal sIniDBPath As String, ByVal sIniTable As String, ByVal sIniVersionItem As String, _
                            ByVal sMessage As String, ByVal sTitle As String, ByVal bReplaceOnlyIfExists As Boolean)

        Const vbMethod As String = "ReplaceFiles"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oIni As CIni = Nothing

            Dim sFileName As String
            Dim sResourcesPath As String
            Dim sVersionFromCD As String
            Dim sVersionLocal As String
            Dim asNewFiles() As String
            Dim sBackupPath As String
            Dim sReplaced As String = ""
            Dim l As Integer
            Dim sFile As String
            Dim bReplacedSomethingNew As Boolean
            Dim lBackupCnt As Integer

            Try
                sResourcesPath = sRootPath & "Dalriza"

                ' Without a Version.txt in the resources folder there is nothing to compare, so no
                ' files are touched.
                If Not File.Exists(sResourcesPath & "\Version.txt") Then
                    Exit Sub
                End If

                oIni = New CIni(sIniDBPath, sIniTable)

                sVersionFromCD = CIni.LoadStringFromIni(sResourcesPath & "\Version.txt", "General", sIniVersionItem, "")
                sVersionLocal = oIni.LoadData("General", sIniVersionItem, "")
                ' The versions are compared as text, ignoring case. Equal versions mean this
                ' update was already applied.
                If StrComp(sVersionFromCD, sVersionLocal, CompareMethod.Text) = 0 Then
                    Exit Sub
                End If

                'Get a list of the files to replace
                asNewFiles = Directory.GetFiles(sResourcesPath, "*" & sExtension)
                ' This first pass only builds the comma-separated list of names shown to the user,
                ' without extensions. For example, "a.dll, b.dll" becomes "a, b". It applies the
                ' same skips as the copy loop below.
                For l = 0 To asNewFiles.Length - 1
                    sFile = Path.GetFileNameWithoutExtension(asNewFiles(l))
                    If StrComp(sFile, "Version", CompareMethod.Text) = 0 Then
                        GoTo NextFile
                    End If
                    ' When bReplaceOnlyIfExists is set, files that have no counterpart in
                    ' sRootPath are neither listed nor copied.
                    If bReplaceOnlyIfExists AndAlso Not File.Exists(sRootPath & Path.GetFileName(asNewFiles(l))) Then
                        GoTo NextFile
                    End If

                    If sReplaced.Length > 0 Then
                        sReplaced = sReplaced & ", "
                    End If
                    sReplaced = sReplaced & sFile

NextFile:
                Next

                sBackupPath = sRootPath & sBackupDir
                ' Picks a backup folder that does not exist yet. If "Backup" exists, it tries
                ' "Backup1", then "Backup2", and so on, so earlier backups are never overwritten.
                Do While Directory.Exists(sBackupPath)
                    lBackupCnt = lBackupCnt + 1
                    sBackupPath = sRootPath & sBackupDir & lBackupCnt.ToString
                Loop

                If Directory.Exists(sBackupPath) = False Then
                    Directory.CreateDirectory(sBackupPath)
                End If

                bReplacedSomethingNew = False

                For l = 0 To asNewFiles.Length - 1

                    sFileName = Path.GetFileName(asNewFiles(l))

                    'Don't update the Version file.  Update this file after the update is successful.
                    If StrComp(sFileName, "Version.txt", CompareMethod.Text) = 0 Then
                        GoTo NextFile2
                    End If

                    ' The existing file is moved, not copied, into the backup folder. This frees
                    ' the target name so that File.Copy below, which does not overwrite, can
                    ' succeed.
                    If File.Exists(sRootPath & sFileName) Then
                        File.Move(sRootPath & sFileName, sBackupPath & "\" & sFileName)
                    ElseIf bReplaceOnlyIfExists = True Then
                        GoTo NextFile2
                    End If


                    If File.Exists(asNewFiles(l)) Then
                        File.Copy(asNewFiles(l), sRootPath & sFileName)
                        bReplacedSomethingNew = True
                    End If

NextFile2:
                Next

                ' The version is recorded only after the copy loop. An exception during copying
                ' leaves the old version in place, so the update is attempted again on the next
                ' run.
                oIni.SaveData("General", sIniVersionItem, sVersionFromCD)

                ' The message appears only if at least one file was actually copied. The version
                ' is saved either way.
                If bReplacedSomethingNew Then
                    If goGlobals.AutoTesting = False Then
                        MsgBox(sMessage & vbCrLf & vbTab & sReplaced & vbCrLf & vbCrLf & _
                               modLocalize.TL("A backup of the originals can be found under %1.", sBackupPath & "\"), _
                               MsgBoxStyle.Information, sTitle)
                    End If
                End If

            Finally
                ' The INI database is disposed on every path, including the early Exit Sub after
                ' it was opened.
                If oIni Is Nothing = False Then
                    oIni.Dispose()
                End If
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Schedules oFunction.MyCallback(nID) to run once, nDelay milliseconds from now. The timer is
    ''' created with an infinite due time and started only after it is stored in moTimers. This way
    ''' NotifyTimer always finds the entry, even with a delay of zero.
    ''' </summary>
    Public Sub DelayCall(ByVal nDelay As Integer, ByVal nID As Integer, ByVal oFunction As INSGenericCallback)
        Const vbMethod As String = "DelayCall"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCallbackData As New CCallbackData

            oCallbackData.moFunction = oFunction
            oCallbackData.mnID = nID

            ' A period of -1 makes the timer fire once, nDelay milliseconds from now. The dictionary
            ' keeps the timer referenced until it fires, and the callback runs on a thread-pool
            ' thread, not the UI thread.
            Dim oTimer As New System.Threading.Timer(AddressOf NotifyTimer, oCallbackData, System.Threading.Timeout.Infinite, -1)
            SyncLock moTimers
                ' Each call creates a new CCallbackData, which is the key, so repeated calls with
                ' the same nID schedule separate callbacks.
                moTimers(oCallbackData) = oTimer
            End SyncLock
            oTimer.Change(nDelay, -1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Timer callback that runs the stored callback and then drops and disposes its own timer. The
    ''' TryGetValue guard ensures a timer that is no longer in the dictionary is not disposed twice.
    ''' </summary>
    Private Sub NotifyTimer(ByVal oState As Object)

        Dim oCallbackData As CCallbackData

        oCallbackData = CType(oState, CCallbackData)
        ' The callback runs before the timer is removed, so the timer stays referenced for the
        ' whole callback.
        oCallbackData.moFunction.MyCallback(oCallbackData.mnID)

        Dim oTimer As System.Threading.Timer = Nothing
        SyncLock moTimers
            If moTimers.TryGetValue(oCallbackData, oTimer) Then moTimers.Remove(oCallbackData)
        End SyncLock
        If oTimer IsNot Nothing Then oTimer.Dispose()

    End Sub

#Region " Results File "
    ''' <summary>
    ''' Opens the results database for a profile, creating the file
    ''' "&lt;UserAppPath&gt;\Results\&lt;profile&gt;.otr" and its folder if needed, and makes it the
    ''' current results database. If any step throws, the current results database stays cleared.
    ''' </summary>
    Public Sub InitializeResults(ByVal sProfileName As String)

        Const APOLLO_ACCESS_DATABASE_VERSION As Integer = 1
        Const vbMethod As String = "InitializeResults"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oDir As DirectoryInfo
            Dim oFile As FileInfo
            Dim oResultsDB As dao.Database

            oDir = New DirectoryInfo(UserAppPath & "\Results\")
            oFile = New FileInfo(UserAppPath & "\Results\" & sProfileName & ".otr")

            ' The previous results database is closed first, so the file for the same profile can
            ' be reopened or recreated without a conflicting open handle.
            SetDBResults(Nothing)

            If Not oDir.Exists Then
                oDir.Create()
            End If

            If Not oFile.Exists Then
                oResultsDB = goDBEngine.CreateDatabase(oFile.FullName, _
                    ";LANGID=0x0409;CP=1252;COUNTRY=0")
                ' The last argument tells CheckResultsVersion whether the file was just created or
                ' already existed.
                CheckResultsVersion(oResultsDB, oFile, True)
            Else
                oResultsDB = goDBEngine.OpenDatabase(oFile.FullName, False, False)
                CheckResultsVersion(oResultsDB, oFile, False)
            End If

            ' Tables and query definitions are ensured before the database is published, so users
            ' of the condition manager never see a half-initialized file.
            InitializeResultsInternal(sProfileName, oResultsDB)

            SetDBResults(oResultsDB)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the profile's results file if it exists. It does not close the currently open
    ''' results database, which may be this file.
    ''' </summary>
    Public Sub DeleteResults(ByVal sProfileName As String)

        Const vbMethod As String = "DeleteResults"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oFile As FileInfo

            oFile = New FileInfo(UserAppPath & "\Results\" & sProfileName & ".otr")
            If oFile.Exists Then
                oFile.Delete()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region " Results File DSS"
    ''' <summary>
    ''' Same as InitializeResults, but for the separate "&lt;profile&gt;_DSS.otr" file and the DSS
    ''' results slot. Unless bForce is set, an already-held DSS database is kept and the method does
    ''' nothing.
    ''' </summary>
    Public Sub InitializeResultsDSS(ByVal sProfileName As String, ByVal bForce As Boolean)

        Const APOLLO_ACCESS_DATABASE_VERSION As Integer = 1
        Const vbMethod As String = "InitializeResultsDSS"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oDir As DirectoryInfo
            Dim oFile As FileInfo
            Dim oResultsDB As dao.Database

            oDir = New DirectoryInfo(UserAppPath & "\Results\")
            oFile = New FileInfo(UserAppPath & "\Results\" & sProfileName & "_DSS.otr")

            ' The early exit happens before anything is closed. A second call without bForce
            ' therefore leaves the open database untouched.
            If bForce = False AndAlso modUtility.goDBResultsDSS IsNot Nothing Then
                Exit Sub
            End If

            SetDBResultsDSS(Nothing)

            If Not oDir.Exists Then
                oDir.Create()
            End If

            If Not oFile.Exists Then
                oResultsDB = goDBEngine.CreateDatabase(oFile.FullName, _
                    ";LANGID=0x0409;CP=1252;COUNTRY=0")
                CheckResultsVersion(oResultsDB, oFile, True)
            Else
                oResultsDB = goDBEngine.OpenDatabase(oFile.FullName, False, False)
                CheckResultsVersion(oResultsDB, oFile, False)
            End If

            InitializeResultsInternal(sProfileName, oResultsDB)

            SetDBResultsDSS(oResultsDB)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the profile's DSS results file if it exists, without closing any open DSS database.
    ''' </summary>
    Public Sub DeleteResultsDSS(ByVal sProfileName As String)

        Const vbMethod As String = "DeleteResultsDSS"
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oFile As FileInfo

            oFile = New FileInfo(UserAppPath & "\Results\" & sProfileName & "_DSS.otr")
            If oFile.Exists Then
                oFile.Delete()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Brings a results database up to the expected schema. Each table is created only if it is
    ''' missing, so the method can be run on both new and existing files. Query definitions for
    ''' symbol info, condition info and pattern analysis are set up on every call.
    ''' </summary>
    Private Sub InitializeResultsInternal(ByVal sProfileName As String, ByVal oResultsDB As dao.Database)

        If DAOTableExists(oResultsDB, SYMBOL_INFO_TABLE) = False Then
            CreateSymbolInfoTable(oResultsDB)
        End If

        If DAOTableExists(oResultsDB, CONDITION_INFO_TABLE) = False Then
            CreateConditionInfoTable(oResultsDB)
        End If

        If DAOTableExists(oResultsDB, PATTERN_ANALYSIS_TABLE) = False Then
            CreatePatternAnalysisTable(oResultsDB)
        End If

        If DAOTableExists(oResultsDB, PATTERN_RESULTS_TABLE) = False Then
            CreatePatternResultsTable(oResultsDB)
        End If

        ' The strategy-finder table is only added for the profile whose name matches
        ' HOT_STRATEGY_FINDER_PROFILE, ignoring case. Other profiles' files never get it.
        If StrComp(sProfileName, HOT_STRATEGY_FINDER_PROFILE, CompareMethod.Text) = 0 And _
            DAOTableExists(oResultsDB, STRATEGY_FINDER_RESULTS_TABLE) = False Then

            CreateStrategyFinderResultsTable(oResultsDB)

        End If

        SetupSymbolInfoQueryDefs(oResultsDB)
        SetupConditionInfoQueryDefs(oResultsDB)
        SetupPatternAnalysisQueryDefs(oResultsDB)

    End Sub

    ''' <summary>
    ''' Stores the application path in modAppUtils, where the AppPath property reads it back.
    ''' </summary>
    Public Sub SetAppPath(ByVal sPath As String)

        Dim vbMethod As String = "SetAppPath"
        Dim sNativeInfo As String = String.Empty

        Try
            modAppUtils.AppPath = sPath
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the per-user application path. InitializeResults and DeleteResults build their file
    ''' paths from it, so it must be set before they are called.
    ''' </summary>
    Public Sub SetUserAppPath(ByVal sPath As String)

        Dim vbMethod As String = "SetUserAppPath"
        Dim sNativeInfo As String = String.Empty

        Try
            modAppUtils.UserAppPath = sPath
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public ReadOnly Property AppPath() As String
        Get
            Dim vbMethod As String = "AppPath"
            Dim sNativeInfo As String = String.Empty

            Try
                AppPath = modAppUtils.AppPath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property UserAppPath() As String
        Get
            Dim vbMethod As String = "UserAppPath"
            Dim sNativeInfo As String = String.Empty

            Try
                UserAppPath = modAppUtils.UserAppPath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    <CLSCompliant(False)>
    Public Sub SetDBEngine(ByVal oDBEngine As dao.DBEngine)
        Const vbMethod As String = "SetDBEngine"
        Dim sNativeInfo As String = String.Empty

        Try
            modUtility.moDBEngine = oDBEngine
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    <CLSCompliant(False)>
    Public Sub SetDBResults(ByVal oDBResults As dao.Database)
        Const vbMethod As String = "SetDBResults"
        Dim sNativeInfo As String = String.Empty

        Try
            If moDBResults IsNot Nothing Then
                moDBResults.Close()
            End If
            moDBResults = oDBResults

            moConditionsMgr = New CConditionManager(moDBResults)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    <CLSCompliant(False)>
    Public Sub SetDBResultsDSS(ByVal oDBResultsDSS As dao.Database)
        Const vbMethod As String = "SetDBResultsDSS"
        Dim sNativeInfo As String = String.Empty

        Try
            If moDBResultsDSS IsNot Nothing Then
                moDBResultsDSS.Close()
            End If
            moDBResultsDSS = oDBResultsDSS

            moConditionsMgrDSS = New CConditionManager(moDBResultsDSS)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#Region " Symbol Info "

    ''' <summary>
    ''' Creates the SymbolInfo table. A symbol series is identified by the six columns of its
    ''' composite primary key, and SymbolIndex is an auto-incrementing counter that gives each row a
    ''' number. Executing this on a database that already has the table throws, which is why
    ''' InitializeResultsInternal checks for the table first.
    ''' </summary>
    Private Sub CreateSymbolInfoTable(ByVal oResultsDB As dao.Database)

        Const vbMethod As String = "CreateSymbolInfoTable"
        Dim sSQL As String

        'Create the table stucture
        sSQL = "CREATE TABLE [SymbolInfo] " & _
               "([Symbol]       TEXT(255) NOT NULL, " & _
               " [Country]      TEXT(255) NOT NULL, " & _
               " [Exchange]     TEXT(255) NOT NULL, " & _
               " [SymbolType]   INT NOT NULL, " & _
               " [Periodicity]  INT NOT NULL, " & _
               " [Compression]  INT NOT NULL, " & _
               " [SymbolIndex]  COUNTER NOT NULL," & _
               " Primary Key ([Symbol], [Country], [Exchange], [SymbolType], " & _
                             "             [Periodicity], [Compression]))"
        oResultsDB.Execute(sSQL)

        ' Adds a second, named index over the same six columns as the primary key.
        sSQL = "Create Index [SymbolInfo_SEEK_RESULTS] ON [SymbolInfo] " & _
               "([Symbol], [Country], [Exchange], [SymbolType], " & _
               "                             [Periodicity], [Compression]);"

        oResultsDB.Execute(sSQL)

    End Sub

#End Region

End Class
