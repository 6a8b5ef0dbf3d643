' Finds, counts, starts and terminates Windows processes by executable name, backs up the
' application log, and trims text from strategy names. Counting, instance checks, process-ID
' lookup and killing all go through IterateProcesInstances, which walks the process list by one of
' two Win32 paths chosen by platform, reports the match count by reference and returns the ID of
' the last match. Most public members wrap their work in the same handler: an exception reaches
' LogError only when FilterNativeException accepts it, and the function then returns its type's
' default value. SaveLogBackUp first purges old backups and then copies the live log under a
' timestamped name.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Cryptography
Imports System.IO
Imports System.ServiceModel
Imports System.Text.RegularExpressions
Imports System.Web
Imports EldeLin
Imports EldeLin.OTException
Imports C1.Win.C1TrueDBGrid
Partial Public Class CUtility


    ''' <summary>
    ''' PlaySound flags, combined with Or: play without blocking, play no default system sound when
    ''' the file is missing, and treat the first argument as a file path.
    ''' </summary>
    Const SND_ASYNC As Integer = &H1
    Const SND_NODEFAULT As Integer = &H2
    Const SND_FILENAME As Integer = &H20000

    Private Declare Function PlaySoundDLL Lib "Winmm.dll" Alias "PlaySound" (ByVal sPath As String, ByVal hModule As Integer, ByVal nFlags As Integer) As Boolean

    ''' <summary>
    ''' Fixed-width and ordered from year down to second, so backup names sort in the same order as
    ''' their timestamps; CleanOldLogs relies on this when it compares names as strings.
    ''' </summary>
    Private Const LOGFILEFORMAT As String = "yyMMdd_HHmmss"
    Private Const CUR_VT_SYM32_VERSION As String = "VT11PR3I"
    Public Const PRODUCT_SUBMIT_URL As String = "/bin_Logging/QAOTLog.asp"
    Public Const PRODUCT_SUBMIT_SITE As String = "http://www.productsite.example"

    'Sometimes a group has to have multiple tables. We may have to read
    'multiple lists to find a symbol. Therefore, the sreadsymbollist and the
    'sreadvtlist functions are converting the one sent in group to a
    'concatentated list of tables

    Private masVTListTables() As String

    ''' <summary>
    ''' Belongs to each instance rather than being Shared, so two CUtility objects do not see each
    ''' other's entries.
    ''' </summary>
    Private mcolGASignalsCache As New Dictionary(Of String, CGASignals)

    ' APIs used to enumerate physical file path of a process

    Private Declare Function GetWindowThreadProcessId Lib "user32" Alias "GetWindowThreadProcessId" (ByVal hWnd As Integer, ByVal lpdwProcessId As Integer) As Integer
    Private Declare Function AttachThreadInput Lib "user32" Alias "AttachThreadInput" (ByVal idAttach As Integer, ByVal idAttachTo As Integer, ByVal fAttach As Integer) As Integer
    Private Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As Integer
    Private Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hWnd As Integer) As Integer
    Private Declare Function IsIconic Lib "user32" Alias "IsIconic" (ByVal hWnd As Integer) As Integer
    Private Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (ByVal hWnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' ShowWindow commands: SW_RESTORE brings a minimized window back to its normal size and
    ''' position, while SW_SHOW only makes a window visible.
    ''' </summary>
    Const SW_SHOW As Integer = 5
    Const SW_RESTORE As Integer = 9

    ''' <summary>
    ''' Size of the character buffer allocated for process and module file names in
    ''' IterateProcesInstances.
    ''' </summary>
    Const MAX_PATH As Integer = 260
    ''' <summary>
    ''' Access rights combined for OpenProcess: KillProcess asks for SYNCHRONIZE and
    ''' PROCESS_TERMINATE, and the module-name query asks for PROCESS_QUERY_INFORMATION.
    ''' </summary>
    Const SYNCHRONIZE As Integer = &H100000
    Const PROCESS_TERMINATE As Integer = (&H1)
    Const PROCESS_QUERY_INFORMATION As Integer = &H400
    Const TH32CS_SNAPPROCESS As Integer = &H2

    Private Declare Function Process32First Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lppe As PROCESSENTRY32) As Integer
    Private Declare Function Process32Next Lib "kernel32" (ByVal hSnapshot As Integer, ByRef lppe As PROCESSENTRY32) As Integer
    Private Declare Function OpenProcess Lib "Kernel32.dll" (ByVal dwDesiredAccessas As Integer, ByVal bInheritHandle As Integer, ByVal dwProcId As Integer) As Integer
    ''' <summary>
    ''' The ANSI entry point, so the path, command line and working directory are marshalled as
    ''' single-byte strings.
    ''' </summary>
    Private Declare Function CreateProcess Lib "Kernel32.dll" Alias "CreateProcessA" (ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByRef lpProcessAttributes As SECURITY_ATTRIBUTES, ByRef lpThreadAttributes As SECURITY_ATTRIBUTES, ByVal bInheritHandles As Boolean, ByVal dwCreationFlags As UInt32, ByVal lpEnvironment As IntPtr, ByVal lpCurrentDirectory As String, ByRef lpStartupInfo As STARTUPINFO, ByRef lpProcessInformation As PROCESS_INFORMATION) As Boolean
    ''' <summary>
    ''' Fills the buffer starting at the element passed ByRef and reports the number of bytes
    ''' written in cbNeeded. IterateProcesInstances grows the buffer until that count is smaller
    ''' than the buffer.
    ''' </summary>
    Private Declare Function EnumProcesses Lib "Psapi.dll" (ByRef lpidProcess As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer
    Private Declare Function GetModuleFileNameExA Lib "Psapi.dll" (ByVal hProcess As Integer, ByVal hModule As Integer, ByVal ModuleName As String, ByVal nSize As Integer) As Integer
    Private Declare Function EnumProcessModules Lib "Psapi.dll" (ByVal hProcess As Integer, ByRef lphModule As Integer, ByVal cb As Integer, ByRef cbNeeded As Integer) As Integer
    Private Declare Function CreateToolhelp32Snapshot Lib "kernel32" (ByVal dwFlags As Integer, ByVal th32ProcessID As Integer) As Integer

    Private Declare Function CloseHandle Lib "Kernel32.dll" (ByVal hObject As Integer) As Integer
    Private Declare Function TerminateProcess Lib "Kernel32.dll" (ByVal hObject As Integer, ByVal nExitCode As Integer) As Integer

    ''' <summary>
    ''' Reads the current time as UTC into a SYSTEMTIME structure.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetSystemTime")> _
    Private Shared Sub GetSystemTime(ByRef lpSystemTime As SYSTEMTIME)
    End Sub

    ''' <summary>
    ''' Sets the clock from a UTC SYSTEMTIME and returns nonzero on success. The process needs the
    ''' system-time privilege for this call to succeed.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="SetSystemTime")> _
    Private Shared Function SetSystemTime(ByRef lpSystemTime As SYSTEMTIME) As UInteger
    End Function

    ''' <summary>
    ''' Returns a value greater than 32 on success; values of 32 or less are error codes.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Shared counterpart of ProcessIsRunning for callers that have no instance. It returns False
    ''' if the count fails and the exception is logged.
    ''' </summary>
    Public Shared Function ProcessIsRunningShared(ByVal sProcessName As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            ' The name is matched without its extension and without regard to case, so "notepad"
            ' counts NOTEPAD.EXE.
            Return (NumInstances(sProcessName) > 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    Public Function ProcessIsRunning(ByVal sProcessName As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            Return (NumInstances(sProcessName) > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Uses the managed process list in place of the Win32 enumeration. The inner Catch logs every
    ''' failure and returns False, so the outer native-exception handler sees only exceptions raised
    ''' outside that block.
    ''' </summary>
    Public Function ProcessIsRunningNET(ByVal sProcessName As String) As Boolean
        Dim asProcesses() As Process = Nothing
        ' Records how far the method got before a failure, for the log message.
        Dim nStep As Integer
        Dim sNativeStackInfo As String = String.Empty
        Try
            Try
                nStep = 1
                asProcesses = Process.GetProcessesByName(sProcessName)
                nStep = 2
                If asProcesses Is Nothing Then Return False
                Return (asProcesses.Length > 0)
            Catch ex As Exception
                Log("ProcessIsRunning, Step=" & nStep & ControlChars.NewLine & ex.ToString)
                Return False
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try

    End Function

    ''' <summary>
    ''' Checks each name and fills abRunning with one flag per name in the same order. The return
    ''' value is True if at least one of them is running.
    ''' </summary>
    Public Function AnyProcessIsRunning(ByVal asProcessName() As String, ByVal nNumProcesses As Integer, ByRef abRunning() As Boolean) As Boolean
        Dim nCtr As Integer
        Dim bIsRunning As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            ' Resizes the output array to exactly nNumProcesses. With 0 the array becomes empty,
            ' the loop does not run, and the result is False. The caller must pass at least that
            ' many names.
            ReDim abRunning(nNumProcesses - 1)
            For nCtr = 0 To nNumProcesses - 1
                abRunning(nCtr) = ProcessIsRunning(asProcessName(nCtr))
                ' Or does not short-circuit, and the loop continues after a hit, so every entry in
                ' abRunning is filled even after a running process has been found.
                bIsRunning = bIsRunning Or abRunning(nCtr)
            Next
            AnyProcessIsRunning = bIsRunning
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    Public Function PrevInstance() As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            ' The count includes this process itself, so only a second process with the same name
            ' makes the result True.
            If NumInstances(System.Diagnostics.Process.GetCurrentProcess.ProcessName) > 1 Then Return True
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Launches a program without waiting for it. Returns True once the launch succeeds, not when
    ''' the program finishes.
    ''' </summary>
    Public Shared Function StartInstance(ByVal sPath As String, ByVal sCommandLine As String, ByVal sWorkingDirectory As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            Dim oProcessInfo As PROCESS_INFORMATION
            Dim oStartupInfo As STARTUPINFO
            Dim oSecAttr1 As SECURITY_ATTRIBUTES
            Dim oSecAttr2 As SECURITY_ATTRIBUTES

            ' Win32 requires nLength to hold the structure size before SECURITY_ATTRIBUTES can be
            ' passed to CreateProcess.
            oSecAttr1.nLength = Marshal.SizeOf(oSecAttr1)
            oSecAttr2.nLength = Marshal.SizeOf(oSecAttr2)

            ' Where kernel32 is missing (Mono on Linux) the process is started through .NET, also without waiting.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
                Process.Start(New ProcessStartInfo(sPath, sCommandLine) With {.WorkingDirectory = sWorkingDirectory, .UseShellExecute = False})
                Return True
            End If

            ' Passes no inherited handles, creation flags 0, the caller's environment and the
            ' given working directory.
            StartInstance = CreateProcess(sPath, sCommandLine, oSecAttr1, oSecAttr2, False, 0, IntPtr.Zero, sWorkingDirectory, oStartupInfo, oProcessInfo)
            If StartInstance Then
                ' The new process and its thread are not tracked, so both handles are closed at
                ' once. The child keeps running after its handles are closed.
                CloseHandle(oProcessInfo.hProcess)
                CloseHandle(oProcessInfo.hThread)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Deletes backup logs whose timestamp is more than 30 days before now. It works purely on file
    ''' names and ignores file dates.
    ''' </summary>
    Private Sub CleanOldLogs()
        Dim dLimit As Date = Now.AddDays(-30)
        ' Formats the cutoff time with the same pattern used to name backups, so it can be
        ' compared directly with file names.
        Dim sLimit As String = String.Format("{0:" & LOGFILEFORMAT & "}", dLimit)

        If Not Directory.Exists(UserAppPath & "\LOGS") Then Exit Sub
        Dim sFiles() As String = Directory.GetFiles(UserAppPath & "\LOGS")
        For i As Integer = 0 To sFiles.Length - 1
            Dim strFile As String = Path.GetFileName(sFiles(i))
            If strFile.StartsWith("OS_") Then
                ' Fixed-width names compare in time order as plain strings. "OS_" plus an older
                ' stamp sorts below "OS_" plus the cutoff, so only backups older than 30 days are
                ' deleted. Names without the prefix are skipped above.
                If strFile < "OS_" & sLimit Then File.Delete(sFiles(i))
            End If
        Next
    End Sub

    Public Sub SaveLogBackUp()
        Dim sNativeStackInfo As String = String.Empty
        Try
            ' Purging happens before the copy, so a backup made now is never a candidate for
            ' deletion.
            CleanOldLogs()
            Dim sLogNewName As String = CreateUniqueLogFileName()
            ' File.Copy is called without an overwrite flag and throws if the target exists. That
            ' is why the name comes from CreateUniqueLogFileName.
            File.Copy(UserAppPath & "\OT.log", UserAppPath & "\logs\" & sLogNewName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a name of the form OS_yyMMdd_HHmmss.log and creates the logs folder if needed.
    ''' Because the stamp is only accurate to the second, a name that already exists gets "_1" added
    ''' before the extension, and the "_1" name itself is not checked again.
    ''' </summary>
    Private Function CreateUniqueLogFileName() As String
        If Not Directory.Exists(UserAppPath & "\Logs") Then
            Directory.CreateDirectory(UserAppPath & "\logs")
        End If
        Dim sLogFileName As String = String.Format("{0:" & LOGFILEFORMAT & "}", Now)
        Dim sLog As String = "OS_" & sLogFileName & ".log"
        If File.Exists(UserAppPath & "\logs\" & sLog) Then
            sLogFileName &= "_1"
            sLog = "OS_" & sLogFileName & ".log"
        End If
        Return sLog
    End Function

    ''' <summary>
    ''' Same test as the parameterless overload, applied to any process name: True when at least two
    ''' processes with that name are running.
    ''' </summary>
    Public Function PrevInstance(ByVal sProcessName As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try
            If NumInstances(sProcessName) > 1 Then Return True
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    Public Function PrevInstanceNET() As Boolean
        Dim sNativeStackInfo As String = String.Empty
        Try

            Dim sProcessName As String = Process.GetCurrentProcess.ProcessName

            Dim asProcesses() As Process = Process.GetProcessesByName(sProcessName)
            ' UBound of an array with one element is 0, so True means this process plus at least
            ' one other process with the same name.
            If UBound(asProcesses) > 0 Then Return True
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when TerminateProcess reports success. Its nonzero Integer result becomes True,
    ''' which Option Strict Off allows. An ID of 0 or a process that cannot be opened gives False.
    ''' </summary>
    Private Shared Function KillProcess(ByVal nProcessID As Integer) As Boolean
        Dim lProcessHandle As Integer
        Dim lResult As Integer
        If nProcessID = 0 Then Return False
        'Opens the process handle
        lProcessHandle = OpenProcess(SYNCHRONIZE Or PROCESS_TERMINATE, 0, nProcessID)
        If lProcessHandle = 0 Then Return False
        lResult = TerminateProcess(lProcessHandle, 0)
        ' The handle is closed whether or not termination succeeded, so nothing leaks on the
        ' failure path.
        CloseHandle((lProcessHandle))
        Return lResult
    End Function

    ''' <summary>
    ''' Terminates one process only: the last match that IterateProcesInstances found. Other
    ''' instances with the same name keep running.
    ''' </summary>
    Public Shared Function KillInstance(ByVal sProcessName As String) As Boolean
        Dim nProcessID As Integer
        Dim nNumInstances As Integer
        Dim sNativeStackInfo As String = String.Empty
        Try
            nProcessID = IterateProcesInstances(sProcessName, nNumInstances)
            ' A zero count also covers an enumeration failure, since the iterator resets the count
            ' to 0 when it catches an error.
            If nNumInstances = 0 Then Return False
            Return KillProcess(nProcessID)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    Public Shared Function NumInstances(ByVal sProcessName As String) As Integer
        Dim nNumInstances As Integer
        Dim sNativeStackInfo As String = String.Empty
        Try
            IterateProcesInstances(sProcessName, nNumInstances)
            NumInstances = nNumInstances
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Returns the ID of the last matching process, or 0 when none matched. The instance count is
    ''' ignored here.
    ''' </summary>
    Public Shared Function ProcessID(ByVal sProcessName As String) As Integer
        Dim nProcessID As Integer
        Dim nNumInstances As Integer
        Dim sNativeStackInfo As String = String.Empty
        Try
            nProcessID = IterateProcesInstances(sProcessName, nNumInstances)
            Return nProcessID
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Counts processes whose executable name, without extension and ignoring case, equals
    ''' sProcessName. The count is returned through nNumInstances and the ID of the last match as
    ''' the result. Failures are caught here and never reach callers; the count becomes 0, but the
    ''' returned ID keeps any match found before the failure.
    ''' </summary>
    Private Shared Function IterateProcesInstances(ByVal sProcessName As String, ByRef nNumInstances As Integer) As Integer
        Dim lRetVal As Integer
        Dim nNeeded As Integer
        Dim nCount As Integer
        Dim ProcessID As Integer
        Dim alProcessIDs(500) As Integer
        Dim hProcess As Integer
        Dim sPath As String
        Dim i As Integer
        Dim sTemp As String
        Dim hSnapshot As Integer
        Dim pe32 As PROCESSENTRY32

        Dim lStep As Integer
        nNumInstances = 0

        ' if we aren't dealing with NT, remember -- we don't want to blow up with a thread abort in XP
        Try
            Select Case Environment.OSVersion.Platform

                Case PlatformID.Win32NT
                    Dim alBuffer(-1) As Integer
                    lStep = 6
                    ' Starting values chosen so the loop runs at least once: nCount 128 is not
                    ' greater than nNeeded 256.
                    nCount = 128
                    nNeeded = 256
                    ' Doubles the buffer until EnumProcesses leaves part of it unused. With 100
                    ' processes, the first call gets 256 bytes (64 IDs) and fills it, so nNeeded
                    ' is 256 and the loop repeats. The second call gets 512 bytes and returns 400,
                    ' and the loop ends.
                    Do Until nCount > nNeeded
                        nCount *= 2
                        ReDim alBuffer(nCount \ Marshal.SizeOf(ProcessID) - 1)
                        lRetVal = EnumProcesses(alBuffer(0), nCount, nNeeded)
                        lStep = 7
                        If lRetVal = 0 Then Throw New ApplicationException("EnumProcesses failed.")

                    Loop

                    lStep = 8
                    ' nNeeded holds bytes, so dividing by 4 gives the number of process IDs. The
                    ' For bound is evaluated once on entry, so later writes to nNeeded inside the
                    ' loop do not change how many IDs are visited.
                    For i = 0 To nNeeded \ 4 - 1
                        lStep = 9
                        hProcess = OpenProcess(PROCESS_QUERY_INFORMATION Or PROCESS_VM_READ, 0, alBuffer(i))

                        ' OpenProcess returns 0 for processes this account cannot query; those are
                        ' skipped without being counted.
                        If hProcess Then
                            lStep = 10
                            ' Only the first module handle is used afterwards; it identifies the
                            ' process's main executable, whose file name is read next.
                            lRetVal = EnumProcessModules(hProcess, alProcessIDs(0), alProcessIDs.Length * Marshal.SizeOf(ProcessID), nNeeded)
                            If lRetVal Then
                                sPath = New String(Chr(0), MAX_PATH)
                                lStep = 12
                                lRetVal = GetModuleFileNameExA(hProcess, alProcessIDs(0), sPath, sPath.Length)
                                ' A process whose name cannot be read, such as one exiting during
                                ' the scan, returns 0: sPath is then empty, matches nothing and the
                                ' handle is closed below like any other.
                                lStep = 13
                                ' Keeps only the characters the call reported, removing the null
                                ' padding that was allocated up front.
                                sPath = Left(sPath, lRetVal)

                                ' Skips names containing characters that Path methods reject, so
                                ' GetFileNameWithoutExtension is not handed a path that could
                                ' throw and end the whole scan.
                                If sPath.IndexOfAny(Path.GetInvalidPathChars) < 0 Then
                                    sTemp = Path.GetFileNameWithoutExtension(sPath)
                                    If String.Compare(sTemp, sProcessName, True) = 0 Then
                                        nNumInstances += 1
                                        ' Overwritten on each match, so with several instances the
                                        ' ID of the last one in enumeration order is the one
                                        ' returned.
                                        ProcessID = alBuffer(i)
                                    End If
                                End If

                            End If
                            lStep = 14
                            CloseHandle(hProcess)
                        End If
                    Next

                Case PlatformID.Win32Windows

                    lStep = 1
                    ' Takes a snapshot of every process; a return of 0 means it failed, which is
                    ' treated as an error.
                    hSnapshot = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS, 0)

                    If hSnapshot = 0 Then Throw New ApplicationException("CreateToolhelp32Snapshot failed.")
                    lStep = 2
                    ' Refills the name field with MAX_PATH nulls before each call so the
                    ' marshalled buffer has room for the executable name.
                    pe32.sExeFile = New String(Chr(0), MAX_PATH)
                    pe32.dwSize = Len(pe32) - 4 + MAX_PATH
                    lRetVal = Process32First(hSnapshot, pe32)
                    Do Until lRetVal = 0
                        lStep = 3
                        sPath = pe32.sExeFile
                        If sPath.IndexOfAny(Path.GetInvalidPathChars) < 0 Then
                            sPath = Path.GetFileNameWithoutExtension(sPath)
                            If String.Compare(sPath, sProcessName, True) = 0 Then
                                nNumInstances += 1
                                ProcessID = pe32.th32ProcessID
                            End If

                        End If

                        lStep = 4
                        ' Reset again before every Process32Next for the same reason as before
                        ' Process32First.
                        pe32.sExeFile = New String(Chr(0), MAX_PATH)
                        lRetVal = Process32Next(hSnapshot, pe32)
                    Loop
                    lStep = 5
                    CloseHandle((hSnapshot))
                Case Else
                    Throw New System.ApplicationException("Operating System does not support this functionality.")

            End Select
        Catch ex As Threading.ThreadAbortException
            ' A thread abort ends the scan quietly, with no log entry, and reports zero instances.
            nNumInstances = 0
        Catch ex As Exception
            nNumInstances = 0
            ' The step number records where the scan stopped, for example 7 when EnumProcesses
            ' failed or 1 when the snapshot call failed.
            Log("NumInstances, OS={0}, Step={1}{2}{3}", System.Environment.OSVersion.ToString(), lStep, vbNewLine, ex.ToString())
        End Try
        Return ProcessID
    End Function

    ''' <summary>
    ''' Splits on each character of sSeparators individually, not on the string as a whole. Adjacent
    ''' separators produce empty entries: "a,,b" with "," gives "a", "" and "b".
    ''' </summary>
    Public Function Split(ByVal sString As String, ByVal sSeparators As String) As String()
        Dim sNativeStackInfo As String = String.Empty
        Try
            Split = sString.Split(sSeparators.ToCharArray)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

    ''' <summary>
    ''' Instance wrapper around the Shared CleanStrategyNameEx; it logs through the common handler
    ''' if that method throws.
    ''' </summary>
    Public Function CleanStrategyName(ByVal sStrategyName As String) As String
        Dim sNativeStackInfo As String = String.Empty
        Try
            Return CleanStrategyNameEx(sStrategyName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function

#If Sparc = 0 Then
    ''' <summary>
    ''' Compiled only when the conditional constant Sparc is 0 or not defined. Removes the last "
    ''' (+" in the name and everything after it; a name without that marker is returned unchanged.
    ''' </summary>
    Public Shared Function CleanStrategyNameEx(ByVal sStrategyName As String) As String
        Dim sNativeStackInfo As String = String.Empty
        Try
            If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then
                Return sStrategyName
            End If

            ' Reversing the string lets InStr, which searches from the left, find the last
            ' occurrence of " (+" as the first occurrence of "+( ".
            sStrategyName = StrReverse(sStrategyName)

            Dim indexOfOptimizedText As Integer = InStr(1, sStrategyName, "+( ", CompareMethod.Text)

            If indexOfOptimizedText > 0 Then
                ' Skips past the three-character marker and reverses back. "Trend (+Opt)" reversed
                ' is ")tpO+( dnerT"; the marker is found at 5, Mid from 8 gives "dnerT", and
                ' reversing that gives "Trend".
                sStrategyName = StrReverse(Mid(sStrategyName, indexOfOptimizedText + 3))
            Else
                ' No marker, so the second reversal simply restores the original text.
                sStrategyName = StrReverse(sStrategyName)
            End If

            Return sStrategyName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeStackInfo)
        End Try
    End Function
#End If

End Class
