' Collects trading signals in parallel arrays and exposes them to COM clients; the arrays hold
' signal, record number, pattern info, chart zone, plot value, execution value and positions.
' Every AddSignal and AddSignalToPlot overload funnels into AddSignal_Private. That method filters
' by AcceptableSignals, grows all arrays together and normalizes the signal against the previous
' one. The Arr properties first trim the arrays with FixArraySize. GetNextTrade and GetNextTradeEx
' pair an entry with a later exit, using ByRef cursors the caller passes back on each call.
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The ComClass attribute exposes the class to COM, with the two GUID constants below as its class
''' and interface identifiers.
''' </summary>
<ComClass(CSignals.ClassId, CSignals.InterfaceId)> _
Public Class CSignals
    Inherits CSignalsExBase

    Public Const ClassId As String = "D76D27A6-5F0A-4AE0-BDF7-7475E4F46E28"

    ' The interface ID is the unique identifier for the interface that 
    ' COM clients use to call your object. 

    Public Const InterfaceId As String = "70B51611-27A0-4153-BA82-DA0D3A5C3871"


    ''' <summary>
    ''' Stores the signal with plot and execution values of 0, the price-plot zone and no positions;
    ''' enuSignalsNone is ignored here, unlike the positions overload below.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal nRecordNumber As System.Int32)


        ' Left at its default value and stored as the signal's pattern info.
        Dim tDummyPatternInfo As TypePatternSystemInfo

        Dim strMsg As String = String.Empty

        Try
            If nSignal = EldeLin.enuSignals.enuSignalsNone Then Return

            AddSignal_Private(nSignal, nRecordNumber, tDummyPatternInfo, 0, 0, EldeLin.enuPCDChartZone.enuChartZonePricePlot, Nothing)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            ' Reached only when FilterNativeException returns True; strMsg, passed to it in the
            ' filter, is appended to the logged stack trace. Other exceptions propagate to the
            ' caller.
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub



    ''' <summary>
    ''' Keeps the caller's positions array with the signal and does not skip enuSignalsNone, so a
    ''' None entry can be stored.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal nRecordNumber As System.Int32, ByVal aoPositions As EldeLin.CPositionInfo())


        Dim tDummyPatternInfo As TypePatternSystemInfo

        Dim strMsg As String = String.Empty

        Try
            AddSignal_Private(nSignal, nRecordNumber, tDummyPatternInfo, 0, 0, EldeLin.enuPCDChartZone.enuChartZonePricePlot, aoPositions)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' fValue goes into the execution-value slot, which GetNextTrade later returns as the entry
    ''' value; the plot value stays 0.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal fValue As System.Single, ByVal nRecordNumber As System.Int32)


        Dim tDummyPatternInfo As TypePatternSystemInfo

        Dim strMsg As String = String.Empty

        Try
            AddSignal_Private(nSignal, nRecordNumber, tDummyPatternInfo, 0, fValue, EldeLin.enuPCDChartZone.enuChartZonePricePlot, Nothing)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Combines the two overloads above: fValue is the execution value and aoPositions is stored
    ''' with the signal.
    ''' </summary>
    Public Overrides Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal fValue As System.Single, ByVal nRecordNumber As System.Int32, ByVal aoPositions As EldeLin.CPositionInfo())


        Dim tDummyPatternInfo As TypePatternSystemInfo

        Dim strMsg As String = String.Empty

        Try
            AddSignal_Private(nSignal, nRecordNumber, tDummyPatternInfo, 0, fValue, EldeLin.enuPCDChartZone.enuChartZonePricePlot, aoPositions)

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' The roles are reversed here: fPlotAtValue is stored as the plot value, the execution value
    ''' is 0 and the caller's zone is kept. Both None and Exit signals are dropped.
    ''' </summary>
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As EldeLin.enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As EldeLin.enuPCDChartZone)


        Dim tDummyPatternInfo As TypePatternSystemInfo

        Dim strMsg As String = String.Empty

        Try
            If nSignal = enuSignals.enuSignalsNone Or nSignal = enuSignals.enuSignalsExit Then Return

            AddSignal_Private(nSignal, nRec, tDummyPatternInfo, fPlotAtValue, 0, nZone, Nothing)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the previous overload, but the caller's pattern info is recorded instead of a
    ''' default one.
    ''' </summary>
    Public Overrides Sub AddSignalToPlot(ByVal nSignal As EldeLin.enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As EldeLin.enuPCDChartZone)


        Dim strMsg As String = String.Empty

        Try
            If nSignal = enuSignals.enuSignalsNone Or nSignal = enuSignals.enuSignalsExit Then Return


            AddSignal_Private(nSignal, nRec, tPatternInfo, fPlotAtValue, 0, nZone, Nothing)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property LastSignal() As EldeLin.enuSignals
        Get

            Dim strMsg As String = String.Empty



            Try
                ' AddSignal_Private reads this, so an empty list counts as a previous signal of
                ' None.
                If mnNumSignals = 0 Then
                    Return EldeLin.enuSignals.enuSignalsNone
                Else
                    Return manSignals(mnNumSignals - 1)
                End If
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                ' When an exception is caught here, the getter ends without Return and yields the
                ' enum's default value.
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides Sub Reset()
        Dim strMsg As String = String.Empty


        Try
            ' One slot of each array is kept so mnNumAlloc matches the array lengths. The first
            ' add then fits without growing; the second grows to 1*2+10 = 12. AcceptableSignals is
            ' not touched.
            mnNumSignals = 0
            mnNumAlloc = 1
            ReDim manSignals(0)
            ReDim manRecordNumbers(0)
            ReDim matPatternInfo(0)
            ReDim manZone(0)
            ReDim mafPlotAtValues(0)
            ReDim mafExecutionValues(0)
            ReDim maoPositions(0)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property NumberOfSignals() As Integer
        Get

            Dim strMsg As String = String.Empty


            Try
                Return mnNumSignals

            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

        Dim strMsg As String = String.Empty

        Try

            Return GetNextTradeInternal(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, Nothing)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            ' When an exception is caught, the function falls through and returns False.
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Function

    Public Overrides Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions As EldeLin.CPositionInfo()) As Boolean


        Dim strMsg As String = String.Empty

        Try

            ' Unlike GetNextTradeEx, which passes Nothing, this overload hands back the positions
            ' stored with the entry signal.
            Return GetNextTradeInternal(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, aoPositions)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try
    End Function

    Public Overrides ReadOnly Property ArrRecordNumbers() As Integer()
        Get

            Dim strMsg As String = String.Empty

            Try
                ' Trimming first makes the returned length equal NumberOfSignals. The field itself
                ' is returned, not a copy, and the next growth in AddSignal_Private replaces it
                ' with a new array.
                FixArraySize()
                Return manRecordNumbers
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrPatternInfo() As EldeLin.TypePatternSystemInfo()
        Get

            Dim strMsg As String = String.Empty

            Try
                ' Trimmed for the same reason as ArrRecordNumbers, so all Arr properties return
                ' arrays of equal length.
                FixArraySize()
                Return matPatternInfo
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrSignals() As EldeLin.enuSignals()
        Get

            Dim strMsg As String = String.Empty

            Try
                FixArraySize()
                ' Entries may hold only the low two bits of what was passed in; AddSignal_Private
                ' explains when.
                Return manSignals
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrZone() As EldeLin.enuPCDChartZone()
        Get

            Dim strMsg As String = String.Empty

            Try
                FixArraySize()
                ' May differ from the zones given to SetPCDChartZone if that array was longer than
                ' the signal count, since trimming cuts it.
                Return manZone
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrPlotAtValues() As Single()
        Get

            Dim strMsg As String = String.Empty

            Try
                FixArraySize()
                Return mafPlotAtValues
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Defaults to enuBoth.
    ''' </summary>
    Public Overrides Property AcceptableSignals() As CSignalsBase.enumAcceptableSignals
        Get

            Dim strMsg As String = String.Empty

            Try
                Return mnAcceptableSignals
            Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
                LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
            End Try
        End Get
        Set(ByVal nAcceptableSignals As CSignalsBase.enumAcceptableSignals)
            ' The setter only affects later adds; signals already stored are kept.
            mnAcceptableSignals = nAcceptableSignals
        End Set
    End Property

    Public Sub SetPCDChartZone(ByVal anZones() As EldeLin.enuPCDChartZone)


        Dim strMsg As String = String.Empty


        Try

            ' The length is at least mnNumAlloc so later writes by AddSignal_Private fit. For
            ' example, 3 zones with 12 slots allocated gives 12 slots, and 3 are copied.
            Dim nLength As Integer = Math.Max(anZones.Length, mnNumAlloc)
            ' ReDim without Preserve clears old zones, so slots past anZones.Length become
            ' default. If the length already matches, those slots keep their earlier values.
            If manZone Is Nothing OrElse manZone.Length <> nLength Then
                ReDim manZone(nLength - 1)
            End If

            ' If anZones is longer than mnNumAlloc, manZone stays longer than the other arrays
            ' until the next growth or FixArraySize resizes it.
            Array.Copy(anZones, manZone, anZones.Length)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strMsg)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strMsg, False)
        End Try

    End Sub

