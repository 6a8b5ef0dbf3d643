' Exposes modOTError's error-tracking routines to COM clients through a class that keeps no state
' of its own, and publishes a few process-wide references. InitError sets up logging and stores
' the mouse and process-status objects in the globals goMouse and goProcess. InitSDK stores the
' two plottable delegates in globals for code that reads them. Every method uses the same guard.
' The exception filter asks modOTError.FilterNativeException whether to handle a fault, and only
' then logs it with its managed stack and the text in sNativeInfo. Any other exception reaches the
' caller.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<ComClass("BBF4362A-4C53-45D5-9BBD-4B562C4A962C", "5738D4C9-4711-408C-A4BD-CBC2399C960F")>
Public Class CBaseLib

    ''' <summary>
    ''' modOTError.InitError runs first, so if it throws and the filter catches the exception,
    ''' goMouse and goProcess keep their earlier values.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal oMouse As INSMouse, ByVal oProcess As IOTProcessStatus)

        Dim sNativeInfo As String = String.Empty

        Try
            Call modOTError.InitError(sPath, sLogFileName)

            goMouse = oMouse
            goProcess = oProcess

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The filter runs before the stack unwinds, which is why Marshal.GetExceptionPointers
            ' can still be read there; whatever sNativeInfo holds afterwards is appended below the
            ' managed stack trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the module's error flag; if a filtered exception is logged instead, the unassigned
    ''' function result makes this return False.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            ErrorOccurred = modOTError.ErrorOccurred()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub ResetError()

        Dim sNativeInfo As String = String.Empty

        Try
            Call modOTError.ResetError()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' sError is written only when a task error is pending and otherwise keeps the caller's value;
    ''' the message comes from modOTError.TaskException, read right after the flag.
    ''' </summary>
    Public Function TaskErrorOccurred(ByRef sError As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            If (modOTError.TaskErrorOccurred) Then
                sError = modOTError.TaskException.Message
                TaskErrorOccurred = True
            Else
                TaskErrorOccurred = False
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub ResetTaskError()

        Dim sNativeInfo As String = String.Empty

        Try
            Call modOTError.ResetTaskError()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' NoInlining and NoOptimization keep this method as its own stack frame, so the stack trace of
    ''' the raised error names it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Raises error number -1 when bErrorHasBeenSolved is True and -2 otherwise; IIf
            ' evaluates both arms and returns Object, hence the CInt.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CSystemsLib.TestErrorHandling", "Testing error handling")

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Hands the exception type name to modOTError's filter list unchanged.
            modOTError.AddFilterException(sExceptionTypeName)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Same as the overload above, but also passes nErrorNr along with the type name.
            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the delegates in globals with no checks, so Nothing is kept as given.
    ''' </summary>
    Public Sub InitSDK(ByVal delCreatePlottable As DelegateCreatePlottable, ByVal delLoadPlottableStrategyBlock As DelegateLoadPlottableStrategyBlock)

        Dim sNativeInfo As String = String.Empty

        Try
            gdelCreatePlottable = delCreatePlottable
            gdelLoadPlottableStrategyBlock = delLoadPlottableStrategyBlock

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
