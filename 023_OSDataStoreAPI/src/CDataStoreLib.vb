' Provides a COM-creatable class that starts and stops the shared goDataStore instance and passes
' error-state calls on to modOTError. Initialize creates and initializes goDataStore, and
' Terminate disposes and clears it, so Terminate relies on Initialize having run first. Every
' public member wraps its work in a Try whose Catch is gated by FilterNativeException, which
' receives the exception pointers and a local string. When that filter lets the exception into the
' Catch, LogError records the managed stack trace together with that string instead of passing the
' exception to the caller.
Imports EldeLin
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices

''' <summary>
''' The two GUIDs are the COM class ID and interface ID, and changing them breaks COM clients
''' already registered against this class.
''' </summary>
<ComClass("0225BCCC-3BB8-4CA3-86BB-1F6B24B2D7FE", "21A02470-E455-4708-A88E-21FF0C0257DA")>
Public Class CDataStoreLib

    ''' <summary>
    ''' COM activation needs a public parameterless constructor, so all real setup waits for
    ''' Initialize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Initialize()
        Const sFUNCTION_NAME As String = "CDataStoreLib.Initialize"
        Dim sNativeException As String = String.Empty

        Try
            ' This assignment overwrites any earlier goDataStore, so pair each Initialize with a
            ' Terminate.
            goDataStore = New CDataStoreAPI
            goDataStore.Initialize()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            ' Err.Number and Err.Description are usable here because Visual Basic fills the Err
            ' object from the caught exception, and the native details follow a blank line under
            ' their own heading.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    Public Sub Terminate()
        Const sFUNCTION_NAME As String = "CDataStoreLib.Terminate"
        Dim sNativeException As String = String.Empty

        Try
            goDataStore.Dispose()
            ' Clearing the shared reference after Dispose keeps later code from reaching a
            ' disposed object through goDataStore.
            goDataStore = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Const sFUNCTION_NAME As String = "CDataStoreLib.InitError"
        Dim sNativeException As String = String.Empty

        Try
            ' Failures while setting up the log location are logged by the wrapper below rather
            ' than raised to the COM caller.
            modOTError.InitError(sPath, sLogFileName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    Public Function ErrorOccurred() As Boolean
        Const sFUNCTION_NAME As String = "CDataStoreLib.ErrorOccurred"
        Dim sNativeException As String = String.Empty

        Try
            ' If an exception is caught, control falls through to End Function and the caller gets
            ' False, the Boolean default.
            Return modOTError.ErrorOccurred()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Function

    Public Sub ResetError()
        Const sFUNCTION_NAME As String = "CDataStoreLib.ResetError"
        Dim sNativeException As String = String.Empty

        Try
            modOTError.ResetError()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Const sFUNCTION_NAME As String = "CDataStoreLib.TestErrorHandling"
        Dim sNativeException As String = String.Empty

        ' IIf returns Object, hence CInt. Passing True raises error number -1 and passing False
        ' raises -2, with sFUNCTION_NAME as the source, so the Catch below runs the same logging
        ' path as a real failure.
        Try
            'simulates an error for testing purpose
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), sFUNCTION_NAME, "Testing error handling")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    Public Overloads Sub AddFilterException(ByVal sExceptionTypeName As String)
        Const sFUNCTION_NAME As String = "CDataStoreLib.AddFilterException"
        Dim sNativeException As String = String.Empty

        Try
            modOTError.AddFilterException(sExceptionTypeName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

    ''' <summary>
    ''' This overload behaves like the one-argument overload but also passes nErrorNr on to
    ''' modOTError.
    ''' </summary>
    Public Overloads Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Const sFUNCTION_NAME As String = "CDataStoreLib.AddFilterException"
        Dim sNativeException As String = String.Empty

        Try
            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeException, False)

        End Try
    End Sub

End Class
