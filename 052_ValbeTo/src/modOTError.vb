#Region "Imports"
Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EldeLin
#End Region 'Imports

''' <summary>
''' Shared error and trace log. Each write takes the writer lock, opens the file in append mode,
''' writes, and closes it again, so InitError must have set the path and file name first.
''' </summary>
Module modOTError

    'Tracing switch for debug.writeline messages
    Public goTraceSwitch As TraceSwitch = New TraceSwitch(GetEXEName(), "Global Tracing Switch")

    ''' <summary>
    ''' One filter entry holds a short exception type name and an error number. An error number of 0
    ''' matches every error number of that type.
    ''' </summary>
    Private Structure TypeFilterException
        Dim sExceptionTypeName As String
        Dim nErrorNr As Integer
    End Structure

#Region "API functions and Constants"
    Public Const E_NOTIMPL = &H80004001
    Private Declare Function GetCurrentThreadId Lib "kernel32" Alias "GetCurrentThreadId" () As Integer
    Declare Function NSExceptionDescription Lib "Dlls\OTExceptionHandler2009" Alias _
                            "NSExceptionDescription" (ByVal lExceptionPointers As Integer, _
                            <MarshalAs(UnmanagedType.AnsiBStr)> _
                            ByRef sDescription As String) As Boolean
    Declare Function NSCallStack Lib "Dlls\OTExceptionHandler2009" Alias _
                            "NSCallStack" (ByVal lExceptionPointers As Integer, _
                            <MarshalAs(UnmanagedType.AnsiBStr)> _
                            ByRef sCallStack As String) As Boolean
#End Region 'API functions and Constants

#Region "Private Module Level Variables" ' * Variables for Logging Routines

    Private msLogFileName As String = ""
    Private msModulesFileName As String
    Private msLogPath As String

    Private mbAutoFileName As Boolean
    Private mbHeaderCreated As Boolean
    Private mbSilentReport As Boolean
    Private mbStandalone As Boolean

    Private moLogFile As StreamWriter

    Private mbErrorsOccurred As Boolean
    ' Variable(s) for Filter Number Utility Functionality
    Private mlErrorCount As Long

    Private msModule As String
    Private msMessage As String
    Private msProductName As String = ""

    ''' <summary>
    ''' Serializes log writes between threads of this process only. Other processes can still
    ''' append, because the file is opened with FileShare.ReadWrite.
    ''' </summary>
    Private moLogLock As ReaderWriterLock = New ReaderWriterLock

    Private masExceptionType() As TypeFilterException = New TypeFilterException() {}

#End Region 'Private Module Level Variables

#Region "Property Get(s)/Let(s) Procedures"
    ''' <summary>
    ''' Default for the LogError overloads that take no bSilent argument. True keeps top-level
    ''' errors out of the message box, but they are still logged.
    ''' </summary>
    Public Property SilentReport() As Boolean
        Get
            'you can do any processing here before the property is returned
            '
            'note that the return val is set using the property itself
            SilentReport = mbSilentReport
        End Get
        Set(ByVal vData As Boolean)
            'you can do any processing here before the property is recorded
            '
            'note that the new value is referred to using the parameter vData
            mbSilentReport = vData
        End Set
    End Property

    ''' <summary>
    ''' When True, LogError never rethrows, even with bTopRoutine False; see the Catch in LogError.
    ''' </summary>
    Public Property Standalone() As Boolean
        Get
            'you can do any processing here before the property is returned
            '
            'note that the return val is set using the property itself
            Standalone = mbStandalone
        End Get
        Set(ByVal vData As Boolean)
            'you can do any processing here before the property is recorded
            '
            'note that the new value is referred to using the parameter vData
            mbStandalone = vData
        End Set
    End Property
#End Region 'Property Get(s)/Let(s) Procedures

    ''' <summary>
    ''' Sets the folder and file name used by every later log write. Also reads the product name,
    ''' which is used as the message box title and in error text.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sPrognamName As String


        Try
            msLogFileName = sLogFileName
            msLogPath = sPath

            sPrognamName = Assembly.GetExecutingAssembly().Location

            Dim fVersion As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sPrognamName)
            msProductName = fVersion.ProductName

        Catch e As Exception
            ' bTopRoutine is True in these handlers, so a failure is logged and possibly shown,
            ' but never rethrown to the caller.
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub

    '*  <MethodName> ErrorOccurred
    '*      <OVERVIEW>
    '*          Returns a boolean whether or not an non-filtered error has been logged
    '*          by LogError during the life of program.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*          True if a LogError has been raised, False if not.
    '*      </RETURNS>
    '*  </MethodName>
