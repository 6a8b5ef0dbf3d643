' Keeps a snapshot of stop definitions in parallel arrays indexed by stop number. Each stop's
' parameter values are copied into a Single array and held in an ArrayList at the same index.
' AddStop grows every array by one slot, fills that slot from the given stop, and only then
' increments the count, so all arrays stay as long as NumStops. The read-only indexed properties
' return the stored values by stop index, and AddStopVB forwards to AddStop. Each member wraps its
' body in a catch that logs the exception, with native details, only when FilterNativeException
' accepts it.
Imports EldeLin

<ComClass("D0C96D77-992E-4DCE-B851-E3666152AE7C", "1B96E144-8719-4694-A11B-02AB8F0B33C2")> _
Public Class CStopInfo
    Inherits CStopInfoBase

    ''' <summary>
    ''' Number of stops stored, which is also the index the next AddStop writes to.
    ''' </summary>
    Private mnNumStops As Integer
    ''' <summary>
    ''' These five arrays are parallel: element i of each belongs to stop i, and their upper bound
    ''' is mnNumStops - 1.
    ''' </summary>
    Private masStopNames() As String
    Private manStopUnits() As enuPriceUnit
    Private manEntryCalcOptions() As EldeLin.INSStops.enuEntryCalcOptions
    Private mabStopClose() As Boolean
    Private manStopNumParams() As Integer
    ''' <summary>
    ''' One entry per stop, in the same order as the arrays: a Single() copy of its parameters, or
    ''' Nothing when the stop has none.
    ''' </summary>
    Private mcolStopParams As New ArrayList

    Public Overrides Sub Dispose()
        Dim e As String = String.Empty

        Try
            ' Only references are dropped; mnNumStops keeps its value.
            masStopNames = Nothing
            manStopUnits = Nothing
            manEntryCalcOptions = Nothing
            mabStopClose = Nothing
            manStopNumParams = Nothing
            mcolStopParams = Nothing
            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    Public Overrides Sub AddStop(ByVal oStop As CStopBase)
        Dim e As String = String.Empty

        Try
            Dim nParams() As Single = Nothing
            Dim nParam As Integer

            ' ReDim Preserve to upper bound mnNumStops adds exactly one slot. For example, with 2
            ' stops stored the arrays grow to indices 0..2 and the new stop is written at index 2.
            ReDim Preserve masStopNames(mnNumStops)
            ReDim Preserve manStopUnits(mnNumStops)
            ReDim Preserve manEntryCalcOptions(mnNumStops)
            ReDim Preserve mabStopClose(mnNumStops)
            ReDim Preserve manStopNumParams(mnNumStops)

            masStopNames(mnNumStops) = oStop.Name
            manStopUnits(mnNumStops) = oStop.Unit
            manEntryCalcOptions(mnNumStops) = oStop.EntryCalcOption
            mabStopClose(mnNumStops) = oStop.UseClosePrice
            manStopNumParams(mnNumStops) = oStop.NumParameters

            ' With zero parameters nParams stays Nothing, yet it is still added below so that list
            ' indices keep matching the array indices.
            If oStop.NumParameters > 0 Then
                ReDim nParams(oStop.NumParameters - 1)
                For nParam = 0 To oStop.NumParameters - 1
                    ' Values are copied at add time, so later changes to oStop are not seen here.
                    nParams(nParam) = oStop.ParameterValue(nParam)
                Next nParam
            End If

            mcolStopParams.Add(nParams)
            ' The count is raised last, so if an earlier step throws, mnNumStops is unchanged and
            ' the next AddStop writes into the same slot.
            mnNumStops += 1
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    ''' <summary>
    ''' The object passed must convert to CStopBase for the call to AddStop to succeed.
    ''' </summary>
    Public Sub AddStopVB(ByVal oStop As INSPlottable)
        Dim e As String = String.Empty

        Try
            AddStop(oStop)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property NumStops() As Integer
        Get
            Dim e As String = String.Empty

            Try
                NumStops = mnNumStops
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' As the Default property, instance(n) returns this name. As with the other getters, if a
    ''' caught exception is logged, the property returns its type's default value.
    ''' </summary>
    Default Public Overrides ReadOnly Property Name(ByVal nStop As Integer) As String
        Get
            Dim e As String = String.Empty

            Try
                Name = masStopNames(nStop)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
        Get
            Dim e As String = String.Empty

            Try
                Unit = manStopUnits(nStop)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
        Get
            Dim e As String = String.Empty

            Try
                UsesClose = mabStopClose(nStop)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
        Get
            Dim e As String = String.Empty

            Try
                EntryCalcOption = manEntryCalcOptions(nStop)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
        Get
            Dim e As String = String.Empty

            Try
                NumParams = manStopNumParams(nStop)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property


    Public Overrides ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
        Get
            Dim e As String = String.Empty

            Try
                ' The list entry is cast back to Single() before indexing. For a stop with no
                ' parameters the entry is Nothing, so any nParam throws and the exception goes to
                ' the filtered catch below.
                ParamValue = CType(mcolStopParams(nStop), Single())(nParam)
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), e)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try
        End Get
    End Property

End Class
