' Keeps per-period voting state (tracks, filters, a voted filter, orders, signal sources and AI
' probe data) in the mcolSignals dictionary, keyed by the string CPeriod builds from a periodicity
' and compression pair. Every public method first builds that key and fetches the period's
' TypeSignals entry. In this file, only AddSystem, AddSystemRange, SetVotedFilter and AddFilter
' create a missing entry, so for a new period one of them must be called before the setters and
' getters here do anything. Readers return 0 or leave outputs empty when the period is unknown.
' Exceptions accepted by the native filter are logged and swallowed, so an Integer function then
' returns its default of 0.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSStops
Imports OSUtility
Imports OSIndicators.modIndicators

Partial Public Class CVotingSignals
    Inherits EldeLin.CVotingSignalsBase
    Implements System.IComparable

#Region "Exposing voting lines"

    '******* setting SignalsSource might recaclulate the output signals
    Public Overrides Sub SetVoteLineSource(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nNumSignalsSource As Integer, ByRef asSource() As String)
        Const cFunctionName As String = "SetVoteLineSource"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            ' An unknown period returns without creating an entry, so sources set before any
            ' track, filter or voted filter exists for that period are dropped.
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            osSignals.SetSignalsSource(asSource, nNumSignalsSource)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' sees the failing exception there; sError, handed to the filter, is appended under
            ' the native-info header and the exception is not rethrown.
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the probe array and its count to TypeSignals.SetAIInfo; unlike SetSignalAIInfo, it
    ''' does not assign the entry fields directly.
    ''' </summary>
    Public Sub SetVoteLineAIInfo(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nNumAIInfo As Integer, ByVal aoAIInfo() As OSUtility.CAIProbe)
        Const cFunctionName As String = "SetVoteLineAIInfo"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            osSignals.SetAIInfo(aoAIInfo, nNumAIInfo)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    'Synch voter 
    Public Sub RemoveOrder(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal oOrder As EldeLin.COrderStrategy)
        Const cFunctionName As String = "RemoveOrder"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            ' Removal is delegated to the period's TypeSignals; nothing happens when the period
            ' has no entry.
            osSignals.RemoveOrder(oOrder)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    Public Sub CleanupSignals(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Const cFunctionName As String = "CleanupSignals"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            ' Cleanup is left to TypeSignals.CleanupSignals; tracks, filters and orders of other
            ' periods are untouched.
            osSignals.CleanupSignals()
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Registers one system's signal track for a period, creating the period entry on first use and
    ''' replacing the data of a system already present.
    ''' </summary>
    Public Overrides Sub AddSystem(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, _
        ByVal nNumSignals As Integer, ByRef anSig() As Integer, ByRef anRec() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)
        Const cFunctionName As String = "AddSystem"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osSignals As CVotingSignals.TypeSignals
            Dim osTrack As CVotingSignals.TypeTrack
            Dim lIndex As Integer

            Dim osKey As String = osPeriod.Key()
            ' Get-or-create: the first AddSystem for a period makes an empty TypeSignals and
            ' stores it under the key, so later lookups by the other methods succeed.
            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)
            Else
                osSignals = New CVotingSignals.TypeSignals(nPeriodicity, nCompression)
                mcolSignals.Add(osKey, osSignals)
            End If

            ' A negative index means no track with this system name exists for the period yet.
            lIndex = osSignals.FindTrack(sSystem, nPeriodicity, nCompression)

            'new system
            If lIndex < 0 Then
                ' Growth by one keeps the count and array in step, e.g. nNumTracks 2 becomes 3,
                ' ReDim Preserve raises the upper bound to 2, and the new track goes in slot 2.
                osSignals.nNumTracks += 1S
                ReDim Preserve osSignals.atTracks(osSignals.nNumTracks - 1S)

                osTrack = New CVotingSignals.TypeTrack(sSystem, bPassed, bForced, osPeriod.Periodicity, osPeriod.Compression, nNumSignals, anSig, anRec, atPatternInfo, nColor)
                osSignals.atTracks(osSignals.nNumTracks - 1S) = osTrack
            Else
                ' An existing track is updated in place, so its position in atTracks, which
                ' UpdateTrackIndex may have set, is kept.
                osSignals.atTracks(lIndex).Update(bPassed, bForced, nNumSignals, anSig, anRec, atPatternInfo, nColor)
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same get-or-create and append-or-update flow as AddSystem, but the track is given a start
    ''' record and record count instead of a record array.
    ''' </summary>
    Public Overrides Sub AddSystemRange(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nColor As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
        ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo)
        Const cFunctionName As String = "AddSystemRange"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)

            Dim osSignals As CVotingSignals.TypeSignals
            Dim osTrack As CVotingSignals.TypeTrack

            Dim osKey As String = osPeriod.Key()
            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)
            Else
                osSignals = New CVotingSignals.TypeSignals(nPeriodicity, nCompression)
                mcolSignals.Add(osKey, osSignals)
            End If

            Dim lIndex As Integer = osSignals.FindTrack(sSystem, nPeriodicity, nCompression)

            'new system
            If lIndex < 0 Then
                ' The Integer literal here, against 1S in AddSystem, relies on Option Strict Off
                ' to convert back to the count's type.
                osSignals.nNumTracks += 1
                ReDim Preserve osSignals.atTracks(osSignals.nNumTracks - 1)

                osTrack = New CVotingSignals.TypeTrack(sSystem, bPassed, bForced, osPeriod.Periodicity, osPeriod.Compression, nStartRec, nNumRec, anSig, atPatternInfo, nColor)
                osSignals.atTracks(osSignals.nNumTracks - 1) = osTrack
            Else
                osSignals.atTracks(lIndex).Update(bPassed, bForced, nStartRec, nNumRec, anSig, atPatternInfo, nColor)
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves a named system's track to position nIndex by swapping, after storing its passed and
    ''' forced flags; an unknown period, an nIndex at or past the track count, or an unknown system
    ''' leaves everything unchanged.
    ''' </summary>
    Public Overrides Sub UpdateTrackIndex(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sSystem As String, ByVal nIndex As Integer, ByVal bPassed As Boolean, ByVal bForced As Boolean)
        Const cFunctionName As String = "UpdateTrackIndex"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()

            If (Not mcolSignals.ContainsKey(osKey)) Then Return

            Dim lIndex As Integer
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            'check if the track exists 
            If nIndex >= osSignals.nNumTracks Then Return

            ' The existence check above only covers nIndex; the named system is looked up
            ' separately and may sit anywhere in the array.
            lIndex = osSignals.FindTrack(sSystem, nPeriodicity, nCompression)
            If lIndex < 0 Then Return

            'needed as comparison point
            osSignals.atTracks(lIndex).bPassed = bPassed
            osSignals.atTracks(lIndex).bForced = bForced

            'swap the tracks
            Dim osTrack As CVotingSignals.TypeTrack = osSignals.atTracks(nIndex)
            ' Swap example: tracks A, B, C with sSystem C and nIndex 0 become C, B, A; the
            ' displaced track takes the old slot, so no track is lost or duplicated.
            osSignals.atTracks(nIndex) = osSignals.atTracks(lIndex)
            osSignals.atTracks(lIndex) = osTrack
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the period's track list but keeps the entry itself, along with its filters, orders
    ''' and sources.
    ''' </summary>
    Public Overrides Sub ClearTracks(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Const cFunctionName As String = "ClearTracks"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            osSignals.nNumTracks = 0S
            ' ReDim to -1 makes a zero-length array rather than Nothing, so a later ReDim Preserve
            ' in AddSystem grows it from zero cleanly.
            ReDim osSignals.atTracks(-1)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every filter of the period and resets the voted filter to zero records, while
    ''' leaving tracks and orders as they are.
    ''' </summary>
    Public Overrides Sub ClearFilters(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Const cFunctionName As String = "ClearFilters"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            osSignals.nNumFilters = 0S
            osSignals.tVotedFilter.nNumRec = 0

            ' Zero-length arrays are not Nothing, so after this VotedFilter passes its Nothing
            ' check and returns 0 with empty arrays.
            ReDim osSignals.tVotedFilter.abLongs(-1)
            ReDim osSignals.tVotedFilter.abShorts(-1)
            ReDim osSignals.atFilters(-1)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Hands out the period's voted filter arrays and returns their record count; the caller
    ''' receives the stored arrays themselves, not copies, because arrays are reference types.
    ''' </summary>
    Public Overrides Function VotedFilter(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef abLong() As Boolean, ByRef abShort() As Boolean) As Integer
        Const cFunctionName As String = "VotedFilter"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return 0
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            ' With no voted filter arrays present, it returns 0 and abLong and abShort keep
            ' whatever the caller passed in.
            If osSignals.tVotedFilter.abLongs Is Nothing Then Return 0
            abLong = osSignals.tVotedFilter.abLongs
            abShort = osSignals.tVotedFilter.abShorts

            Return osSignals.tVotedFilter.nNumRec
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole voted filter with a new TypeFilter under fixed names, creating the period
    ''' entry if needed; the individual filters in atFilters are not touched.
    ''' </summary>
    Public Overrides Sub SetVotedFilter(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lNumRec As Integer, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean)
        Const cFunctionName As String = "SetVotedFilter"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osSignals As CVotingSignals.TypeSignals
            Dim osKey As String = osPeriod.Key()

            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)
            Else
                osSignals = New CVotingSignals.TypeSignals(nPeriodicity, nCompression)
                mcolSignals.Add(osKey, osSignals)
            End If

            osSignals.tVotedFilter = New CVotingSignals.TypeFilter("_Filter", "Filter", lNumRec, abLongs, abShorts)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Appends a filter to the period, creating the entry if needed; names are never looked up, so
    ''' adding the same name twice gives two entries.
    ''' </summary>
    Public Overrides Sub AddFilter(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sFilterName As String, ByVal sShortName As String, ByVal nNumRec As Integer, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean)
        Const cFunctionName As String = "AddFilter"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osSignals As CVotingSignals.TypeSignals

            Dim osKey As String = osPeriod.Key()
            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)
            Else
                osSignals = New CVotingSignals.TypeSignals(nPeriodicity, nCompression)
                mcolSignals.Add(osKey, osSignals)
            End If

            ' Same grow-by-one step as for tracks: with nNumFilters 0, it becomes 1 and the filter
            ' is stored at index 0.
            osSignals.nNumFilters += 1S
            ReDim Preserve osSignals.atFilters(osSignals.nNumFilters - 1S)

            osSignals.atFilters(osSignals.nNumFilters - 1S) = New CVotingSignals.TypeFilter(sFilterName, sShortName, nNumRec, abLongs, abShorts)
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the filter at position nIndex (zero-based, in the order AddFilter appended it) and
    ''' returns its record count, with its names and arrays in the ByRef outputs.
    ''' </summary>
    Public Overrides Function TrackFilter(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nIndex As Integer, ByRef sFilterName As String, ByRef sShortFilterName As String, ByRef abLongs() As Boolean, ByRef abShorts() As Boolean) As Integer
        Const cFunctionName As String = "TrackFilter"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return 0
            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            ' An index at or past the count returns 0 and leaves all outputs unchanged.
            If nIndex >= osSignals.nNumFilters Then Return 0

            Dim osFilter As CVotingSignals.TypeFilter = osSignals.atFilters(nIndex)

            'return filter info 
            sFilterName = osFilter.sName
            sShortFilterName = osFilter.sShortName
            abLongs = osFilter.abLongs
            abShorts = osFilter.abShorts

            'return filter length
            Return osFilter.nNumRec
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of filters AddFilter has appended since the last ClearFilters, or 0 for
    ''' an unknown period.
    ''' </summary>
    Public Overrides Function NumFilters(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Integer
        Const cFunctionName As String = "NumFilters"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (Not mcolSignals.ContainsKey(osKey)) Then Return 0

            Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

            Return osSignals.nNumFilters
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored order list of an existing period; unlike the Add methods, it never
    ''' creates the entry, so orders for an unknown period are dropped.
    ''' </summary>
    Public Overrides Sub SetOrders(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nNumOrders As Integer, ByRef aoOrders() As EldeLin.COrderStrategy)
        Const cFunctionName As String = "SetOrders"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osSignals As CVotingSignals.TypeSignals
            Dim osKey As String = osPeriod.Key()

            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)

                ' nNumOrders of 0 gives a zero-length array; the count field and the array length
                ' always match after this step.
                ReDim osSignals.aoOrders(nNumOrders - 1)

                osSignals.nNumOrders = nNumOrders
                ' Array.Copy copies only the references, so the stored list and the caller's array
                ' share the same order objects; it throws if aoOrders holds fewer than nNumOrders
                ' elements.
                Array.Copy(aoOrders, osSignals.aoOrders, nNumOrders)
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the given orders and, for the last one only, reads the newest vote-line signal of the
    ''' period; the function returns True whatever the orders contain.
    ''' </summary>
    Private Function CheckOrders(ByVal nNumOrders As Integer, ByVal aoOrders() As EldeLin.COrderStrategy, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim nIndex As Integer

        For nIndex = 0 To nNumOrders - 1
            Dim osOrder As EldeLin.COrderStrategy = aoOrders(nIndex)
            Dim bSignalExit As Boolean = False

            If nIndex = nNumOrders - 1 Then
                Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
                Dim osKey As String = osPeriod.Key()

                If (mcolSignals.ContainsKey(osKey)) Then
                    Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

                    If osSignals.tVoteLine.nNumSignals > 0 Then
                        ' The newest signal is the one at nNumSignals - 1, and the flag is set
                        ' when that value has every bit of the 1048576 mask.
                        bSignalExit = ((osSignals.tVoteLine.anSig(osSignals.tVoteLine.nNumSignals - 1) And 1048576) = 1048576)
                    End If
                End If
            End If

            If osOrder.nEntryRec > 0 AndAlso bSignalExit <> False Then
                Dim nExitRec As Integer = osOrder.nExitRec
                Dim nSignalExitRec As Integer = osOrder.nSigExitRec

                If osOrder.nExitRec > 0 Then
                End If
            ElseIf osOrder.nEntryRec <= 0 Then
                Dim nSignalEntryRec As Integer = osOrder.nSigEntryRec
            End If

            osOrder = Nothing
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the stored order array itself and its count, so changes the caller makes to elements
    ''' are visible in the period's state.
    ''' </summary>
    Public Overrides Function GetOrders(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As EldeLin.COrderStrategy) As Integer
        Const cFunctionName As String = "GetOrders"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()

            If (mcolSignals.ContainsKey(osKey)) Then
                Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

                ' The count comes from nNumOrders, which SetOrders keeps equal to the array
                ' length.
                aoOrders = osSignals.aoOrders
                Return osSignals.nNumOrders
            Else
                Return 0
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives the same stored array and count as GetOrders, typed through the order-strategy
    ''' interface.
    ''' </summary>
    Public Overrides Function GetOrdersEx(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef aoOrders() As EldeLin.IOrderStrategy) As Integer
        Const cFunctionName As String = "GetOrdersEx"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()

            If (mcolSignals.ContainsKey(osKey)) Then
                Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

                aoOrders = osSignals.aoOrders
                Return osSignals.nNumOrders
            Else
                Return 0
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the period's source names, or Nothing for an unknown period.
    ''' </summary>
    Public Overrides Sub GetSignalSources(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef asSources() As String)
        Const cFunctionName As String = "GetSignalSources"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            ' Cleared first, so an unknown period yields Nothing instead of whatever array the
            ' caller passed in.
            asSources = Nothing
            Dim osKey As String = osPeriod.Key()
            If (mcolSignals.ContainsKey(osKey)) Then
                Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

                asSources = osSignals.asSources
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored probe array and the count kept with it; the output is reset to Nothing
    ''' before the lookup.
    ''' </summary>
    Public Function GetSignalAIInfo(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef aoAIInfo() As OSUtility.CAIProbe) As Integer
        Const cFunctionName As String = "GetSignalAIInfo"

        Dim sError As String = String.Empty
        Dim osSignals As CVotingSignals.TypeSignals

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            aoAIInfo = Nothing
            Dim osKey As String = osPeriod.Key()
            If (mcolSignals.ContainsKey(osKey)) Then
                osSignals = mcolSignals.Item(osKey)
                aoAIInfo = osSignals.aoAIInfo
            End If

            Return osSignals.nNumAIInfo
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores the probe array and count directly on the period entry, replacing the previous ones;
    ''' an unknown period is ignored.
    ''' </summary>
    Public Sub SetSignalAIInfo(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nNumAIInfo As Integer, ByVal aoAIInfo() As OSUtility.CAIProbe)
        Const cFunctionName As String = "SetSignalAIInfo"

        Dim sError As String = String.Empty

        Try
            Dim osPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim osKey As String = osPeriod.Key()
            If (mcolSignals.ContainsKey(osKey)) Then
                Dim osSignals As CVotingSignals.TypeSignals = mcolSignals.Item(osKey)

                osSignals.nNumAIInfo = nNumAIInfo
                ' The array reference is kept as given, so the count is trusted as passed and is
                ' not checked against the array length.
                osSignals.aoAIInfo = aoAIInfo
            End If
        Catch ex As Exception When ModOTError.FilterNativeException(Marshal.GetExceptionPointers(), sError)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

#End Region


End Class
