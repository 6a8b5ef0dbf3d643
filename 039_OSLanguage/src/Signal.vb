' Keeps a stack of signal contexts for each thread and exposes the top one through shared
' properties. A caller pushes a context with PushSignalObject before running a script and removes
' it with PopSignalObject afterwards. The stacks live in one shared SortedList keyed by managed
' thread ID and guarded by a ReaderWriterLock. Readers peek at the top entry; because
' TypeSignalData is a structure, every change is made by popping it, editing the copy and pushing
' it back. System scripts pass signals to their CSignalsBase object, while stop scripts record one
' exit and hold stop and profit levels per record.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading

Imports Microsoft.VisualBasic

Imports EldeLin
Imports OSGraphs

Imports Editor

''' ************************************************************************************************
''' CSignal access class
''' ************************************************************************************************
Public Class Signal

#Region " Declarations "

    ''' <summary>
    ''' Same text as the category argument in the CProperty attributes of the signal constants
    ''' below.
    ''' </summary>
    <CLSCompliant(False)> Public Const _CATEGORYSIGNALS As String = "Signals"

    Private Const _NAMESPACE As String = ""

    ''' <summary>
    ''' Milliseconds to wait for the reader or writer lock. AcquireReaderLock and AcquireWriterLock
    ''' throw ApplicationException if the wait expires. Each acquire is made before its Try, so no
    ''' release is attempted in that case.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000

    'Exit Signals
    <COTLanguageFunctions()> _
    <CProperty("LongSignal", "", "Signals", "", "", "", CProperty.enuLongsShorts.Longs, "", Enums.ExcludedUserType.VBALight Or Enums.ExcludedUserType.PowerUser)> _
    Public Const LongSignal As enuSignals = enuSignals.enuSignalsLong
    <COTLanguageFunctions()> _
    <CProperty("ShortSignal", "", "Signals", "", "", "", CProperty.enuLongsShorts.Longs, "", Enums.ExcludedUserType.VBALight Or Enums.ExcludedUserType.PowerUser)> _
    Public Const ShortSignal As enuSignals = enuSignals.enuSignalsShort
    <COTLanguageFunctions()> _
    <CProperty("ExitSignal", "", "Signals", "", "", "", CProperty.enuLongsShorts.Longs, "", Enums.ExcludedUserType.VBALight Or Enums.ExcludedUserType.PowerUser)> _
    Public Const ExitSignal As enuSignals = enuSignals.enuSignalsExit

    ''' ************************************************************************************************
    ''' TypeAdvisor
    ''' ************************************************************************************************
    Private Structure TypeAdvisor
        ''' <summary>
        ''' Score arrays exactly as passed to PushSignalObject; they stay as Short until a caller
        ''' asks for them as Single.
        ''' </summary>
        Dim anLongAdvisor() As Short
        Dim anShortAdvisor() As Short
        ''' <summary>
        ''' False until ConvertAdvisor has filled both Single arrays; one flag covers the long and
        ''' short sides together.
        ''' </summary>
        Dim bConverted As Boolean
        Dim afLongAdvisor() As Single
        Dim afShortAdvisor() As Single
    End Structure

    ''' ************************************************************************************************
    ''' TypeExitLevel
    ''' ************************************************************************************************
    Private Structure TypeExitLevel
        Dim afStopLevel() As Single
        Dim afProfitLevel() As Single
    End Structure

    ''' ************************************************************************************************
    ''' Private data
    ''' ************************************************************************************************
    Private Structure TypeSignalData
        ''' <summary>
        ''' Script type fixed at push time. enuSystem routes signals to oSignals, enuStop gets level
        ''' arrays and exit recording, and both enuBoolFunc and enuStop keep advisors.
        ''' </summary>
        Dim nType As enumVBAScriptType
        Dim oSignals As CSignalsBase
        Dim nSignal As enuSignals
        ''' <summary>
        ''' Inclusive record range of the trade. Signals for records outside it are dropped, and an
        ''' exit accepted inside it moves nTradeExitRec down to the exit record.
        ''' </summary>
        Dim nTradeEntryRec As Integer
        Dim nTradeExitRec As Integer
        Dim fTradeEntryValue As Single
        Dim tAdvisor As TypeAdvisor

        ''' <summary>
        ''' Set by the first accepted exit signal; later exit signals are ignored while it stays
        ''' True.
        ''' </summary>
        Dim bExitSet As Boolean
        ''' <summary>
        ''' -1 until an exit is recorded, then the record passed with that exit signal.
        ''' </summary>
        Dim nExitRecord As Integer
        Dim tExitLevel As Signal.TypeExitLevel
    End Structure

    ''' <summary>
    ''' Guards mcolSignalData. Writers take it to add thread keys and to push or pop, readers take
    ''' it to peek.
    ''' </summary>
    Private Shared moDataLock As System.Threading.ReaderWriterLock = New ReaderWriterLock()
    ''' <summary>
    ''' One stack per managed thread ID, so each thread sees only its own contexts and a nested push
    ''' shadows the outer context until popped. Keys are added but never removed here, so a thread's
    ''' empty stack remains after its last pop.
    ''' </summary>
    Private Shared mcolSignalData As SortedList(Of Integer, Stack(Of TypeSignalData)) = New SortedList(Of Integer, Stack(Of TypeSignalData))