#Region "ErrorOccurred"
    ''' <summary>
    ''' True once LogError has logged an unfiltered error with a number above zero. It stays True
    ''' until ResetError or SetErrorOccurred clears it.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Try
            ErrorOccurred = mbErrorsOccurred
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try

    End Function
#End Region 'ErrorOccurred

    '*  <MethodName> SetErrorOccurred
    '*      <OVERVIEW>
    '*          Allows a developer manually to turn on or off the ErrorOccurred flag
    '*          If a LogError has been raised with an non-filtered error this flag is turned on.
    '*        but can be subsequently turned off.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*          True if a LogError has been raised, False if not.
    '*      </RETURNS>
    '*  </MethodName>
#Region "SetErrorOccurred"
    Public Sub SetErrorOccurred(ByVal bErrorsOccurred As Boolean)
        Try
            mbErrorsOccurred = bErrorsOccurred
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region 'SetErrorOccurred

    '*  <MethodName> ResetError
    '*      <OVERVIEW>
    '*          Resets the ERROR object' variables Err.Clear and mbErrorOccurred to False.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "ResetError"
    Public Sub ResetError()
        Try
            Err.Clear()
            mbErrorsOccurred = False
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub

    Public Sub Report(ByVal sEntry As String)
        Dim objFormMsgBox As New frmMsgBox
        Try
            If EldeLin.modMain.gbAutoTesting Then
                objFormMsgBox.Activate_Form(msProductName, sEntry, 1)  'give it one second delay
            Else
                objFormMsgBox.Activate_Form(msProductName, sEntry, 60)
            End If

        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region 'ResetError


    '*  <MethodName> Log
    '*      <OVERVIEW>
    '*          logs a statement to the log file.
    '*          Stamps the current date and time onto the log entry.
    '*          Logs the current date and time stamp.
    '*
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "Log"
    ''' <summary>
    ''' With no arguments the text is written unformatted. Braces in it, as in exception text passed
    ''' by LogException, therefore cannot make String.Format throw.
    ''' </summary>
    Public Sub Log(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
        Try
            If aoArg Is Nothing OrElse aoArg.Length = 0 Then
                WLog(Now.ToString & " " & sFormat)
            Else
                WLog(Now.ToString & " " & System.String.Format(sFormat, aoArg))
            End If
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region 'Log

    '*  <MethodName> LogException
    '*      <OVERVIEW>
    '*          Relogs or reports information that has been logged in an already caught exception
    '*
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "LogException"
    ''' <summary>
    ''' Both branches write e.ToString; bReport only decides whether Log adds the timestamp prefix.
    ''' No dialog is shown either way.
    ''' </summary>
    Public Sub LogException(ByVal e As Exception, ByVal bReport As Boolean)
        If bReport Then
            Log(e.ToString)
        Else
            WLog(e.ToString)
        End If
    End Sub
#End Region 'LogException


    '*  <MethodName> WLog
    '*      <OVERVIEW>
    '*          logs a single line of information to the log file.
    '*          This is just a raw write to the log file, no information is added.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "WLog"
    ''' <summary>
    ''' Raw write without a timestamp. The file is opened and closed on every call, so each line is
    ''' on disk and visible to other readers at once.
    ''' </summary>
    Public Sub WLog(ByVal sInfo As String)
        Try
            InitLogWriter()
            moLogFile.WriteLine(sInfo)
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        Finally
            moLogFile.Close()
            ' Released only if held, since ReleaseWriterLock throws when the lock was never taken.
            If moLogLock.IsWriterLockHeld Then moLogLock.ReleaseWriterLock()
        End Try
    End Sub
#End Region 'WLog

    '*  <MethodName> LogError
    '*      <OVERVIEW>
    '*          Reports a single error and formats the outpot to the error log file
    '*          Emulates VB's onerror error handling routine
    '*
    '*          Compatible with all VB versions
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "LogError [Current Error information]"
    Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal bTopRoutine As Boolean)
        ' Takes the stack from the exception and the silent flag from SilentReport.
        LogError(oException, nError, sErrorDescription, oException.StackTrace, bTopRoutine, mbSilentReport)
    End Sub

    Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal bTopRoutine As Boolean, ByVal bSilent As Boolean)
        LogError(oException, nError, sErrorDescription, oException.StackTrace, bTopRoutine, bSilent)
    End Sub

    Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal sStack As String, ByVal bTopRoutine As Boolean)
        LogError(oException, nError, sErrorDescription, sStack, bTopRoutine, mbSilentReport)
    End Sub

    Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal sStack As String, ByVal bTopRoutine As Boolean, ByVal bSilent As Boolean)
        Dim sModule As String = ""
        Dim sRoutine As String = ""
        Dim sCallStack As String = ""
        Dim sMessage As String

        ' Filtered exceptions are dropped completely: no log line, no dialog, no rethrow even when
        ' bTopRoutine is False, and the error flag stays unchanged.
        If Not FilterException(oException, nError) Then
            Try
                InitLogWriter()

                ' Or keeps the flag on once it is set. Error numbers of zero or below never turn
                ' it on.
                mbErrorsOccurred = mbErrorsOccurred Or nError > 0 ' avoid turning this off if this is called standalone by an error condition that is non-real
                ' May replace the number, description and stack with those of the innermost
                ' exception, so ParseStack sees the combined stack.
                GetInnerExceptionInfo(oException, nError, sErrorDescription, sStack)
                ParseStack(sStack, sModule, sRoutine, sCallStack)

                Dim sCurrentThread As String
                If Thread.CurrentThread IsNot Nothing Then
                    sCurrentThread = Thread.CurrentThread.ManagedThreadId.ToString
                Else
                    sCurrentThread = "N/A"
                End If

                ' Example output: "<time> Error 5: Bad file.", then "Occured in routine - frmMain
                ' .Load", the call stack, and the managed and Win32 ids of the current thread.
                sMessage = String.Format("{0} Error {1}: {2}." & vbCrLf & "Occured in routine - {3} .{4}" & vbCrLf & vbCrLf & "Process Sequence (" & msProductName & "): " & vbCrLf & "-----------------" & vbCrLf & "{5}" & vbCrLf & "CurrentThreadId: Managed={6}, Non-managed={7}" & vbCrLf, _
                                            Now.ToString, _
                                            nError, _
                                            sErrorDescription, _
                                            sModule, sRoutine, sCallStack, _
                                            sCurrentThread, _
                                            GetCurrentThreadId())

                moLogFile.WriteLine(sMessage)

                ' Only the top routine shows the dialog, so an error passed up through several
                ' levels is shown once.
                If bTopRoutine And Not bSilent Then
                    Report(sErrorDescription)
                End If

                ' This throw is caught by the Catch below. Since ex is oException, their Source
                ' matches, so the exception leaves this routine only when Standalone is False.
                If Not bTopRoutine Then
                    Throw oException
                End If

            Catch ex As Exception
                'if we are already trying to report an error and there is one in THIS routine
                If ex.Source = oException.Source Then
                    ' Any failure in the Try whose Source equals that of the logged exception is
                    ' handled the same way as the rethrow above.
                    If Not mbStandalone Then Throw oException
                Else
                    ' Other failures while logging are written to the log instead of propagating.
                    ' This uses the WriteLine format overload, with Err values taken from the new
                    ' failure.
                    moLogFile.WriteLine("{0} Error {1}: {2}." & vbCrLf & "Occured in routine - {3} .{4}" & vbCrLf & vbCrLf & "Process Sequence (" & msProductName & "): " & vbCrLf & "-----------------" & vbCrLf & "{5}", Now.ToString, Err.Number, Err.Description, "modOTError", "LogError", ex.StackTrace)
                End If
            Finally
                moLogFile.Close()
                If moLogLock.IsWriterLockHeld Then moLogLock.ReleaseWriterLock()
            End Try
        End If
    End Sub
#End Region 'LogError [Current Error information]

    '*  <MethodName> LogHeader
    '*      <OVERVIEW>
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "LogHeader"
    Public Sub LogHeader(ByVal sHeader As String)
        ' Version text is "major.minor (build)"; for example, FileMajorPart 4, FileMinorPart 2 and
        ' ProductBuildPart 117 give "4.2 (117)". The product name is passed as both product and
        ' component.
        Dim fVersion As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)
        LogHeader(sHeader, msProductName, msProductName, Environment.OSVersion.ToString(), String.Format("{0}.{1} ({2})", fVersion.FileMajorPart, fVersion.FileMinorPart, fVersion.ProductBuildPart))
    End Sub

    '*  <MethodName> LogHeader
    '*      <OVERVIEW>
    '*          Logs a standard header to the current log file.
    '*          A standard header defines the application and module name and also the system
    '*          information of the client machine.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>

    Public Sub LogHeader(ByVal sHeader As String, ByVal sProduct As String, ByVal sComponent As String, ByVal sSystem As String, ByVal sVersion As String)
        ' Deleting the LogFile if it already exists
        Try
            ' Deleting first makes the header start a new file, so anything logged earlier in this
            ' run is lost.
            Dim f As FileInfo = New FileInfo(msLogPath & "\" & msLogFileName)
            If f.Exists Then
                f.Delete()
            End If
            InitLogWriter()

            ' An empty sHeader adds no line.
            sHeader = String.Format(sProduct & " Log File" & vbCrLf _
                        & CStr(IIf(Len(sHeader) > 0, sHeader & vbCrLf, "")) _
                        & "Date/Time:" & vbTab & vbTab & "{0}" & vbCrLf & "Component:" & vbTab & vbTab & "{1}" & vbCrLf _
                        & "System:" & vbTab & vbTab & vbTab & "{2}" & vbCrLf _
                        & "Version:" & vbTab & vbTab & "{3}" & vbCrLf _
                        & "--------------------------------------------------------" & vbCrLf, _
                        Now, sComponent, _
                        sSystem, sVersion)
            moLogFile.WriteLine(sHeader)
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        Finally
            moLogFile.Close()
            If moLogLock.IsWriterLockHeld Then moLogLock.ReleaseWriterLock()
        End Try

    End Sub
#End Region 'LogHeader

    '*  <MethodName> CriticalError
    '*      <OVERVIEW>
    '*          Logs a critical error to the log file
    '*          Slightly different format than a normal error message to create more attention
    '*          for a critical error.
    '*
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "Critical Error"
    ''' <summary>
    ''' Only shows the message; nothing is written to the log here.
    ''' </summary>
    Public Sub CriticalError(ByVal sMessage As String)
        Try
            Report(sMessage)
        Catch e As Exception
            LogError(e, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region 'Critical Error

    '*  <MethodName> AddFilterException
    '*      <OVERVIEW>
    '*          Instructs the LogError method to ignore any errors of the given type(s).
    '*          
    '*
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "AddFilterException"
    ' Add an exception type and numer to the list of exceptions to ignore
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        ' Number 0 filters every error number of this type.
        AddFilterException(sExceptionTypeName, 0)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        ' Grows the array by one. Duplicate entries are not checked.
        ReDim Preserve masExceptionType(masExceptionType.Length)
        masExceptionType(masExceptionType.Length - 1).sExceptionTypeName = sExceptionTypeName
        masExceptionType(masExceptionType.Length - 1).nErrorNr = nErrorNr
    End Sub

    ' Filter Number Utility Functionality
    Private Function FilterException(ByVal oException As Exception, ByVal nErrorNr As Integer) As Boolean

        ' look through the exception hierarchy for the inner most
        Dim oIterator As Exception = oException
        ' Only the innermost exception's type is compared. A wrapper is therefore filtered when
        ' its deepest cause is listed, and a listed wrapper type never matches while it has an
        ' inner exception.
        While Not (oIterator.InnerException Is Nothing)
            oIterator = oIterator.InnerException
        End While

        Dim i As Integer
        ' find the exception type in the list of exceptions to filter
        For i = 0 To masExceptionType.Length - 1
            ' TypeName gives the class name without namespace, for example "IOException" rather
            ' than "System.IO.IOException". The comparison ignores case.
            If StrComp(TypeName(oIterator), masExceptionType(i).sExceptionTypeName, CompareMethod.Text) = 0 Then
                ' found the exception; if the supplied error code matches the filtered one
                ' (or the filter has no error code) then skip the log error process
                If masExceptionType(i).nErrorNr = nErrorNr Or masExceptionType(i).nErrorNr = 0 Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function
#End Region 'AddFilterException

    '*  <MethodName> InitLogWriter
    '*      <OVERVIEW>
    '*          Opens the logfile with lock so threading logging does not cause
    '*          multiple errors.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>

#Region "InitLogWriter"
    Private Sub InitLogWriter()
        ' Waits without timeout. The writer lock is reentrant on one thread, so LogError called
        ' from a Catch in WLog or LogHeader takes it again; each Finally then releases one level.
        moLogLock.AcquireWriterLock(-1)
        ' Append creates the file when it is missing. moLogFile is a single shared field, so it is
        ' only valid while the writer lock is held.
        moLogFile = New StreamWriter(New FileStream(msLogPath & "\" & msLogFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
        moLogFile.AutoFlush = True
    End Sub
#End Region 'InitLogWriter

    '*******************************************************************
    '*  <MethodName> ParseStack
    '*      <OVERVIEW>
    '*          Converts the individual stack entries into a callstack
    '*          and Module and Rotine strings.
    '*          sFullStack:   Input string containing the full stack
    '*          sModule:      Returns the name of the module (class/form eth.)
    '*          sRoutine:     Returns the routine name
    '*          sCallStack    Returns the full callstack with code lines truncated/removed
    '*
    '*          Important: Identification of sModule and sRoutine unfortunately is based on how .NET
    '*            builds the callstack and is super sensitive against any changes
    '*            Never, release, re-order, add modules in the Imports area, change function calls ect.
    '*
    '*          Make sure to call this method from the same routine level all the time
    '*              If you want to change this, you need to change vbNamespace control in the code below
    '*
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
    '*******************************************************************
    '*
#Region "ParseStack"
    ''' <summary>
    ''' Example: "   at ValbeTo.frmMain.Form_Load(Object sender...)" splits on '.' and '(' into
    ''' ValbeTo, frmMain, Form_Load and so on, giving module frmMain and routine Form_Load. A
    ''' deeper namespace shifts the parts, so A.B.frmMain.Load gives module B.
    ''' </summary>
    Private Sub ParseStack(ByVal sFullStack As String, ByRef sModule As String, ByRef sRoutine As String, ByRef sCallStack As String)
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim nFirstIndex As Integer
        Dim anSeparator1(1) As Char
        Dim anSeparator2(1) As Char
        Dim asStack() As String
        Dim sPathFile() As String
        Dim sStack() As String

        anSeparator1(0) = ControlChars.Lf
        anSeparator1(1) = ControlChars.Cr
        anSeparator2(0) = "."c
        anSeparator2(1) = "("c

        'seperate stack into individual entries
        sModule = "N/A"
        sRoutine = "N/A"
        sCallStack = "N/A"

        'seperate the full stack into individual stacks
        If sFullStack IsNot Nothing Then
            ' Split Stack into smaller units
            asStack = sFullStack.Split(anSeparator1)
            'get rid of all that has no content
            If asStack.Length <> 0 Then
                ' Splitting on CR and LF separately leaves an empty entry between each pair. Those
                ' entries and whitespace-only lines are dropped here.
                ReDim sStack(asStack.Length - 1)
                For nIndex = 0 To asStack.Length - 1
                    If asStack(nIndex).Trim.Length <> 0 Then
                        sStack(nCount) = asStack(nIndex)
                        nCount += 1
                    End If
                Next

                If nCount <> 0 Then
                    ReDim Preserve sStack(nCount - 1)

                    ' Standard .net Stack
                    If sStack.Length > 0 AndAlso sStack(0).Length >= 6 AndAlso String.Compare(sStack(0).Substring(0, 6), "   at ", True) = 0 Then
                        'Build an itemized callstack
                        sCallStack = ""
                        nFirstIndex = -1
                        For nIndex = 0 To sStack.Length - 1
                            ' Lines here are non-blank, so index 0 exists. One leading space is
                            ' removed from each line.
                            If sStack(nIndex)(0) = " "c Then
                                sCallStack &= sStack(nIndex).Substring(1) & ControlChars.CrLf
                            Else
                                sCallStack &= sStack(nIndex) & ControlChars.CrLf
                            End If

                            If nFirstIndex = -1 Then
                                sPathFile = (sStack(nIndex).Substring(6)).Split(anSeparator2)

                                'we need at least 3 elements: namespace.module.routine
                                If sPathFile.Length >= 3 AndAlso sPathFile(0).ToLower <> "system" AndAlso sPathFile(0).ToLower <> "c1" AndAlso sPathFile(0).ToLower <> "microsoft" Then

                                    ' Frames of LogError itself are skipped, so the caller of
                                    ' LogError is reported as the failing routine.
                                    If sPathFile(1).ToLower = "modoterror" AndAlso (sPathFile(2).ToLower = "logerror" OrElse sPathFile(2).ToLower = "logcompleteerror") Then
                                    Else
                                        nFirstIndex = nIndex
                                    End If
                                End If
                            End If
                        Next

                        ' When no frame matches, the first line is used.
                        If nFirstIndex = -1 Then nFirstIndex = 0

                        sPathFile = (sStack(nFirstIndex).Substring(7)).Split(anSeparator2)
                        'we need at least 3 elements: namespace.module.routine
                        If sPathFile.Length >= 3 Then
                            sModule = sPathFile(1)
                            sRoutine = sPathFile(2)
                        End If
                    End If
                End If ' nCount <> 0
            End If
        End If 'not nothing
    End Sub
#End Region 'ParseStack


    '*  <MethodName> AppPath
    '*      <OVERVIEW>
    '*          Returns the path to the main project executable. Cleans up any paths indicating
    '*          .Net compiled DEBUG/RELEASE in the string value.
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "AppPath"
    ''' <summary>
    ''' Returns the folder of the entry assembly, or of this assembly when there is no entry
    ''' assembly. One trailing Plugins or Dlls folder is stripped, so App\Dlls becomes App.
    ''' </summary>
    Private Function AppPath() As String

        If Not Assembly.GetEntryAssembly() Is Nothing Then
            AppPath = System.Reflection.Assembly.GetEntryAssembly().Location
        Else
            AppPath = System.Reflection.Assembly.GetExecutingAssembly().Location
        End If

        AppPath = Path.GetDirectoryName(AppPath)

        If Path.GetFileName(AppPath).ToLower = "plugins" Or Path.GetFileName(AppPath).ToLower = "dlls" Then
            AppPath = Path.GetDirectoryName(AppPath)
        End If

    End Function
#End Region 'AppPath

    '*  <MethodName> GetEXEName
    '*      <OVERVIEW>
    '*          returns the name of the current executable excluding the extention.
    '*          (Added logic to help standalone EXE in EP)
    '*      </OVERVIEW>
    '*      <RETURNS>
    '*      </RETURNS>
    '*  </MethodName>
#Region "GetEXEName"
    ''' <summary>
    ''' Runs during module initialization to name goTraceSwitch, so the switch entry in the
    ''' application config must use this name.
    ''' </summary>
    Private Function GetEXEName() As String
        GetEXEName = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        'EP Addition because standlone EP exe passes 'VB6' as executable name
        If StrComp(GetEXEName, "VB6") = 0 Then
            GetEXEName = DirectCast(Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly, GetType(AssemblyProductAttribute)), AssemblyProductAttribute).Product
        End If

    End Function
#End Region 'GetEXEName


    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '- Summary Tracing Functions and Naker Functions - Tracing adds -
    '- debug.writeline messages in the immediate window during runtime testing -
    '- and also writes to the Process Monitor (SysInternals) in debug mode only -
    '- also MAKER functionality to provide preety code and syntax -
    '- the subroutine functions will populate the error log with messages -
    '====================================================================================>
    '  ENTER SUB and EXIT SUB - Instruments a subroutine for tracing.
    '  This function should be invoked at the beginning of your subroutine
    '====================================================================================>
    Public Sub EnterSub(ByVal sModule As String, ByVal sSub As String)
        ' Indent and Unindent run only at Verbose level. EnterSub and ExitSub calls must be
        ' paired, with the level unchanged in between, or the indentation drifts.
        If goTraceSwitch.TraceVerbose Then
            Trace.WriteLine("Enter " & sModule & ":" & sSub)
            Trace.Indent()
        End If
    End Sub

    Public Sub ExitSub(ByVal sModule As String, ByVal sSub As String)
        If goTraceSwitch.TraceVerbose Then
            Trace.Unindent()
            Trace.WriteLine("Exit " & sModule & ":" & sSub)
        End If
    End Sub

    '====================================================================================>
    '   TRACE FUNCTIONS - TraceWarning - TraceInfo - TraceVerbose
    '====================================================================================> 
    Public Sub TraceWarning(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

        'Summary trace function for debugging only will log messages to immediate window
        If goTraceSwitch.TraceWarning Or goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
            ' sFormat always goes through String.Format, unlike in Log, so literal braces must be
            ' doubled even with no arguments.
            Trace.WriteLine(Now.ToString & ": ," & System.String.Format(sFormat, aoArg))
        End If

    End Sub

    Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

        'Summary trace function for debugging only will log messages to immediate window
        If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then
            Trace.WriteLine(Now.ToString & ": ," & System.String.Format(sFormat, aoArg))
        End If

    End Sub

    Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

        'Summary trace function for debugging only will log messages to immediate window
        If goTraceSwitch.TraceVerbose Then
            Trace.WriteLine(Now.ToString & ": ," & System.String.Format(sFormat, aoArg))
        End If

    End Sub

#Region "GetInnerExceptionInfo"
    ''' <summary>
    ''' Acts only when there is an inner exception or nErrNumber is 0. Otherwise all ByRef values
    ''' are left as passed.
    ''' </summary>
    Public Sub GetInnerExceptionInfo(ByVal ex As Exception, ByRef nErrNumber As Integer, ByRef sErrDesc As String, ByRef sStack As String)
        Dim exLast As Exception = ex
        Dim exEldeLin As EldeLin.CExceptionBase = Nothing

        If Not (ex Is Nothing) AndAlso (Not (ex.InnerException Is Nothing) Or nErrNumber = 0) Then
            sStack = exLast.StackTrace
            Do
                ' Keeps the last CExceptionBase found, which is the one closest to the innermost
                ' exception.
                If TypeOf (exLast) Is EldeLin.CExceptionBase Then
                    exEldeLin = exLast
                End If
                If exLast.InnerException Is Nothing Then
                    Exit Do
                Else
                    exLast = exLast.InnerException
                    ' Stacks are joined innermost first: an outer A wrapping B gives B's stack, a
                    ' dash line, then A's stack.
                    sStack = exLast.StackTrace & ControlChars.NewLine & _
                        "--------------------" & ControlChars.NewLine & _
                        sStack
                End If
            Loop

            ' The CExceptionBase code and message are used only when its message equals the
            ' innermost exception's message.
            If Not (exEldeLin Is Nothing) AndAlso (exEldeLin.Message = exLast.Message) Then
                nErrNumber = exEldeLin.ErrorCode
                sErrDesc = exEldeLin.Message
            Else
                Try
                    ' Throwing and catching the innermost exception loads it into VB's Err object,
                    ' which supplies its number and description.
                    Throw exLast
                Catch eTemp As Exception
                    nErrNumber = Err.Number
                    sErrDesc = Err.Description
                End Try
            End If
        End If

    End Sub
#End Region

#Region "FilterNativeException"
    ''' <summary>
    ''' Always returns True. If either native call fails, only its part is replaced with placeholder
    ''' text. The result is the description, CRLF, then the call stack.
    ''' </summary>
    Public Function FilterNativeException(ByVal nExceptionPointers As IntPtr, ByRef sNativeExceptionInfo As String) As Boolean
        Dim sDescription As String = ""
        Dim sCallStack As String = ""

        If Not NSExceptionDescription(nExceptionPointers.ToInt32, sDescription) Then
            sDescription = "Description N/A"
        End If

        If Not NSCallStack(nExceptionPointers.ToInt32, sCallStack) Then
            sCallStack = "Call Stack N/A"
        End If

        sNativeExceptionInfo = sDescription & ControlChars.CrLf & sCallStack

        Return True
    End Function
#End Region


End Module
