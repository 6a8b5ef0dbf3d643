' Exposes the shared error-handling module to COM clients through a registered class. A host
' outside .NET can use it to set up logging, query and clear the error state, register filtered
' exception types and exercise the logging path. Every public member forwards to modOTError inside
' the same filtered catch. When the filter accepts a failure, it is logged through LogError
' instead of reaching the COM caller.
Imports EldeLin
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices
''' <summary>
''' COM clients bind to these class and interface identifiers, so changing them breaks existing
''' registrations.
''' </summary>
<ComClass("9F00CA5F-BC82-4ECA-B6EC-11E9672BF45C", "0902A6F8-452B-4F36-BD6E-7CE6CA8DDA84")> _
Public Class CNSIndicatorMain

    ''' <summary>
    ''' COM creation of the class needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the log folder and log file name on to modOTError.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.InitError"

        Dim sNativeStackTrace As String = String.Empty

        Try

            Call modOTError.InitError(sPath, sLogFileName)

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the module's error flag; if reading it throws and the exception is logged, the
    ''' result stays False.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.ErrorOccurred"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ErrorOccurred = modOTError.ErrorOccurred

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

            Exit Try

        End Try

    End Function

    ''' <summary>
    ''' Clears the module's error state.
    ''' </summary>
    Public Sub ResetError()

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.ResetError"

        Dim sNativeStackTrace As String = String.Empty

        Try

            Call modOTError.ResetError()

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub
    ''' <summary>
    ''' Raises error -1 when bErrorHasBeenSolved is True and -2 otherwise, tagged with the procedure
    ''' name, so the catch below runs the full filter-and-log path.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.TestErrorHandling"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' IIf returns Object, which is why CInt wraps it.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), sPROCEDURE_NAME, "Testing error handling")

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Registers an exception type name with modOTError. The overload below also passes an error
    ''' number along with the name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.AddFilterException"

        Dim sNativeStackTrace As String = String.Empty

        Try

            Call modOTError.AddFilterException(sExceptionTypeName)

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as the single-argument overload, but forwards nErrorNr together with the type name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)

        Const sPROCEDURE_NAME As String = "CNSIndicatorMain.AddFilterException"

        Dim sNativeStackTrace As String = String.Empty

        Try

            Call modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub
End Class