#End Region

#Region " Signal Data "

    ''' <summary>
    ''' Builds a fresh context and pushes it on the calling thread's stack. Each call needs a
    ''' matching PopSignalObject on the same thread, since every property reads whatever entry is on
    ''' top.
    ''' </summary>
    Friend Shared Sub PushSignalObject(ByVal nType As enumVBAScriptType, ByVal oSignals As CSignalsBase, _
    ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, ByVal fTradeEntryValue As Single, _
    ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        Dim tSignalData As Signal.TypeSignalData

        tSignalData.nType = nType
        tSignalData.oSignals = oSignals
        tSignalData.bExitSet = False
        ' Resetting to Nothing leaves both level arrays Nothing for any type other than enuStop.
        ' For those contexts the level properties return 0 and the level setters do nothing.
        tSignalData.tExitLevel = Nothing
        tSignalData.nExitRecord = -1
        If nType = enumVBAScriptType.enuStop Then
            ' Indices run from 0 to nTradeExitRec + 1, giving nTradeExitRec + 2 elements. With
            ' nTradeExitRec = 99 that is 101 slots, indices 0 to 100, all starting at 0.
            ReDim tSignalData.tExitLevel.afStopLevel(0 To nTradeExitRec + 1)
            ReDim tSignalData.tExitLevel.afProfitLevel(0 To nTradeExitRec + 1)
        End If
        ' Clears bConverted, so the advisor arrays are converted afresh on the first request for
        ' this context.
        tSignalData.tAdvisor = Nothing
        If nType = enumVBAScriptType.enuBoolFunc Or nType = enumVBAScriptType.enuStop Then
            ' The caller's arrays are stored by reference, not copied. For other script types they
            ' stay Nothing, which ConvertAdvisor turns into arrays of -1.
            tSignalData.tAdvisor.anLongAdvisor = anLongScore
            tSignalData.tAdvisor.anShortAdvisor = anShortScore
        End If
        tSignalData.nSignal = nSigType
        tSignalData.nTradeEntryRec = nTradeEntryRec
        tSignalData.nTradeExitRec = nTradeExitRec
        tSignalData.fTradeEntryValue = fTradeEntryValue

        PushSignalData(tSignalData)

    End Sub

    ''' <summary>
    ''' The thread's stack is created on its first push. Adding the key changes the shared list, so
    ''' the writer lock is held across both the check and the add.
    ''' </summary>
    Private Shared Sub PushSignalData(ByVal tSignalData As Signal.TypeSignalData)

        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            If mcolSignalData.ContainsKey(Thread.CurrentThread.ManagedThreadId) = False Then
                mcolSignalData.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of Signal.TypeSignalData))
            End If
            mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Push(tSignalData)
        Finally
            moDataLock.ReleaseWriterLock()
        End Try

    End Sub

    ''' <summary>
    ''' Discards the top context. Raises KeyNotFoundException if the thread never pushed, or
    ''' InvalidOperationException if its stack is empty.
    ''' </summary>
    Friend Shared Sub PopSignalObject()

        Signal.PopSignalData()

    End Sub

    ''' <summary>
    ''' Removes and returns the top context. Callers that change a context pop it, edit the returned
    ''' copy and push it back, because a peeked structure is only a copy.
    ''' </summary>
    Private Shared Function PopSignalData() As Signal.TypeSignalData

        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            Return mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Pop
        Finally
            moDataLock.ReleaseWriterLock()
        End Try

    End Function

    ''' <summary>
    ''' Returns a copy of the top context under the reader lock. Changing the copy's value fields
    ''' leaves the stored entry unchanged, though its arrays and oSignals are shared references.
    ''' </summary>
    Private Shared Function PeekSignalData() As Signal.TypeSignalData

        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            Return mcolSignalData.Item(Thread.CurrentThread.ManagedThreadId).Peek
        Finally
            moDataLock.ReleaseReaderLock()
        End Try

    End Function

#End Region

#Region " Special Private Properties "

    <CLSCompliant(False)> Public Shared ReadOnly Property _ExitSet() As Boolean
        Get

            Dim bRetVal As Boolean
            Dim sStackTrace As String = String.Empty

            Try

                bRetVal = PeekSignalData().bExitSet

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                ' Only exceptions that modOTError.FilterNativeException accepts are caught here;
                ' they are logged and any other exception propagates. The same pattern is used by
                ' every property in this class, and after a logged error the property returns its
                ' type's default value.
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return bRetVal

        End Get
    End Property

    <CLSCompliant(False)> Public Shared ReadOnly Property _StopExitRecord() As Integer
        Get

            Dim nRetVal As Integer
            Dim sStackTrace As String = String.Empty

            Try

                ' Stays -1 until the Type or SignalPane setter accepts an exit signal.
                nRetVal = PeekSignalData().nExitRecord

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return nRetVal

        End Get
    End Property

    ''' <summary>
    ''' Returns the stop level stored for record nRec. It returns 0 when the context has no stop
    ''' array or nRec falls outside 0 to Length - 1; with 101 slots, nRec = 101 gives 0.
    ''' </summary>
    <CLSCompliant(False)> Public Shared ReadOnly Property _StopLevel(ByVal nRec As Integer) As Single
        Get

            Dim tSignalData As TypeSignalData
            Dim sRetVal As Single
            Dim sStackTrace As String = String.Empty

            Try

                ' get private data
                tSignalData = PeekSignalData()

                ' exit level specified and a valid index?
                If tSignalData.tExitLevel.afStopLevel Is Nothing = False AndAlso nRec >= 0 AndAlso _
                   nRec < tSignalData.tExitLevel.afStopLevel.Length Then
                    sRetVal = tSignalData.tExitLevel.afStopLevel(nRec)
                Else
                    sRetVal = Nothing
                End If

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return sRetVal

        End Get
    End Property

    ''' <summary>
    ''' Applies the same bounds rule as _StopLevel to the profit array.
    ''' </summary>
    <CLSCompliant(False)> Public Shared ReadOnly Property _ProfitLevel(ByVal nRec As Integer) As Single
        Get

            Dim tSignalData As TypeSignalData
            Dim sRetVal As Single
            Dim sStackTrace As String = String.Empty

            Try

                'get private data
                tSignalData = PeekSignalData()

                ' exit level specified and a valid index?
                If tSignalData.tExitLevel.afProfitLevel Is Nothing = False AndAlso nRec >= 0 AndAlso _
                   nRec < tSignalData.tExitLevel.afProfitLevel.Length Then
                    sRetVal = tSignalData.tExitLevel.afProfitLevel(nRec)
                Else
                    sRetVal = Nothing
                End If

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return sRetVal

        End Get
    End Property

    <CLSCompliant(False)> Public Shared ReadOnly Property _StopLevels() As Single()
        Get

            Dim fRetVal() As Single
            Dim sStackTrace As String = String.Empty

            Try

                ' Returns the stored array itself, not a copy, so writes through it change the
                ' levels the context holds. It is Nothing unless the script type is enuStop.
                fRetVal = PeekSignalData().tExitLevel.afStopLevel

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return fRetVal

        End Get
    End Property

    <CLSCompliant(False)> Public Shared ReadOnly Property _ProfitLevels() As Single()
        Get

            Dim afRetVal() As Single
            Dim sStackTrace As String = String.Empty

            Try

                afRetVal = PeekSignalData().tExitLevel.afProfitLevel

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return afRetVal

        End Get
    End Property

    ''' <summary>
    ''' The getter ignores nRec. The setter's effect depends on the script type, and values for any
    ''' other script type are dropped silently.
    ''' </summary>
    <CLSCompliant(False)> Public Shared Property [Type](ByVal nRec As Integer) As enuSignals
        Get
            Dim sStackTrace As String = String.Empty

            ' only return type for EXIT functions else indicate this is a trade entry
            Try
                If PeekSignalData.nType = enumVBAScriptType.enuStop Then
                    Return PeekSignalData.nSignal
                Else
                    Return enuSignals.enuSignalsNone
                End If
            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Get
        <CLSCompliant(False)> Set(ByVal nSignalType As enuSignals)

            Dim tSignalData As TypeSignalData
            Dim sStackTrace As String = String.Empty

            Try

                ' A peeked copy is enough for system scripts because oSignals is a reference, so
                ' AddSignal reaches the shared object.
                tSignalData = PeekSignalData()

                If tSignalData.nType = enumVBAScriptType.enuSystem Then

                    If tSignalData.oSignals Is Nothing = False Then
                        ' Both bounds are inclusive. With entry 10 and exit 50, records 10 through
                        ' 50 are passed on, while 9 and 51 are dropped.
                        If nRec >= tSignalData.nTradeEntryRec And nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.oSignals.AddSignal(nSignalType, nRec)
                        End If
                    End If

                ElseIf tSignalData.nType = enumVBAScriptType.enuStop AndAlso nSignalType = enuSignals.enuSignalsExit AndAlso _
                tSignalData.bExitSet = False AndAlso nRec >= EntryRecord() Then

                    ' The change must persist, so the entry is popped, edited and pushed back. The
                    ' push sits in Finally so the stack keeps its entry even if editing fails.
                    tSignalData = PopSignalData()
                    Try

                        tSignalData.bExitSet = True
                        tSignalData.nExitRecord = nRec
                        ' An exit inside the trade range shortens it: entry 10, exit 50 and an
                        ' exit at 30 make ExitRecord 30. An exit at 60 still sets bExitSet and
                        ' nExitRecord, but ExitRecord stays 50.
                        If nRec >= tSignalData.nTradeEntryRec And nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.nTradeExitRec = nRec
                        End If

                    Finally
                        PushSignalData(tSignalData)
                    End Try

                End If

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Set

    End Property

    ''' <summary>
    ''' Behaves like Type, except that system scripts pass the signal to AddSignalToPlot with
    ''' fPlotAtValue in the system plot zone. The getter and the stop path ignore fPlotAtValue.
    ''' </summary>
    <CLSCompliant(False)> Public Shared Property SignalPane(ByVal nRec As Integer, ByVal fPlotAtValue As Single) As enuSignals
        Get
            Dim sStackTrace As String = String.Empty

            ' only return type for EXIT functions else indicate this is a trade entry
            Try
                If PeekSignalData.nType = enumVBAScriptType.enuStop Then
                    Return PeekSignalData.nSignal
                Else
                    Return enuSignals.enuSignalsNone
                End If
            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Get
        <CLSCompliant(False)> Set(ByVal nSignalType As enuSignals)

            Dim tSignalData As TypeSignalData
            Dim sStackTrace As String = String.Empty

            Try

                tSignalData = PeekSignalData()

                If tSignalData.nType = enumVBAScriptType.enuSystem Then

                    If tSignalData.oSignals Is Nothing = False Then
                        If nRec >= tSignalData.nTradeEntryRec And nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.oSignals.AddSignalToPlot(nSignalType, nRec, fPlotAtValue, enuPCDChartZone.enuChartZoneSystemPlot)
                        End If
                    End If

                ElseIf tSignalData.nType = enumVBAScriptType.enuStop AndAlso nSignalType = enuSignals.enuSignalsExit AndAlso _
                tSignalData.bExitSet = False AndAlso nRec >= EntryRecord() Then

                    tSignalData = PopSignalData()
                    Try

                        tSignalData.bExitSet = True
                        tSignalData.nExitRecord = nRec
                        If nRec >= tSignalData.nTradeEntryRec And nRec <= tSignalData.nTradeExitRec Then
                            tSignalData.nTradeExitRec = nRec
                        End If

                    Finally
                        PushSignalData(tSignalData)
                    End Try

                End If

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Set
    End Property

    '/// <adocexclude name="Code">
    <CLSCompliant(False)> Public Shared WriteOnly Property ExitLevel(ByVal nRec As Integer) As Single
        Set(ByVal fExitLevel As Single)

            Dim tSignalData As TypeSignalData
            Dim sStackTrace As String = String.Empty

            Try

                ' No script-type check is made; only enuStop contexts have a stop array, so for
                ' other types the value is discarded. An nRec outside 0 to Length - 1 is also
                ' ignored without error.
                tSignalData = PopSignalData()
                Try

                    If tSignalData.tExitLevel.afStopLevel Is Nothing = False Then
                        If nRec >= 0 And _
                            nRec < tSignalData.tExitLevel.afStopLevel.Length Then
                            tSignalData.tExitLevel.afStopLevel(nRec) = fExitLevel
                        End If
                    End If

                Finally
                    PushSignalData(tSignalData)
                End Try

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Set
    End Property
    '/// </adocexclude>

    '/// <adocexclude name="Code">
    <CLSCompliant(False)> Public Shared WriteOnly Property ProfitLevel(ByVal nRec As Integer) As Single
        Set(ByVal fProfitLevel As Single)

            Dim tSignalData As TypeSignalData
            Dim sStackTrace As String = String.Empty

            Try

                ' Mirrors ExitLevel for the profit array, with the same bounds and script-type
                ' rules.
                tSignalData = PopSignalData()
                Try

                    If tSignalData.tExitLevel.afProfitLevel Is Nothing = False Then
                        If nRec >= 0 And _
                            nRec < tSignalData.tExitLevel.afProfitLevel.Length Then
                            tSignalData.tExitLevel.afProfitLevel(nRec) = fProfitLevel
                        End If
                    End If

                Finally
                    PushSignalData(tSignalData)
                End Try

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Set
    End Property
    '/// </adocexclude>

