' Each public wrapper here runs its call inside the same filter-and-LogError pattern. When
' FilterNativeException accepts an exception, sNativeInfo is appended to the logged stack and the
' caller sees no exception. TestErrorHandling raises a deliberate error to drive that pattern.
' IsParameterInitialized is a plain check without it.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Public entry points that forward error setup to EldeLin.modOTError. Each one logs its own
''' failures.
''' </summary>
Public Module modVBA

    ''' <summary>
    ''' Replaces both arrays with copies, each sized to its input first. For example, two IDE refs
    ''' give ReDim(1), which means slots 0 and 1. An empty input gives an empty array. Later changes
    ''' to the caller's arrays don't reach these copies. A Nothing second argument fails only after
    ''' the first array has been replaced.
    ''' </summary>
    Public Sub InitializeReferences(ByVal asIDERefs() As String, ByVal asLangParserRefs() As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ReDim msLanguageDll(asIDERefs.Length - 1)
            asIDERefs.CopyTo(msLanguageDll, 0)

            ReDim masLanguageDll(asLangParserRefs.Length - 1)
            asLangParserRefs.CopyTo(masLanguageDll, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the forwarded call throws and is logged, because the function value is
    ''' never set on that path.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ErrorOccurred = EldeLin.modOTError.ErrorOccurred()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub ResetError()
        Dim sNativeInfo As String = String.Empty
        Try
            Call EldeLin.modOTError.ResetError()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Raises number -1 when the error is marked solved and -2 otherwise, so the catch and
            ' LogError path runs with either number.
            Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.AddFilterException(sExceptionTypeName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Same as the one-argument overload, except that the error number is passed along with the
    ''' type name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            EldeLin.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when all three hold: nParamID is below NumParameters, sName is non-empty, and the
    ''' name stored at that index equals sName. AndAlso stops at the first failure, so with
    ''' NumParameters 3 and nParamID 3, ParameterName is never read. There is no catch here, so a
    ''' Nothing oPlottablebase throws to the caller.
    ''' </summary>
    Friend Function IsParameterInitialized(ByVal nParamID As Integer, ByVal sName As String, ByVal oPlottablebase As EldeLin.CPlottableBase) As Boolean
        If nParamID < oPlottablebase.NumParameters AndAlso _
           Not sName Is Nothing AndAlso _
           sName.Length > 0 AndAlso _
           oPlottablebase.ParameterName(nParamID) = sName Then
            IsParameterInitialized = True
        Else
            IsParameterInitialized = False
        End If
    End Function
End Module
