' Collects VB source snippets with their ProgIds and modification times, then compiles them
' together into one wrapper DLL. Callers add code with AddToModule and then call Compile. Compile
' skips the build when CIDE.IsOutdatedDLL reports the existing DLL is not outdated. Otherwise it
' wraps the text in a module, compiles it under UserAppPath and records stats through
' CIDE.SetCompiledStats. SDKCompiled and OutPutDllPath expose the result, and goIDE must be set
' because both success paths refresh its editor collection.
Imports EldeLin
Imports OSUtility
Imports OSEditor
Imports System.Runtime.InteropServices

Public Module modSDKWrapper

    Public Const SDK_NAMESPACE As String = "SDKWrapper"
    Private Const MODULENAME As String = "_modSDKWrapperDll"
    Private Const EDITOR As String = "OSEditor"
    Friend Const SDKCATEGORY As String = "SDK"


    ''' <summary>
    ''' Accumulated state shared by AddToModule and Compile. msCode is cleared after a compile
    ''' attempt, while msProgIds and mdLastModified are never reset here.
    ''' </summary>
    Private msCode As String = String.Empty
    Private msProgIds As String = String.Empty
    ''' <summary>
    ''' Starts at Date.MinValue, so the first later date added becomes the newest. Its Ticks go to
    ''' both the outdated check and the stats record.
    ''' </summary>
    Private mdLastModified As Date
    Private msOutPutDll As String
    Private mbCompiled As Boolean

    ''' <summary>
    ''' If reading fails and the filter accepts the exception, the error is logged and False is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property SDKCompiled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SDKCompiled = mbCompiled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Nothing until Compile sets the full path. It is reset to Nothing when a failed build leaves
    ''' no file.
    ''' </summary>
    Public ReadOnly Property OutPutDllPath() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OutPutDllPath = msOutPutDll
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Adding ("A", "P1", d1) and then ("B", "P2", d2) gives msProgIds "P1;P2;", puts A and B on
    ''' their own lines in msCode, and keeps the later of d1 and d2. A duplicate ProgId is appended
    ''' again, not merged.
    ''' </summary>
    Public Sub AddToModule(ByVal sCode As String, ByVal sProgId As String, ByVal dLastModified As Date)
        Dim sNativeInfo As String = String.Empty
        Try
            msCode = msCode & vbNewLine & sCode & vbNewLine
            msProgIds = msProgIds & sProgId & ";"

            If dLastModified > mdLastModified Then mdLastModified = dLastModified

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub Compile()
        Dim sNativeInfo As String = String.Empty
        Try
            'ONLY CALL IF IDE IS IN CHART MODE 

            Dim sOut As String
            Dim sErr As String
            Dim oCompiler As CVBCompiler
            Dim asProgIds(0) As String
            ' With nothing added there is nothing to build, so SDKCompiled and the output path
            ' keep their previous values.
            If msProgIds Is Nothing OrElse msProgIds.Length = 0 Then Exit Sub

            ' The editor collection is given this relative form, while the compiler gets it joined
            ' to UserAppPath.
            Dim sDLLPathFromAppPath As String = "\VBA\Temp\tmpVBA_SDKWrapper.dll"

            ' All ProgIds travel as one semicolon-joined string in a one-element array, for
            ' example {"P1;P2;"}.
            asProgIds(0) = msProgIds

            Dim lLastModifiedLow As Long, lLastModifiedHigh As Integer, sLastModifiedText As String

            ' The three last-modified variables handed to the check are the ones passed on to
            ' SetCompiledStats after a successful build.
            If Not CIDE.IsOutdatedDLL(enuVBACompileProject.enuCompileInvalid, SDK_NAMESPACE, False, False, asProgIds, mdLastModified.Ticks, Nothing, msOutPutDll, lLastModifiedLow, lLastModifiedHigh, sLastModifiedText) Then
                mbCompiled = True
                goIDE.UpdateEditorCollection(sDLLPathFromAppPath)
                Exit Sub
            Else
                msOutPutDll = UserAppPath & sDLLPathFromAppPath
            End If

            oCompiler = New CVBCompiler(SDK_NAMESPACE, enuVBACompileProject.enuCompileInvalid)

            ' Wraps all collected code in a single module named by MODULENAME.
            msCode = MakeModule()

            ' Only one source string is passed. The reference and import lists match msReferences
            ' plus OSEditor.dll and msImports, and AppPath\Dlls is the one folder given.
            If Not oCompiler.Compile(False, _
                                     New String() {msCode},
                                     True, _
                                     False, _
                                     "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.Xml.dll,EldeLin.dll,OSLanguage.dll,OSEditor.dll", _
                                     "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,EldeLin,OSLanguage,OSLanguage.Signal", _
                                     New String() {OSUtility.modAppUtils.AppPath & "\Dlls"}, msOutPutDll, sOut, sErr, Nothing) Then

                ' If a DLL from an earlier build still exists, the flag and path stay as they
                ' were; only when no file exists are they cleared.
                If Not IO.File.Exists(msOutPutDll) Then
                    mbCompiled = False
                    msOutPutDll = Nothing
                End If
            Else
                ' Success marks the wrapper compiled, refreshes the editor with the new DLL and
                ' records its stats with the current time.
                mbCompiled = True
                goIDE.UpdateEditorCollection(sDLLPathFromAppPath)

                CIDE.SetCompiledStats(SDK_NAMESPACE, msOutPutDll, String.Empty, Now, mdLastModified.Ticks, lLastModifiedLow, lLastModifiedHigh, sLastModifiedText)

            End If

            ' The wrapped source is dropped whether or not the build succeeded, so the next
            ' AddToModule starts a fresh body; the ProgIds and date are kept.
            msCode = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' If msCode holds vbNewLine &amp; "Sub X()…", the result is "Public Module _modSDKWrapperDll",
    ''' then the snippets, then "End Module". Each snippet must therefore be valid as module
    ''' members.
    ''' </summary>
    Private Function MakeModule() As String
        MakeModule = "Public Module " & MODULENAME & vbNewLine & _
                     msCode & _
                     "End Module" & vbNewLine
    End Function


End Module