#End Region

#Region " Public Properties "

    <COTLanguageFunctions()> _
    Public Shared ReadOnly Property EntryRecord() As Integer
        Get

            Dim nRetVal As Integer
            Dim sStackTrace As String = String.Empty

            Try

                ' Holds the first record of the trade as pushed; no setter in this class changes
                ' it.
                nRetVal = PeekSignalData().nTradeEntryRec

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return nRetVal

        End Get
    End Property

    <COTLanguageFunctions()> _
    Public Shared ReadOnly Property ExitRecord() As Integer
        Get

            Dim nRetVal As Integer
            Dim sStackTrace As String = String.Empty

            Try
                ' Reflects any shortening made when an exit signal was accepted inside the trade
                ' range.
                nRetVal = PeekSignalData().nTradeExitRec
            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return nRetVal

        End Get
    End Property

    <COTLanguageFunctions()> _
    Public Shared ReadOnly Property EntryPrice() As Single
        Get

            Dim fRetVal As Single
            Dim sStackTrace As String = String.Empty

            Try
                ' Holds the entry value given to PushSignalObject; nothing in this class changes
                ' it.
                fRetVal = PeekSignalData().fTradeEntryValue
            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(exc, Err().Number, Err().Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try

            Return fRetVal

        End Get
    End Property

    ''' <summary>
    ''' Unlike the properties, this has no error handler, so a lock timeout or a missing context
    ''' propagates. The first call converts the long and short arrays together, so _ShortAdvisor
    ''' then finds bConverted True.
    ''' </summary>
    Friend Shared Function _LongAdvisor() As Single()

        Dim tSignalData As Signal.TypeSignalData

        ' they are converted to single number types only when absolutely necessary
        ' therefore they are converted on-demand
        tSignalData = PeekSignalData()
        If tSignalData.tAdvisor.bConverted = False Then
            ' Pops the entry, converts the popped copy and pushes it back so the conversion
            ' persists. The local variable already holds the converted arrays that are returned
            ' below.
            tSignalData = PopSignalData()
            Try
                ConvertAdvisor(True, tSignalData.tAdvisor)
                ConvertAdvisor(False, tSignalData.tAdvisor)
            Finally
                PushSignalData(tSignalData)
            End Try
        End If

        Return tSignalData.tAdvisor.afLongAdvisor

    End Function

    ''' <summary>
    ''' Uses the same lazy conversion as _LongAdvisor. Either function converts both arrays, so
    ''' whichever runs first serves the other.
    ''' </summary>
    Friend Shared Function _ShortAdvisor() As Single()

        Dim tSignalData As Signal.TypeSignalData

        ' they are converted to single number types only when absolutely necessary
        ' therefore they are converted on-demand
        tSignalData = PeekSignalData()
        If tSignalData.tAdvisor.bConverted = False Then
            tSignalData = PopSignalData()
            Try
                ConvertAdvisor(True, tSignalData.tAdvisor)
                ConvertAdvisor(False, tSignalData.tAdvisor)
            Finally
                PushSignalData(tSignalData)
            End Try
        End If

        Return tSignalData.tAdvisor.afShortAdvisor

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Fills the Single array for one side from its Short source. tAdvisor is ByRef, so the arrays
    ''' and the flag land in the caller's structure.
    ''' </summary>
    Private Shared Sub ConvertAdvisor(ByVal bLong As Boolean, ByRef tAdvisor As TypeAdvisor)

        ' create single number arrays of advisors
        If CBool(IIf(bLong, tAdvisor.anLongAdvisor Is Nothing, tAdvisor.anShortAdvisor Is Nothing)) = True Then

            ' indicate advisor not active
            If bLong = True Then
                ' A missing source yields one -1 for each record in SymbolData.NumRec. With NumRec
                ' = 0, the bounds 0 To -1 give an empty array.
                ReDim tAdvisor.afLongAdvisor(0 To SymbolData.NumRec - 1)
                For nCntr As Integer = 0 To tAdvisor.afLongAdvisor.Length - 1
                    tAdvisor.afLongAdvisor(nCntr) = -1
                Next
            Else
                ReDim tAdvisor.afShortAdvisor(0 To SymbolData.NumRec - 1)
                For nCntr As Integer = 0 To tAdvisor.afShortAdvisor.Length - 1
                    tAdvisor.afShortAdvisor(nCntr) = -1
                Next
            End If

        Else

            If bLong = True Then
                ' Widens each Short to Single and keeps the same length, so {3, 0, 7} becomes
                ' {3.0, 0.0, 7.0}.
                ReDim tAdvisor.afLongAdvisor(0 To CInt(tAdvisor.anLongAdvisor.Length - 1))
                For nCntr As Integer = 0 To tAdvisor.afLongAdvisor.Length - 1
                    tAdvisor.afLongAdvisor(nCntr) = tAdvisor.anLongAdvisor(nCntr)
                Next
            Else
                ReDim tAdvisor.afShortAdvisor(0 To CInt(tAdvisor.anShortAdvisor.Length - 1))
                For nCntr As Integer = 0 To tAdvisor.afShortAdvisor.Length - 1
                    tAdvisor.afShortAdvisor(nCntr) = tAdvisor.anShortAdvisor(nCntr)
                Next
            End If

        End If

        ' indicate converted
        tAdvisor.bConverted = True

    End Sub

#End Region

#Region " Class access via SignalsOb object in COT and SignalOb property in VBA "

    ''' <summary>
    ''' An instance member, unlike the rest of the class, with no error handler. It returns the top
    ''' context's signals object, which the setters treat as possibly Nothing.
    ''' </summary>
    Friend Function SignalObj() As CSignalsBase
        Return PeekSignalData.oSignals
    End Function

#End Region

End Class