#Region "Internal class implementation"

    ''' <summary>
    ''' Count of stored signals; every array index below it is valid in all parallel arrays.
    ''' </summary>
    Private mnNumSignals As Integer
    ''' <summary>
    ''' Allocated length of each parallel array, kept at least mnNumSignals. Both start at 0 with
    ''' the arrays Nothing, and ReDim Preserve then simply creates them.
    ''' </summary>
    Private mnNumAlloc As Integer
    ''' <summary>
    ''' All these arrays are indexed by the same signal position.
    ''' </summary>
    Private manSignals() As enuSignals
    Private manRecordNumbers() As Integer

    Private matPatternInfo() As TypePatternSystemInfo
    Private manZone() As enuPCDChartZone
    Private mafPlotAtValues() As Single
    Private mafExecutionValues() As Single

    ''' <summary>
    ''' Jagged: each element is the positions array given with that signal, possibly Nothing.
    ''' </summary>
    Private maoPositions()() As CPositionInfo

    Private mnAcceptableSignals As CSignalsBase.enumAcceptableSignals = CSignalsBase.enumAcceptableSignals.enuBoth


    Private Overloads Sub AddSignal_Private(ByVal nSignal As EldeLin.enuSignals, ByVal nRecordNumber As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal fExecutionValue As Single, ByVal nZone As EldeLin.enuPCDChartZone, ByVal aoPositions As EldeLin.CPositionInfo())
        Dim nPrevSignal As EldeLin.enuSignals
        Dim nNewSignal As EldeLin.enuSignals

        ' The unmasked nSignal is compared, so only values exactly equal to enuSignalsLong or
        ' enuSignalsShort are rejected.
        If mnAcceptableSignals = enumAcceptableSignals.enuShorts And nSignal = EldeLin.enuSignals.enuSignalsLong Then Exit Sub
        If mnAcceptableSignals = enumAcceptableSignals.enuLongs And nSignal = EldeLin.enuSignals.enuSignalsShort Then Exit Sub
        ' Grows by doubling plus 10, for example 0 to 10 to 30 to 70. Every array is resized
        ' together so they stay the same length.
        If mnNumSignals + 1 > mnNumAlloc Then
            mnNumAlloc = mnNumAlloc * 2 + 10
            ReDim Preserve manSignals(mnNumAlloc - 1)
            ReDim Preserve manRecordNumbers(mnNumAlloc - 1)
            ReDim Preserve matPatternInfo(mnNumAlloc - 1)
            ReDim Preserve manZone(mnNumAlloc - 1)
            ReDim Preserve mafPlotAtValues(mnNumAlloc - 1)
            ReDim Preserve mafExecutionValues(mnNumAlloc - 1)
            ReDim Preserve maoPositions(mnNumAlloc - 1)
        End If
        'Force last signal to be of opposite type
        nPrevSignal = LastSignal And 3
        ' Only the low two bits take part in the direction comparison.
        nNewSignal = nSignal And 3
        ' The full value is kept when the direction reverses or the signal is an exit. Otherwise
        ' only its low two bits are stored, dropping any higher bits.
        If (nPrevSignal = EldeLin.enuSignals.enuSignalsLong And nNewSignal = EldeLin.enuSignals.enuSignalsShort) Or (nPrevSignal = EldeLin.enuSignals.enuSignalsShort And nNewSignal = EldeLin.enuSignals.enuSignalsLong) Or nSignal = EldeLin.enuSignals.enuSignalsExit Then
            manSignals(mnNumSignals) = nSignal
        Else
            manSignals(mnNumSignals) = nNewSignal
        End If
        ' Every slot is written at the same index before the count advances.
        manRecordNumbers(mnNumSignals) = nRecordNumber
        matPatternInfo(mnNumSignals) = tPatternInfo
        mafPlotAtValues(mnNumSignals) = fPlotAtValue
        mafExecutionValues(mnNumSignals) = fExecutionValue
        manZone(mnNumSignals) = nZone
        maoPositions(mnNumSignals) = aoPositions
        mnNumSignals += 1
    End Sub

    Private Sub FixArraySize()
        ' With 0 signals the arrays become empty and mnNumAlloc becomes 0, so the next add grows
        ' them to 10.
        If mnNumSignals <> mnNumAlloc Then
            mnNumAlloc = mnNumSignals
            ReDim Preserve manSignals(mnNumAlloc - 1)
            ReDim Preserve manRecordNumbers(mnNumAlloc - 1)
            ReDim Preserve matPatternInfo(mnNumAlloc - 1)
            ReDim Preserve manZone(mnNumAlloc - 1)
            ReDim Preserve mafPlotAtValues(mnNumAlloc - 1)
            ReDim Preserve mafExecutionValues(mnNumAlloc - 1)
            ReDim Preserve maoPositions(mnNumAlloc - 1)
        End If
    End Sub

    ''' <summary>
    ''' nNextEntryRec and nLastExitRec are cursors that the caller feeds back in. For example, take
    ''' Long@5, Short@8, Exit@10 with both cursors at 0. The first call returns True with entry 5
    ''' and exit 10. The next call starts at 6 and enters Short@8. Exit@10 is not past nLastExitRec
    ''' 10, so nExitRec becomes 9 and the call returns False.
    ''' </summary>
    Private Function GetNextTradeInternal(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions As EldeLin.CPositionInfo()) As Boolean
        Dim nPos As Integer

        ' If no entry is found, the loop ends, the function returns False and the ByRef outputs
        ' keep their incoming values.
        For nPos = 0 To mnNumSignals - 1
            If manRecordNumbers(nPos) >= nNextEntryRec Then
                ' Only exact Long or Short values count as entries; exits and other values are
                ' passed over.
                If manSignals(nPos) = EldeLin.enuSignals.enuSignalsLong Or manSignals(nPos) = EldeLin.enuSignals.enuSignalsShort Then
                    bLong = manSignals(nPos) = EldeLin.enuSignals.enuSignalsLong
                    nEntryRec = manRecordNumbers(nPos)
                    nNextEntryRec = nEntryRec + 1
                    fEntryValue = mafExecutionValues(nPos)
                    aoPositions = maoPositions(nPos)
                    nPos += 1
                    ' The exit search looks only at signals stored after the entry, in array
                    ' order.
                    Do While nPos < mnNumSignals

                        ' Requiring a record past nLastExitRec stops one exit from closing two
                        ' trades.
                        If manRecordNumbers(nPos) > nLastExitRec And manSignals(nPos) = EldeLin.enuSignals.enuSignalsExit Then
                            nExitRec = manRecordNumbers(nPos)
                            nLastExitRec = nExitRec
                            Return True
                        End If
                        nPos += 1
                    Loop
                    ' When no exit follows, nExitRec becomes the entry itself if the entry is at
                    ' the last stored signal's record, and otherwise the next record.
                    If nEntryRec = manRecordNumbers(mnNumSignals - 1) Then
                        nExitRec = nEntryRec
                    Else
                        nExitRec = nEntryRec + 1
                    End If
                    Return False
                End If

            End If

        Next

    End Function

#End Region

End Class
