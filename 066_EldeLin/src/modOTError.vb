' Logs errors to a single log file and reports them to the user. Errors passed to LogError are
' checked against per-assembly filters, traced to their innermost exception, and parsed for the
' source module and routine before being appended with their call stack. Per-caller state lives in
' a dictionary of CErrorData entries keyed by the calling assembly's full name. One
' ReaderWriterLock guards both that dictionary and the shared log writer, which is opened and
' closed around every write. InitError sets the log path and file name the writes depend on, and
' hooks process-wide unhandled-exception handlers that log the failure and then offer a restart.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security
<SecuritySafeCritical(), PermissionSet(SecurityAction.Demand, Name:="FullTrust")>
Public Module modOTError

  Public Const E_NOTIMPL As Integer = &H80004001

  Friend goExistingErrorMsg As frmMsgBox
  ''' <summary>
  ''' Process-wide rather than per assembly: set by LogErrorInternal for unfiltered errors and by
  ''' LogException, and cleared only by ResetTaskError.
  ''' </summary>
  Private mbTaskErrorOccurred As Boolean
  Private moTaskException As Exception

  ''' <summary>
  ''' Shared by every writer; it is opened by InitLogWriter and closed again in each caller's
  ''' Finally, so it is only valid while the writer lock is held.
  ''' </summary>
  Private moLogFile As IO.StreamWriter
  Private msLogFileName As String
  Private msLogPath As String
  Private msProductName As String
  Private mbSilentReport As Boolean
  Private mbGlobalHandlersInitialized As Boolean


  '**************************************************************************************************************

  Public gbKillingApplication As Boolean
  ''' <summary>
  ''' RestartApp sets this when the user accepts a restart, and the global handlers then stop
  ''' reacting to further errors.
  ''' </summary>
  Public gbExitingApplication As Boolean

  '**************************************************************************************************************
  Private Class CErrorData
    Private Structure TypeFilterException
      Dim sExceptionTypeName As String
      Dim nErrorNr As Integer
    End Structure

    ''' <summary>
    ''' One instance exists per calling assembly, so error flags, the Standalone setting and the
    ''' exception filters of one assembly never affect another.
    ''' </summary>
    Public ErrorsOccurred As Boolean
    Public ErrorCount As Long
    Public Standalone As Boolean
    ''' <summary>
    ''' Starts as an empty array (upper bound -1), so Length is 0 until the first filter is added.
    ''' </summary>
    Private masExceptionType() As TypeFilterException

    Public Sub New()
      ReDim masExceptionType(-1)
    End Sub

    ''' <summary>
    ''' Grows the array by one and fills the new last slot; duplicate entries are kept and are
    ''' harmless.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
      ReDim Preserve masExceptionType(masExceptionType.Length)
      masExceptionType(masExceptionType.Length - 1).sExceptionTypeName = sExceptionTypeName
      masExceptionType(masExceptionType.Length - 1).nErrorNr = nErrorNr
    End Sub

    ''' <summary>
    ''' Matches only the innermost exception of the chain, by its simple type name compared
    ''' case-insensitively. A stored number of 0 matches any error number.
    ''' </summary>
    Public Function FilterException(ByVal oException As Exception, ByVal nErrorNr As Integer) As Boolean
      Dim lIndex As Integer

      Do While Not oException.InnerException Is Nothing
        oException = oException.InnerException
      Loop
      ' Ignore specific type exceptions
      For lIndex = 0 To masExceptionType.Length - 1
        ' Example: after AddFilterException("IOException"), an ApplicationException wrapping an
        ' IOException is filtered for every error number, while an entry with number 5 filters
        ' only when nErrorNr is 5.
        If StrComp(TypeName(oException), masExceptionType(lIndex).sExceptionTypeName, CompareMethod.Text) = 0 AndAlso
            (masExceptionType(lIndex).nErrorNr = nErrorNr Or masExceptionType(lIndex).nErrorNr = 0) Then
          Return True
        End If
      Next
      Return False
    End Function

  End Class

  ''' <summary>
  ''' Both take the native exception pointers as a 32-bit value, return text through a ByRef ANSI
  ''' BSTR, and report success as True.
  ''' </summary>
  Declare Function NSExceptionDescription Lib "Dlls\VTExceptionHandler120" Alias "NSExceptionDescription" (ByVal lExceptionPointers As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef sDescription As String) As Boolean
  Declare Function NSCallStack Lib "Dlls\VTExceptionHandler120" Alias "NSCallStack" (ByVal lExceptionPointers As Integer, <MarshalAs(UnmanagedType.AnsiBStr)> ByRef sCallStack As String) As Boolean

  Private Function FilterException(ByVal oErrorData As CErrorData, ByVal oException As Exception, ByVal nErrorNr As Integer) As Boolean
    Return oErrorData.FilterException(oException, nErrorNr)
  End Function

  ''' <summary>
  ''' Guards mcolClients and moLogFile together; InitLogWriter holds the writer lock across a whole
  ''' log write.
  ''' </summary>
  Private moLogLock As New Threading.ReaderWriterLock
  Private mcolClients As New Dictionary(Of String, CErrorData)
  ''' <summary>
  ''' Field initialization calls GetEXEName, so the switch is named after the host executable or the
  ''' product fallback.
  ''' </summary>
  Public goTraceSwitch As New TraceSwitch(GetEXEName, "Global Tracing Switch")

  ''' <summary>
  ''' On success the writer lock stays held and the stream stays open; the caller must close
  ''' moLogFile and release the lock in a Finally. On failure the lock is released here and
  ''' moLogFile writes nowhere, so the callers' writes and Close do not fail in turn.
  ''' </summary>
  Private Sub InitLogWriter()

    moLogLock.AcquireWriterLock(-1)
    Try
      moLogFile = New IO.StreamWriter(New IO.FileStream(msLogPath & "\" & msLogFileName, IO.FileMode.Append, _
                                      IO.FileAccess.Write, IO.FileShare.ReadWrite))
      moLogFile.AutoFlush = True
    Catch e As Exception
      moLogFile = IO.StreamWriter.Null
      moLogLock.ReleaseWriterLock()
      TraceError("InitLogWriter - Failed to create the log file: {0}\{1} - {2}", msLogPath, msLogFileName, e.ToString())
    End Try
  End Sub

  ''' <summary>
  ''' Derives the error's origin from a .NET stack trace text. It drops blank lines, strips one
  ''' leading space from each line to build sCallStack, and picks the first frame that is neither
  ''' framework code nor this module's logging routines. Example: for the frames "   at
  ''' System.IO.File.Open(...)" and "   at App.frmMain.Load(...)", it yields App, frmMain and Load.
  ''' Outputs stay "N/A" unless the first non-blank line starts with "   at ".
  ''' </summary>
  Private Sub ParseStack(ByVal sFullStack As String, ByRef sAssembly As String, ByRef sModule As String, _
                       ByRef sRoutine As String, ByRef sCallStack As String)

    Dim lFrom As Integer
    Dim lTo As Integer
    Dim lLevel As Integer
    Dim asSplitFullStack() As String
    Dim asSplitSource() As String
    Dim asDelimStack As Char() = {vbLf, vbCr}
    Dim asDelimDot As Char() = {"."c, "("c}

    sAssembly = "N/A"
    sModule = "N/A"
    sRoutine = "N/A"
    sCallStack = "N/A"

    ' Get any stack truncated at the appropriate location
    If sFullStack Is Nothing = False Then
      ' Find the call stack in the original full stack
      asSplitFullStack = sFullStack.Split(asDelimStack)
      If asSplitFullStack.Length Then
        ' Strip out blank lines
        ReDim asSplitSource(asSplitFullStack.Length - 1)
        For lFrom = 0 To asSplitFullStack.Length - 1
          If asSplitFullStack(lFrom).Trim.Length Then
            asSplitSource(lTo) = asSplitFullStack(lFrom)
            lTo += 1
          End If
        Next
        ' lTo is both the write index and the count of non-blank lines, so zero means the text
        ' held only whitespace.
        If lTo Then
          ReDim Preserve asSplitSource(lTo - 1)
          If asSplitSource.Length > 0 AndAlso asSplitSource(0).Length >= 6 AndAlso String.Compare(asSplitSource(0).Substring(0, 6), "   at ", True) = 0 Then
            ' Find the call stack, reformat it and at the same time find the source of the error
            sCallStack = ""
            lLevel = -1
            For lFrom = 0 To asSplitSource.Length - 1
              If asSplitSource(lFrom)(0) = " "c Then
                sCallStack &= asSplitSource(lFrom).Substring(1) & vbCrLf
              Else
                sCallStack &= asSplitSource(lFrom) & vbCrLf
              End If
              ' lLevel is set at most once, so later qualifying frames never replace the first
              ' one.
              If lLevel = -1 Then
                ' For the frame "   at DorbeTor.modOTError.LogError(Exception e...)",
                ' Substring(6) gives "DorbeTor.modOTError.LogError(Exception e...)", and
                ' splitting on '.' and '(' gives DorbeTor, modOTError, LogError, and so on.
                asSplitFullStack = asSplitSource(lFrom).Substring(6).Split(asDelimDot)
                ' Frames with fewer than three segments, such as the "--------------------"
                ' separators that GetInnerExceptionInfo inserts, never qualify.
                If asSplitFullStack.Length >= 3 AndAlso asSplitFullStack(0).ToLower <> "system" AndAlso _
                    asSplitFullStack(0).ToLower <> "c1" AndAlso asSplitFullStack(0).ToLower <> "microsoft" Then
                  If asSplitFullStack(1).ToLower = "modoterror" AndAlso _
                        (asSplitFullStack(2).ToLower = "logerror" OrElse asSplitFullStack(2).ToLower = "logerrorinternal" OrElse asSplitFullStack(2).ToLower = "logcompleteerror") Then
                  Else
                    lLevel = lFrom
                  End If
                End If
              End If
            Next

            ' If every frame was framework or logging code, the top frame is used as the source
            ' instead.
            If lLevel = -1 Then lLevel = 0
            asSplitSource = asSplitSource(lLevel).Substring(6).Split(asDelimDot)
            If asSplitSource.Length >= 3 Then
              sAssembly = asSplitSource(0)
              sModule = asSplitSource(1)
              sRoutine = asSplitSource(2)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Example: an entry assembly at C:\App\Dlls\x.dll gives C:\App, while one at C:\App\x.exe also
  ''' gives C:\App. The folder-name test is case-insensitive.
  ''' </summary>
  Private Function AppPath() As String
    Dim sFullPath As String

    'Extract the path back only one level for EXE files
    'Extract the path back two levels for DLL files
    If Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
      sFullPath = Reflection.Assembly.GetEntryAssembly.Location
    Else
      sFullPath = Reflection.Assembly.GetExecutingAssembly.Location
    End If

    sFullPath = IO.Path.GetDirectoryName(sFullPath)
    If IO.Path.GetFileName(sFullPath).ToLower = "plugins" Or IO.Path.GetFileName(sFullPath).ToLower = "dlls" Then
      sFullPath = IO.Path.GetDirectoryName(sFullPath)
    End If
    Return sFullPath
  End Function

  ''' <summary>
  ''' When the executable is named exactly "VB6" (case-sensitive), the product name from this
  ''' assembly's AssemblyProductAttribute is used instead.
  ''' </summary>
  Private Function GetEXEName() As String
    Dim sName As String
    sName = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
    If StrComp(sName, "VB6", CompareMethod.Binary) = 0 Then
      sName = CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyProductAttribute)), _
                    Reflection.AssemblyProductAttribute).Product
    End If
    Return sName
  End Function

  ''' <summary>
  ''' Gets or creates the entry under the writer lock, so two threads asking for a new key at once
  ''' still share one instance. Every public caller must not hold the reader lock when calling this.
  ''' </summary>
  Private Function ErrorData(ByVal sCallingAssembly As String) As CErrorData
    Dim oStackTrace As StackTrace
    Dim oErrorData As CErrorData

    oStackTrace = New StackTrace(True)

    moLogLock.AcquireWriterLock(-1)
    Try
      ' Use the calling assembly as the key
      If mcolClients.TryGetValue(sCallingAssembly, oErrorData) = False Then
        oErrorData = New CErrorData
        mcolClients.Add(sCallingAssembly, oErrorData)
      End If
    Finally
      moLogLock.ReleaseWriterLock()
    End Try

    Return oErrorData
  End Function

  ''' <summary>
  ''' Stores the log location used by every later write and reads the product name shown in log
  ''' entries and message boxes. The guard flag keeps repeated calls from hooking the handlers
  ''' twice.
  ''' </summary>
  Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
    Try
      msLogFileName = sLogFileName
      msLogPath = sPath
      msProductName = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductName

      ' Initialize global error handlers
      If mbGlobalHandlersInitialized = False Then
        ' ThreadException covers exceptions on Windows Forms UI threads; UnhandledException covers
        ' the rest of the AppDomain.
        AddHandler System.Windows.Forms.Application.ThreadException, _
          New System.Threading.ThreadExceptionEventHandler(AddressOf ThreadExceptionHandler)
        AddHandler System.AppDomain.CurrentDomain.UnhandledException, _
          New UnhandledExceptionEventHandler(AddressOf GlobalExceptionHandler)

        mbGlobalHandlersInitialized = True
      End If
      ' Make sure we use TLS 1.2
      Net.ServicePointManager.SecurityProtocol = CType(3072, Net.SecurityProtocolType)

    Catch e As Exception
      ' Logged with bTopRoutine True, so the failure is written and possibly reported but not
      ' rethrown.
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  ''' <summary>
  ''' The default bSilent for the LogError overloads that do not take one; when True, top-level
  ''' errors are logged without showing the message form.
  ''' </summary>
  Public Property SilentReport() As Boolean
    Get
      Return mbSilentReport
    End Get
    Set(ByVal value As Boolean)
      mbSilentReport = value
    End Set
  End Property

  ''' <summary>
  ''' When True for an assembly, LogError calls that are not top-level log the error but do not
  ''' rethrow it.
  ''' </summary>
  Public Property Standalone() As Boolean
    Get
      Return ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).Standalone
    End Get
    Set(ByVal value As Boolean)
      ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).Standalone = value
    End Set
  End Property

  ''' <summary>
  ''' The reader-locked ContainsKey check avoids creating an entry for an assembly that never logged
  ''' anything. The reader lock must be released before ErrorData, because ErrorData takes the
  ''' writer lock.
  ''' </summary>
  Public Function ErrorOccurred() As Boolean
    Dim bExists As Boolean

    Try
      moLogLock.AcquireReaderLock(-1)
      bExists = mcolClients.ContainsKey(System.Reflection.Assembly.GetCallingAssembly.FullName)
      moLogLock.ReleaseReaderLock()
      If bExists = False Then
        Return False
      End If
      Return ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).ErrorsOccurred
    Catch e As Exception
      ' Covers an exception thrown between acquiring and releasing the reader lock.
      If moLogLock.IsReaderLockHeld Then
        moLogLock.ReleaseReaderLock()
      End If
      LogError(e, Err.Number, Err.Description, True)
    End Try
    Return False
  End Function

  Public ReadOnly Property TaskErrorOccurred() As Boolean
    Get
      Return mbTaskErrorOccurred
    End Get
  End Property

  Public ReadOnly Property TaskException() As Exception
    Get
      Return moTaskException
    End Get
  End Property

  Public Sub ResetTaskError()
    mbTaskErrorOccurred = False
    moTaskException = Nothing
  End Sub

  ''' <summary>
  ''' Creates the assembly's entry if needed, so unlike ResetError this always leaves an entry
  ''' behind.
  ''' </summary>
  Public Sub SetErrorOccurred(ByVal bErrorsOccurred As Boolean)
    Try
      ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).ErrorsOccurred = bErrorsOccurred
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  Public Sub ResetError()
    Dim bExists As Boolean

    Try
      ' Also clears VB's Err object for the calling thread, because LogErrorInternal reads Err
      ' after internal failures.
      Err.Clear()
      moLogLock.AcquireReaderLock(-1)
      bExists = mcolClients.ContainsKey(System.Reflection.Assembly.GetCallingAssembly.FullName)
      moLogLock.ReleaseReaderLock()
      If bExists = False Then
        Exit Sub
      End If
      ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).ErrorsOccurred = False
    Catch e As Exception
      If moLogLock.IsReaderLockHeld Then
        moLogLock.ReleaseReaderLock()
      End If
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  ''' <summary>
  ''' Returns without showing anything while the application is being killed, which stops a second
  ''' error form from appearing during a restart prompt.
  ''' </summary>
  Public Sub Report(ByVal sEntry As String)
    Dim oMsgBox As New frmMsgBox

    Try
      If gbKillingApplication Then
        Exit Sub
      End If
      ' The only difference under automated testing is the third argument passed to Activate: 1
      ' instead of 15.
      If modMain.gbAutoTesting Then
        oMsgBox.Activate(msProductName, sEntry, 1)
      Else
        oMsgBox.Activate(msProductName, sEntry, 15)
      End If
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  Public Sub Log(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    Try
      ' With no arguments the text is written unformatted, so Log("{x}") works where String.Format
      ' would throw on the unmatched braces.
      If aoArg Is Nothing OrElse aoArg.Length = 0 Then
        WLog(Now.ToString & " " & sFormat)
      Else
        WLog(Now.ToString & " " & String.Format(sFormat, aoArg))
      End If
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  ''' <summary>
  ''' Each call opens the file in append mode, writes one line and closes it, all under the writer
  ''' lock, so lines from different threads never interleave.
  ''' </summary>
  Public Sub WLog(ByVal sInfo As String)
    Try
      InitLogWriter()
      moLogFile.WriteLine(sInfo)
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    Finally
      If moLogFile IsNot Nothing Then moLogFile.Close()
      If moLogLock.IsWriterLockHeld Then
        moLogLock.ReleaseWriterLock()
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Records the task error even though the exception is not filtered or parsed. bReport True adds
  ''' a timestamp through Log; False writes the raw text.
  ''' </summary>
  Public Sub LogException(ByVal e As Exception, ByVal bReport As Boolean)
    mbTaskErrorOccurred = True
    moTaskException = e
    If bReport Then
      Log(e.ToString)
    Else
      WLog(e.ToString)
    End If
  End Sub

  ''' <summary>
  ''' Logs the error unless a filter matches. When bTopRoutine is False, it sets oException.Source
  ''' to the parsed assembly and rethrows, unless the caller's entry is Standalone. The Finally
  ''' closes the log and releases the lock before any rethrow leaves the method.
  ''' </summary>
  Private Sub LogErrorInternal(ByVal oErrorData As CErrorData, ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, _
                               ByVal sStack As String, ByVal bTopRoutine As Boolean, ByVal bSilent As Boolean)
    ' Exceptions matched by the filter are not logged
    Dim sAssembly As String
    Dim sModule As String
    Dim sRoutine As String
    Dim sCallStack As String
    Dim sLogText As String
    Dim sCurrentThreadId As String
    Dim bShowReport As Boolean

    sAssembly = ""
    sModule = ""
    sRoutine = ""
    sCallStack = ""
    If FilterException(oErrorData, oException, nError) = False Then
      Try
        mbTaskErrorOccurred = True
        moTaskException = oException
        InitLogWriter()

        ' Sticky flag: an error number of 0 never sets it and never clears it. It uses the
        ' caller's number, before GetInnerExceptionInfo can replace it.
        oErrorData.ErrorsOccurred = oErrorData.ErrorsOccurred Or nError <> 0

        ' This may replace nError, the description and the stack with values from the innermost
        ' exception, so the logged number can differ from the caller's.
        GetInnerExceptionInfo(oException, nError, sErrorDescription, sStack)
        ParseStack(sStack, sAssembly, sModule, sRoutine, sCallStack)

        If System.Threading.Thread.CurrentThread Is Nothing = False Then
          sCurrentThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId.ToString
        Else
          sCurrentThreadId = "N/A"
        End If

        sLogText = String.Format("{0} Error {1}: {2}." & vbCrLf & "Occured in routine - {3} .{4}" & vbCrLf & vbCrLf & "Process Sequence (" & msProductName & "): " & vbCrLf & "-----------------" & vbCrLf & "{5}" & _
                                 vbCrLf & "CurrentThreadId: Managed={6}, Non-managed={7}" & vbCrLf, Now.ToString, nError, sErrorDescription, sModule, sRoutine, sCallStack, _
                                 sCurrentThreadId, AppDomain.GetCurrentThreadId())
        moLogFile.WriteLine(sLogText)
        ' The report is shown only after the Finally has closed the log and released the lock,
        ' because Report may block on a form.
        If bTopRoutine And bSilent = False Then
          bShowReport = True
        End If
        If bTopRoutine = False Then
          oException.Source() = sAssembly
          ' The Catch below catches this rethrow; the matching Source tells it apart from a
          ' failure inside the logging itself.
          Throw oException
        End If
      Catch ex As Exception
        If ex.Source() = oException.Source() Then
          If oErrorData.Standalone = False Then
            oException.Source() = sAssembly
            Throw oException
          End If
        Else
          ' A failure while logging is written as its own entry and swallowed, using Err for its
          ' number and description.
          moLogFile.WriteLine("{0} Error {1}: {2}." & vbCrLf & "Occured in routine - {3} .{4}" & vbCrLf & vbCrLf & "Process Sequence (" & msProductName & "): " & vbCrLf & "-----------------" & vbCrLf & "{5}",
                              Now.ToString, Err.Number, Err.Description, "modOTError", "LogError", ex.StackTrace)
        End If
      Finally
        If moLogFile IsNot Nothing Then moLogFile.Close()
        If moLogLock.IsWriterLockHeld Then
          moLogLock.ReleaseWriterLock()
        End If
      End Try
      If bShowReport Then
        Report(sErrorDescription)
      End If
    End If
  End Sub

  Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal bTopRoutine As Boolean)
    ' GetCallingAssembly is evaluated here, in the public overload, so the key is the caller's
    ' assembly rather than this module's. This overload and the second one use the exception's own
    ' StackTrace.
    LogErrorInternal(ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName), oException, nError, sErrorDescription, oException.StackTrace, bTopRoutine, mbSilentReport)
  End Sub

  Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal bTopRoutine As Boolean, ByVal bSilent As Boolean)
    LogErrorInternal(ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName), oException, nError, sErrorDescription, oException.StackTrace, bTopRoutine, bSilent)
  End Sub

  ''' <summary>
  ''' The explicit sStack survives only when nError is nonzero and the exception has no inner
  ''' exception; otherwise GetInnerExceptionInfo rebuilds it from the exception chain.
  ''' </summary>
  Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal sStack As String, Optional ByVal bTopRoutine As Boolean = False)
    LogErrorInternal(ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName), oException, nError, sErrorDescription, sStack, bTopRoutine, mbSilentReport)
  End Sub

  Public Sub LogError(ByVal oException As Exception, ByVal nError As Integer, ByVal sErrorDescription As String, ByVal sStack As String, ByVal bTopRoutine As Boolean, ByVal bSilent As Boolean)
    LogErrorInternal(ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName), oException, nError, sErrorDescription, sStack, bTopRoutine, bSilent)
  End Sub

  Public Sub LogHeader(ByVal sHeader As String)
    Dim oFileVersion As FileVersionInfo

    oFileVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
    ' The version string is built from the file's major and minor parts and the product build
    ' part, e.g. "3.2 (145)".
    LogHeader(sHeader, msProductName, msProductName, Environment.OSVersion.ToString, _
              String.Format("{0}.{1} ({2})", oFileVersion.FileMajorPart, oFileVersion.FileMinorPart, oFileVersion.ProductBuildPart))
  End Sub

  Public Sub LogHeader(ByVal sHeader As String, ByVal sProduct As String, ByVal sComponent As String, ByVal sSystem As String, ByVal sVersion As String)
    Try
      Dim logFile As New IO.FileInfo(msLogPath & "\" & msLogFileName)
      ' Deletes any existing log so the header starts a fresh file. The deletion happens before
      ' the writer lock is taken.
      If logFile.Exists Then logFile.Delete()

      InitLogWriter()
      sHeader = String.Format(sProduct & " Log File" & vbCrLf & _
                              CStr(IIf((Len(sHeader) > 0), sHeader & vbCrLf, "")) & _
                              "Date/Time:" & vbTab & vbTab & "{0}" & vbCrLf & _
                              "Component:" & vbTab & vbTab & "{1}" & vbCrLf & _
                              "System:" & vbTab & vbTab & vbTab & "{2}" & vbCrLf & _
                              "Version:" & vbTab & vbTab & "{3}" & vbCrLf & _
                              "--------------------------------------------------------" & vbCrLf, Now, sComponent, sSystem, sVersion)

      moLogFile.WriteLine(sHeader)
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    Finally
      If moLogFile IsNot Nothing Then moLogFile.Close()
      If moLogLock.IsWriterLockHeld Then
        moLogLock.ReleaseWriterLock()
      End If
    End Try
  End Sub

  Public Sub CriticalError(ByVal sMessage As String)
    Try
      Report(sMessage)
    Catch e As Exception
      LogError(e, Err.Number, Err.Description, True)
    End Try
  End Sub

  Public Sub AddFilterException(ByVal sExceptionTypeName As String)
    ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).AddFilterException(sExceptionTypeName, 0)
  End Sub

  Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
    ErrorData(System.Reflection.Assembly.GetCallingAssembly.FullName).AddFilterException(sExceptionTypeName, nErrorNr)
  End Sub

  Public Sub EnterSub(ByVal sModule As String, ByVal sSub As String)
    If goTraceSwitch.TraceVerbose Then

    End If
  End Sub

  Public Sub ExitSub(ByVal sModule As String, ByVal sSub As String)
    If goTraceSwitch.TraceVerbose Then

    End If
  End Sub

  Public Sub TraceWarning(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    If goTraceSwitch.TraceWarning Or goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then

    End If
  End Sub

  Public Sub TraceError(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

  End Sub

  Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    If goTraceSwitch.TraceInfo Or goTraceSwitch.TraceVerbose Then

    End If
  End Sub

  Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
    If goTraceSwitch.TraceVerbose Then

    End If
  End Sub

  ''' <summary>
  ''' Does nothing when ex is Nothing, or when ex has no inner exception and the caller already
  ''' supplied a nonzero number. Otherwise the stack runs from innermost to outermost exception,
  ''' joined by dashed separators. For A wrapping B, that gives B's stack, a separator, then A's
  ''' stack.
  ''' </summary>
  Public Sub GetInnerExceptionInfo(ByVal ex As Exception, ByRef nErrNumber As Integer, ByRef sErrDesc As String, ByRef sStack As String)
    Dim exDig As Exception = ex
    Dim exCast As CExceptionBase = Nothing

    If ex Is Nothing = False AndAlso Not (ex.InnerException Is Nothing And nErrNumber <> 0) Then
      sStack = exDig.StackTrace
      Do
        ' The last CExceptionBase found while walking inward is kept, which is the deepest one in
        ' the chain.
        If TypeOf exDig Is CExceptionBase Then
          exCast = CType(exDig, CExceptionBase)
        End If
        If exDig.InnerException Is Nothing Then Exit Do

        exDig = exDig.InnerException
        sStack = exDig.StackTrace & vbCrLf & "--------------------" & vbCrLf & sStack
      Loop

      ' The typed error code is used only when that CExceptionBase has the same message as the
      ' innermost exception, for example when it is the innermost itself.
      If exCast IsNot Nothing AndAlso exCast.Message = exDig.Message Then
        nErrNumber = exCast.ErrorCode
        sErrDesc = exCast.Message
      Else
        Try
          ' Throwing and catching the innermost exception makes VB's Err object derive its Number
          ' and Description from it.
          Throw exDig
        Catch ex2 As Exception
          nErrNumber = Err.Number
          sErrDesc = Err.Description
        End Try
      End If
    End If
  End Sub

  Public Function FilterNativeException(ByVal nExceptionPointers As IntPtr, ByRef sNativeExceptionInfo As String) As Boolean
    Dim sDesc As String = ""
    Dim sStack As String = ""

    ' Either part falls back to a fixed text when the native call fails. The function always
    ' returns True.
    ' The native helper (Dlls\VTExceptionHandler120) is the host's and not part of the suite; where it
    ' cannot be loaded, both parts take the fixed texts.
    Try
      If NSExceptionDescription(nExceptionPointers.ToInt32, sDesc) = False Then sDesc = "Description N/A"
      If NSCallStack(nExceptionPointers.ToInt32, sStack) = False Then sStack = "Call Stack N/A"
    Catch ex As DllNotFoundException
      sDesc = "Description N/A"
      sStack = "Call Stack N/A"
    End Try
    sNativeExceptionInfo = sDesc & vbCrLf & sStack
    Return True
  End Function

  ''' <summary>
  ''' Calls the non-public InternalPreserveStackTrace of System.Exception by reflection; if the
  ''' runtime lacks that method, GetMethod returns Nothing and Invoke throws a
  ''' NullReferenceException.
  ''' </summary>
  Private Sub PreserveStackTrace(ByVal ex As Exception)
    Dim t As Type

    t = GetType(Exception)
    Dim mgr As Reflection.MethodInfo = t.GetMethod("InternalPreserveStackTrace", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
    mgr.Invoke(ex, Nothing)
  End Sub

  Public Sub CloseAllErrorForms()
    Dim fm As Form
    Dim colForms As New List(Of Form)
    ' The open forms are copied first, because closing a form changes Application.OpenForms while
    ' it is being enumerated.
    For Each fm In Application.OpenForms
      colForms.Add(fm)
    Next
    For Each fm In colForms
      If TypeOf fm Is frmMsgBox Then
        Log("CloseAllErrorForms: Form closed.")
        fm.Close()
      End If
    Next
  End Sub

  ''----------------------------------------------------------------------------------------------------
  Private Sub ThreadExceptionHandler(ByVal sender As Object, _
    ByVal e As System.Threading.ThreadExceptionEventArgs)
    Dim s As String

    ' Written once as plain text through Log and again as a full error entry, so an unhandled
    ' UI-thread exception appears twice in the log.
    s = "Unhandled Thread Exception:" & _
        vbLf & vbLf & Convert.ToString(e.Exception.Message) & _
        vbLf & vbLf & e.Exception.GetType.ToString & _
        vbLf & vbLf & "Stack Trace:" & vbLf & _
        Convert.ToString(e.Exception.StackTrace)
    Log("GlobalThreadException: " & s)
    ' -99998 marks UI-thread exceptions and -99999 marks AppDomain-level ones. Both are logged as
    ' top-level, so a report form may appear unless reporting is silenced.
    LogError(e.Exception, -99998, e.Exception.Message, True)

    ' Once a restart or exit is under way, further errors are only logged, which stops repeated
    ' restart prompts.
    If gbExitingApplication OrElse gbKillingApplication Then
      Log("GlobalExceptionHandler: error ignored, application killed or existing.")
      Exit Sub
    End If
    RestartApp()
  End Sub

  Private Sub GlobalExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
    Dim s As String
    s = String.Format("sender: {0}, exception: {1}", If(sender IsNot Nothing, sender.ToString(), "NULL"), e.ExceptionObject.ToString())
    Log("GlobalExceptionHandler: " & s)
    ' ExceptionObject need not be an Exception, so its text is wrapped in a new
    ' ApplicationException, which has no stack trace of its own.
    LogError(New ApplicationException("Unhandled Exception: " & s), -99999, _
        s, True)

    If gbExitingApplication OrElse gbKillingApplication Then
      Log("GlobalExceptionHandler: error ignored, application killed or existing.")
      Exit Sub
    End If

    RestartApp()

  End Sub
  ''' <summary>
  ''' gbKillingApplication is set before the prompt so that Report and both global handlers stay
  ''' quiet while it is open. It returns True only when the user accepts and the restart helper has
  ''' been started.
  ''' </summary>
  Public Function RestartApp() As Boolean

    'Makes sure we dont popup more then once error form
    gbKillingApplication = True

    If MessageBox.Show("VisualTrader has encountered an error. Would you like to restart VisualTrader?", _
                       "Restart VisualTrader", MessageBoxButtons.YesNo, _
                       MessageBoxIcon.Error) = DialogResult.Yes Then

      ' Starts the restart helper from the application folder, passing the quoted full path of
      ' this executable as /AppExe, and then exits the application.
      Shell(AppPath() & "\NSAppRestart.exe /AppExe:""" & AppPath() & "\" & GetEXEName() & ".EXE""", AppWinStyle.NormalFocus)

      gbExitingApplication = True
      Application.Exit()
      Return True
    Else
      ' Clearing the flag lets Report and the handlers react to later errors again.
      gbKillingApplication = False
      Return False
    End If

  End Function
End Module
