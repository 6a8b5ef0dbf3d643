' Exposes script-language functions that read the current chart's data, list membership, other
' symbols' price fields and the default broker's open positions, plus host entry points that set
' up the context those functions read. The host calls _Initialize once, then brackets each script
' run with one of the _PushObjects overloads and a matching _PopObjects. A push records the data
' source and record range on a stack kept per managed thread id, and the context properties and
' functions peek the top of the calling thread's stack. mcolDP and the price cache mcolDataArrays
' are shared by all threads and guarded by the single ReaderWriterLock moDataLock. Other-symbol
' price requests go through GetData, which caches field arrays by chart symbol, requested symbol
' and date range, and through AlignFloatData, which maps the other symbol's bars onto the chart's
' dates.
Imports EldeLin
Imports OSUtility
Imports OSIndi
Imports Editor
Imports System.Threading
Imports System.Windows.Forms


<CLSCompliant(False)> Public Module _modMain

#Region "Constants"

    '// Name of the Open Trading Platform project in OmniScript language.
    Friend Const PROJECT_NAME As String = "Language Constructs"
    '// Short name of the project that can be used as local namespace in .NET
    Friend Const PROJECT_NAME_SHORT As String = "Language"
    '// Name of the project in OmniScript language.
    Friend Const PROJECT_NAMESPACE As String = "OSLanguage"
    '// Full path to the Strong Name Key file used to sign project's assemblies
    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\Language.snk"

    ''' <summary>
    ''' _CATEGORY groups the DebugMsg and TickSize entries in their CProperty attributes;
    ''' _CATEGORYDATA groups the single-argument GetOpen, GetHigh, GetLow, GetClose and GetVolume
    ''' overloads.
    ''' </summary>
    Private Const _CATEGORY As String = "OmniLanguage"
    '// Pricing Data DP-related functions
    Public Const _CATEGORYDATA As String = "Pricing Data"
    Private Const _NAMESPACE As String = ""

    'ReadWriteSynch Lock for mcolDP access 
    Private Const TIMEOUT As Integer = 10000

#End Region

#Region "Variable Declarations"

    'ReadWriteSynch Lock for mcolDataArrays
    Private moDataLock As ReaderWriterLock

    ''' <summary>
    ''' Per-thread context stacks keyed by ManagedThreadId. A thread gets its stack on its first
    ''' push and keeps the key until _Terminate clears the whole dictionary; nested pushes work
    ''' because each thread's stack is strictly last-in first-out.
    ''' </summary>
    Private mcolDP As Dictionary(Of Int32, Stack(Of CStackData))
    ''' <summary>
    ''' Price cache in three levels: chart-symbol key, then a sorted list by requested-symbol key,
    ''' then a DataArraysPC whose inner dictionary is keyed by the chart's date range. GetData
    ''' builds all three keys.
    ''' </summary>
    Private mcolDataArrays As Dictionary(Of String, SortedList(Of String, DataArraysPC))

    ''' <summary>
    ''' Age after which a cached field array is no longer returned outright; GetData then compares
    ''' the data source's LastUpdated stamp before deciding to rebuild.
    ''' </summary>
    Private DATA_CACHE_TIMEOUT As TimeSpan = TimeSpan.FromSeconds(5)

    ''' <summary>
    ''' The broker the position functions read: the default broker of the broker manager the host
    ''' hands to OSUtility.
    ''' </summary>
    Public ReadOnly Property goDefaultBroker As IBrokerClient
        Get
            Return OSUtility.modUtilityMain.goBrokerManager.DefaultBroker
        End Get
    End Property

#End Region


#Region " Initialize And Terminate "

    ''' <summary>
    ''' Receives DebugMsg output. It is Nothing before _Initialize and after _Terminate, and
    ''' DebugMsg then does nothing.
    ''' </summary>
    Private moListener As TraceListener

    <CLSCompliant(False)> _
    Public Sub _Initialize(ByVal oListener As TraceListener)
        ' Filled by the exception filter with native exception details, which the Catch block
        ' appends to the logged stack trace; every guarded member below uses the same pattern.
        Dim sNativeInfo As String = String.Empty
        Try

            moDataLock = New ReaderWriterLock
            ' The capacity of 1000 thread entries only presizes the dictionary; it is not a limit.
            mcolDP = New Dictionary(Of Int32, Stack(Of CStackData))(1000)
            moListener = oListener
            ' Chart-symbol keys compare case-insensitively under the current culture, so keys
            ' differing only in letter case share one cache entry.
            mcolDataArrays = New Dictionary(Of String, SortedList(Of String, DataArraysPC))(System.StringComparer.CurrentCultureIgnoreCase)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            ' Reached only for exceptions the filter accepts; the error is logged with the native
            ' details appended and not rethrown.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Releases module state when the host unloads. mcolDataArrays is set to Nothing here, so
    ''' _Initialize must run again before GetData is used.
    ''' </summary>
    Public Sub _Terminate()
        Dim sNativeInfo As String = String.Empty
        Try

            moListener = Nothing
            mcolDP.Clear()
            moSig = Nothing
            mcolDataArrays.Clear()
            mcolDataArrays = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region "Public API"

    ''' <summary>
    ''' Full overload: pushes the whole record range of oDP with the failure flag cleared, then the
    ''' plot objects including oPlotBase, then the signal state. Each call must be matched by one
    ''' _PopObjects on the same thread, which pops all three.
    ''' </summary>
    Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, ByVal fTradeEntryValue As Single, ByVal oPlotBase As CPlottableBase, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16)
        Dim sNativeInfo As String = String.Empty
        Try

            ' For a source with no records the pushed range becomes 0 to -1.
            PushStackData(oDP, 0, oDP.NumRec - 1, False)
            PushPlotObject(oPlot, oPlotBase)
            Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the full overload except that no plottable base is given, so the plot push receives
    ''' Nothing for it.
    ''' </summary>
    Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, ByVal fTradeEntryValue As Single, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16)
        Dim sNativeInfo As String = String.Empty
        Try

            PushStackData(oDP, 0, oDP.NumRec - 1, False)
            PushPlotObject(oPlot, Nothing)
            Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' The only overload taking an explicit record range. Plot and signal arguments are optional,
    ''' defaulting to none, with trade entry and exit records of -1 and an entry value of 0.
    ''' </summary>
    Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, Optional ByVal oPlot As CSystemPlotBase = Nothing, Optional ByVal oSignals As CSignalsBase = Nothing, Optional ByVal nSigType As enuSignals = enuSignals.enuSignalsNone, Optional ByVal nTradeEntryRec As Integer = -1, Optional ByVal nTradeExitRec As Integer = -1, Optional ByVal fTradeEntryValue As Single = 0, Optional ByVal anLongScore() As Int16 = Nothing, Optional ByVal anShortScore() As Int16 = Nothing)
        Dim sNativeInfo As String = String.Empty
        Try

            PushStackData(oDP, nStartRec, nEndRec, False)
            PushPlotObject(oPlot, Nothing)
            Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Data-only context: no plot object and no signal object, trade records -1 and entry value 0.
    ''' </summary>
    Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase)
        Dim sNativeInfo As String = String.Empty
        Try

            PushStackData(oDP, 0, oDP.NumRec - 1, False)
            PushPlotObject(Nothing, Nothing)
            Signal.PushSignalObject(nScriptType, Nothing, Nothing, -1, -1, 0, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes one _PushObjects on the same thread; afterwards the previous context on that thread,
    ''' if there was one, is visible again to the context properties.
    ''' </summary>
    Public Sub _PopObjects()
        Dim sNativeInfo As String = String.Empty
        Try

            ' Popping on a thread that has no stack raises KeyNotFoundException, and popping an
            ' empty stack raises InvalidOperationException; when the filter accepts either, the
            ' plot and signal pops are skipped.
            PopStackData()
            PopPlotObject()
            Signal.PopSignalObject()

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the calling thread's innermost script context as failed. A writer lock is taken
    ''' because the call reads the shared dictionary and changes an entry held in it.
    ''' </summary>
    Public Sub _SetVBAFailure(ByVal bFailure As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try

            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Peek returns the stacked CStackData object itself, so setting bFailure changes
                ' the entry in place without a pop and push.
                mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Peek.bFailure = bFailure
            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub

    <CLSCompliant(False)> _
    Public Function _GetVBAFailure() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Reads the flag set by _SetVBAFailure, or the False that PushStackData stored when
            ' nothing set it since the push.
            Return (PeekStackData.bFailure)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' One entry of a thread's context stack: the data source, the record range the script works
    ''' on, and its failure flag.
    ''' </summary>
    Private Class CStackData
        Public oDP As CNSDPBase
        Public nStartRec As Integer
        Public nEndRec As Integer
        Public bFailure As Boolean
    End Class

    ''' <summary>
    ''' Wraps the loose values in a new CStackData and pushes it onto the calling thread's stack.
    ''' </summary>
    Friend Sub PushStackData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bFailureFlag As Boolean)
        Dim oData As New CStackData
        oData.oDP = oDP
        oData.nStartRec = nStartRec
        oData.nEndRec = nEndRec
        oData.bFailure = bFailureFlag
        PushStackData(oData)
    End Sub

    Private Sub PushStackData(ByVal oData As CStackData)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            ' A thread's first push creates its stack. Doing the check and the add under the
            ' writer lock keeps two threads from racing on the shared dictionary.
            If Not mcolDP.ContainsKey(Thread.CurrentThread.ManagedThreadId) Then mcolDP.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of CStackData))
            mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Push(oData)
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    Private Function PopStackData() As CStackData
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            ' A writer lock is used because Pop changes a stack stored in the shared dictionary.
            Return (mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Pop)
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Function

    ''' <summary>
    ''' The reader lock lets many threads peek at once and blocks only while some thread holds the
    ''' writer lock. It throws when the calling thread has no stack or an empty one, as happens when
    ''' a context function runs outside a push and pop pair.
    ''' </summary>
    Private Function PeekStackData() As CStackData
        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            Return (mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Peek)
        Finally
            moDataLock.ReleaseReaderLock()
        End Try
    End Function


#Region "Pricing Data Function Code"

    <COTLanguageFunctions(), CProperty("DebugMsg", "", _CATEGORY, "Message", "", "", CType(2, CProperty.enuLongsShorts), "", CType(246, Enums.ExcludedUserType))> _
    Public Sub DebugMsg(ByVal sMessage As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' BeginInvoke queues WriteLine on the thread that owns gfrmThreadSynch and returns at
            ' once, so the script does not wait for the listener to write.
            If moListener IsNot Nothing Then gfrmThreadSynch.BeginInvoke(New DelegateThreadSynchSubString(AddressOf moListener.WriteLine), sMessage)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' SymbolData, StartRec and EndRec have no Try block, so calling them outside a pushed context
    ''' throws straight to the caller.
    ''' </summary>
    Public ReadOnly Property SymbolData() As CNSDPBase
        Get
            Return (PeekStackData.oDP)
        End Get
    End Property
    Public ReadOnly Property StartRec() As Integer
        Get
            Return (PeekStackData.nStartRec)
        End Get
    End Property

    Public ReadOnly Property EndRec() As Integer
        Get
            Return (PeekStackData.nEndRec)
        End Get
    End Property


    ''' <summary>
    ''' Builds a new CIndicatorLib on every read; nothing is cached.
    ''' </summary>
    Public ReadOnly Property IndicatorLib() As CIndicatorLibBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (New CIndicatorLib())
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Symbol, Country, Exchange, SymbolType, Periodicity, Compression and TickSize all
                ' read the current context's data source; after a logged exception they fall off
                ' the end and return the type's default value.
                Return (PeekStackData.oDP.Symbol)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.Country)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.Exchange)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property SymbolType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.SymbolType)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.Periodicity)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions()> _
    Public ReadOnly Property Compression() As Int16
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.Compression)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property

    <COTLanguageFunctions(), CProperty("TickSize", "", _CATEGORY)> _
    Public ReadOnly Property TickSize() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return (PeekStackData.oDP.TickSize)
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
            End Try
        End Get
    End Property


    <COTLanguageFunctions()> _
    Public Function InList(ByVal sList As String, ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Empty country and exchange are passed on to the four-argument overload.
            Return (InList(sList, sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPeek As CNSDPBase = PeekStackData.oDP
            Dim afOutput(oPeek.NumRec - 1) As Single
            ' The cast to COTDPBase throws InvalidCastException when the pushed source is another
            ' CNSDPBase type.
            If CType(oPeek, COTDPBase).GetDPMgr().InList(sList, sSymbol, sCountry, sExchange, -1) Then
                Dim i As Integer
                For i = 0 To afOutput.Length - 1
                    afOutput(i) = -1
                Next
            End If
            Return (afOutput)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("GetOpen", "", _CATEGORYDATA, "Symbol")> _
    Public Function GetOpen(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' The single-argument overloads default country and exchange to empty strings; the
            ' three-argument ones pass -1 as the symbol type, together with their field, to
            ' GetData.
            Return (GetOpen(sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function GetOpen(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' The field getters differ only in the enuField value, so they share GetData's cache
            ' and alignment and return one value per chart record.
            Return (GetData(sSymbol, sCountry, sExchange, -1, enuField.enuFieldOpen))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("GetHigh", "", _CATEGORYDATA, "Symbol")> _
    Public Function GetHigh(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetHigh(sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function GetHigh(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetData(sSymbol, sCountry, sExchange, -1, enuField.enuFieldHigh))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("GetLow", "", _CATEGORYDATA, "Symbol")> _
    Public Function GetLow(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetLow(sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function GetLow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetData(sSymbol, sCountry, sExchange, -1, enuField.enuFieldLow))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("GetClose", "", _CATEGORYDATA, "Symbol")> _
    Public Function GetClose(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetClose(sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function GetClose(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetData(sSymbol, sCountry, sExchange, -1, enuField.enuFieldClose))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions(), CProperty("GetVolume", "", _CATEGORYDATA, "Symbol")> _
    Public Function GetVolume(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetVolume(sSymbol, "", ""))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function GetVolume(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (GetData(sSymbol, sCountry, sExchange, -1, enuField.enuFieldVolume))
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


#End Region

#Region "System Function Code"

    <COTLanguageFunctions()> _
    Public Function LongAdvisor() As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' LongAdvisor and ShortAdvisor forward to Signal; nothing on the context stack is read
            ' here.
            Return (Signal._LongAdvisor())
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function ShortAdvisor() As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return (Signal._ShortAdvisor())
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region "Trading Function Code"

    <COTLanguageFunctions()> _
    Public Function PositionsTotal() As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Counts every position of the default broker's default account whatever its sign, so
            ' it equals PositionsLong plus PositionsShort plus any positions with zero quantity.
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Count)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionsLong() As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nPositionsLong As Integer = 0
            Dim enuPositions As Generic.List(Of IPosition) = goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName)
            For Each oPosition As IPosition In enuPositions
                ' A positive aggregate quantity counts as long; a zero quantity is counted by
                ' neither this function nor PositionsShort.
                If oPosition.AggregateQuantity > 0 Then
                    nPositionsLong += 1
                End If
            Next
            Return (nPositionsLong)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionsShort() As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nPositionsShort As Integer = 0
            Dim enuPositions As Generic.List(Of IPosition) = goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName)
            For Each oPosition As IPosition In enuPositions
                If oPosition.AggregateQuantity < 0 Then
                    nPositionsShort += 1
                End If
            Next
            Return (nPositionsShort)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionsSymbol(ByVal nPositionIndex As Integer) As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' nPositionIndex is zero-based into the same list PositionsTotal counts, fetched again
            ' on each call; an index outside that list makes the lookup throw.
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex).Symbol)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionQuantity(ByVal nPositionIndex As Integer) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            ' AggregateQuantity is signed, negative for shorts, as PositionsShort and
            ' PositionCurrentPLPerc rely on.
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex).AggregateQuantity)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function


    <COTLanguageFunctions()> _
    Public Function PositionEntryPrice(ByVal nPositionIndex As Integer) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex).EntryPrice)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionCurrentPL(ByVal nPositionIndex As Integer) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex).CurrentPL)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionCurrentPLPerc(ByVal nPositionIndex As Integer) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dblEntryUnitPrice As Double
            Dim dblPLPerc As Double = 0.0#
            ' The entry value per unit of quantity depends on the instrument: an option scales its
            ' entry price by the contract unit, a price factor of 1 uses the entry price, and
            ' anything else uses the position's margin.
            Dim oPosition As EldeLin.IPosition = goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex)
            If Not oPosition.OptionContract Is Nothing Then
                dblEntryUnitPrice = oPosition.EntryPrice * oPosition.OptionContract.Unit
            ElseIf oPosition.PriceFactor = 1 Then
                dblEntryUnitPrice = oPosition.EntryPrice
            Else
                dblEntryUnitPrice = oPosition.Margin
            End If
            ' Example: CurrentPL 50, quantity 10, unit price 100 gives 50 / 10 / 100 = 0.05. A
            ' zero quantity or unit price leaves the result at 0 and avoids dividing by zero.
            If Not oPosition.AggregateQuantity = 0 And Not dblEntryUnitPrice = 0 Then dblPLPerc = oPosition.CurrentPL / oPosition.AggregateQuantity / dblEntryUnitPrice
            ' For a short, dividing by the negative quantity flips the sign, so it is flipped
            ' back: CurrentPL 50, quantity -10, unit price 100 gives -0.05, returned as 0.05, so a
            ' gain stays positive.
            If oPosition.AggregateQuantity < 0 Then dblPLPerc = -1 * dblPLPerc
            Return (dblPLPerc)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> _
    Public Function PositionLastPrice(ByVal nPositionIndex As Integer) As Double
        Dim sNativeInfo As String = String.Empty
        Try
            Return (goDefaultBroker.OpenPositionCollection.SubPositionsByAccount(goDefaultBroker.DefaultAccount.AccountName).Item(nPositionIndex).LastPrice)
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region "Private Helper Code"

    ''' <summary>
    ''' Value of the second cache level: maps a date-range key, sKey3 in GetData, to the field
    ''' arrays built for that range.
    ''' </summary>
    Private Class DataArraysPC
        Public Data As Dictionary(Of String, DataArrays)
        Public Sub New()
            Data = New Dictionary(Of String, DataArrays)(System.StringComparer.CurrentCultureIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' Cached field arrays for one requested symbol and one chart date range. Each field keeps two
    ''' stamps: the local time it was stored, used for the five-second freshness test, and the data
    ''' source's LastUpdated at that moment, used to revalidate after expiry.
    ''' </summary>
    Private Class DataArrays
        Friend afClose() As Single, dCloseUpdated As Date, dCloseDPUpdated As Date
        Friend afHigh() As Single, dHighUpdated As Date, dHighDPUpdated As Date
        Friend afLow() As Single, dLowUpdated As Date, dLowDPUpdated As Date
        Friend afOpen() As Single, dOpenUpdated As Date, dOpenDPUpdated As Date
        Friend afVolume() As Single, dVolumeUpdated As Date, dVolumeDPUpdated As Date

        ''' <summary>
        ''' Returns Nothing for a field outside the five cases, because the function then ends
        ''' without a Return; it also returns Nothing for a field never stored.
        ''' </summary>
        Friend Function GetDataArray(ByVal nField As enuField) As Single()
            Select Case nField
                Case enuField.enuFieldOpen
                    Return (afOpen)
                Case enuField.enuFieldHigh
                    Return (afHigh)
                Case enuField.enuFieldLow
                    Return (afLow)
                Case enuField.enuFieldClose
                    Return (afClose)
                Case enuField.enuFieldVolume
                    Return (afVolume)
            End Select
        End Function
        ''' <summary>
        ''' An unset stamp holds Date.MinValue, so a field never stored always looks older than the
        ''' cache timeout and goes to the revalidation path.
        ''' </summary>
        Friend Function GetDataArrayLastUpdated(ByVal nField As enuField) As Date
            Select Case nField
                Case enuField.enuFieldOpen
                    Return (dOpenUpdated)
                Case enuField.enuFieldHigh
                    Return (dHighUpdated)
                Case enuField.enuFieldLow
                    Return (dLowUpdated)
                Case enuField.enuFieldClose
                    Return (dCloseUpdated)
                Case enuField.enuFieldVolume
                    Return (dVolumeUpdated)
            End Select
        End Function
        Friend Function GetDataArrayDPLastUpdated(ByVal nField As enuField) As Date
            Select Case nField
                Case enuField.enuFieldOpen
                    Return (dOpenDPUpdated)
                Case enuField.enuFieldHigh
                    Return (dHighDPUpdated)
                Case enuField.enuFieldLow
                    Return (dLowDPUpdated)
                Case enuField.enuFieldClose
                    Return (dCloseDPUpdated)
                Case enuField.enuFieldVolume
                    Return (dVolumeDPUpdated)
            End Select
        End Function

        ''' <summary>
        ''' Only the array reference is stored, so the cache and the caller share one array. Fields
        ''' outside the five cases are ignored.
        ''' </summary>
        Friend Sub SetDataArray(ByVal nField As enuField, ByRef afData() As Single, ByVal dDPUpdated As Date)
            Select Case nField
                Case enuField.enuFieldOpen
                    afOpen = afData
                    dOpenUpdated = Date.Now
                    dOpenDPUpdated = dDPUpdated
                Case enuField.enuFieldHigh
                    afHigh = afData
                    dHighUpdated = Date.Now
                    dHighDPUpdated = dDPUpdated
                Case enuField.enuFieldLow
                    afLow = afData
                    dLowUpdated = Date.Now
                    dLowDPUpdated = dDPUpdated
                Case enuField.enuFieldClose
                    afClose = afData
                    dCloseUpdated = Date.Now
                    dCloseDPUpdated = dDPUpdated
                Case enuField.enuFieldVolume
                    afVolume = afData
                    dVolumeUpdated = Date.Now
                    dVolumeDPUpdated = dDPUpdated
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' Returns the requested field of another symbol aligned to the current chart's records, served
    ''' from mcolDataArrays when possible. The first writer lock covers only the cache lookup and
    ''' insert; loading and alignment run unlocked, and the result is stored under a second writer
    ''' lock.
    ''' </summary>
    Private Function GetData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nField As enuField) As Single()
        Dim oPeek As CNSDPBase = PeekStackData.oDP
        Dim bForceRefresh As Boolean = False

        ' An empty chart has nothing to align to, so nothing is loaded or cached.
        If oPeek.NumRec = 0 Then Return (New Single() {})

        ' Key 1 identifies the chart's own symbol, key 2 the requested symbol at the chart's
        ' periodicity and compression, and key 3 the chart's loaded range by the ticks of its
        ' first and last dates. Changing the chart's range therefore gives a new key 3 under the
        ' same keys 1 and 2.
        Dim sKey1 As String = oPeek.Symbol & "-" & oPeek.Country & "-" & oPeek.Exchange & "-" & oPeek.SymbolType
        Dim sKey2 As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & "-" & oPeek.Periodicity & "-" & oPeek.Compression
        Dim sKey3 As String = oPeek.Date(0).Ticks & "-" & oPeek.Date(oPeek.NumRec - 1).Ticks
        Dim oData As DataArrays
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            Dim oDataPC As SortedList(Of String, DataArraysPC)
            Dim oDataDA As DataArraysPC
            If mcolDataArrays.TryGetValue(sKey1, oDataPC) Then
                If oDataPC.TryGetValue(sKey2, oDataDA) Then
                    ' The count is checked before the lookup, so a list can hold three ranges: a
                    ' third new range is added, and the next call clears the list and keeps only
                    ' its own range.
                    If oDataDA.Data.Count > 2 Then
                        '// Normally a DataArraysPc element should hold 2 DataArrays elements.
                        '// This makes sure we do not have a memory leak (because data elements
                        '// with 3 keys indicates that the underlying object reference has changed).
                        oDataDA.Data.Clear()
                        oData = New DataArrays
                        oDataDA.Data.Add(sKey3, oData)
                    ElseIf oDataDA.Data.TryGetValue(sKey3, oData) Then
                        ' An entry younger than five seconds whose array has the chart's length is
                        ' returned as is; an older entry sets bForceRefresh so it can still be
                        ' reused after the data source is checked below.
                        If Date.Now.Subtract(oData.GetDataArrayLastUpdated(nField)) > DATA_CACHE_TIMEOUT Then
                            bForceRefresh = True
                        Else
                            Dim af() As Single = oData.GetDataArray(nField)
                            ' A missing array, or one whose length no longer matches NumRec, falls
                            ' through to a fresh load with bForceRefresh left False.
                            If af Is Nothing OrElse af.Length <> oPeek.NumRec Then
                            Else
                                Return (af)
                            End If
                        End If
                    Else
                        ' Each miss creates the missing levels down to a fresh DataArrays for this
                        ' range, and the store at the end of the function fills it.
                        oData = New DataArrays
                        oDataDA.Data.Add(sKey3, oData)
                    End If
                Else
                    oDataDA = New DataArraysPC
                    oData = New DataArrays
                    oDataDA.Data.Add(sKey3, oData)
                    oDataPC.Add(sKey2, oDataDA)
                End If
            Else
                oDataPC = New SortedList(Of String, DataArraysPC)
                oDataDA = New DataArraysPC
                oData = New DataArrays
                oDataDA.Data.Add(sKey3, oData)
                oDataPC.Add(sKey2, oDataDA)
                mcolDataArrays.Add(sKey1, oDataPC)
            End If
        Finally
            moDataLock.ReleaseWriterLock()
        End Try

        ' Loads the requested symbol at the chart's own periodicity and compression.
        Dim oDPData As COTDPBase = CType(oPeek.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, oPeek.Periodicity, oPeek.Compression, True), COTDPBase)

        Dim afData() As Single
        If oDPData IsNot Nothing AndAlso oDPData.NumRec <> 0 Then
            ' After expiry the cached array is kept when the source's LastUpdated equals the stamp
            ' stored with it and its length still fits the chart; a reader lock is enough because
            ' nothing is changed.
            If bForceRefresh = True Then
                Dim dDPUpdated As Date = oDPData.LastUpdated
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    If dDPUpdated = oData.GetDataArrayDPLastUpdated(nField) Then
                        Dim af() As Single = oData.GetDataArray(nField)
                        If Not af Is Nothing AndAlso af.Length = oPeek.NumRec Then Return (af)
                    End If
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            End If
            Select Case nField
                Case enuField.enuFieldOpen
                    afData = oDPData.ArrOpen
                Case enuField.enuFieldHigh
                    afData = oDPData.ArrHigh
                Case enuField.enuFieldLow
                    afData = oDPData.ArrLow
                Case enuField.enuFieldClose
                    afData = oDPData.ArrClose
                Case enuField.enuFieldVolume
                    afData = oDPData.ArrVolume
                Case Else
                    ' A field outside the five cases gives an array of zeros, which still passes
                    ' through alignment.
                    ReDim afData(oPeek.NumRec - 1)
            End Select
            ' Assigning to the function name sets the return value without leaving, so the cache
            ' store below still runs.
            GetData = AlignFloatData(oPeek, oDPData, afData)
        Else
            ' When the source is missing or empty, a chart-length array of zeros is returned,
            ' logged as bad input and cached like real data.
            ReDim GetData(oPeek.NumRec - 1)
            modMiningUtils.LogBadInput("", "", oPeek, "", "GetData", "Symbol '" & sSymbol & "' not found.")
        End If
        ' When no source was loaded, a fixed date literal is stored as the stamp, which a later
        ' expiry check compares with the source's LastUpdated.
        Dim dStamp As Date = If(oDPData Is Nothing, #1/1/1900#, oDPData.LastUpdated)
        moDataLock.AcquireWriterLock(TIMEOUT)
        Try
            ' Only this field's array and stamps are replaced; the other fields in the same
            ' DataArrays keep theirs.
            oData.SetDataArray(nField, GetData, dStamp)
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Function

    ''' <summary>
    ''' Builds one value per main-chart record by finding the matching oDPSymbol record: the same
    ''' index when the dates agree, a binary search on dates when both series share base periodicity
    ''' and compression, otherwise CStrategyBlockUtils.ConvertRecord. An unmatched record copies the
    ''' previous output value, and an unmatched first record stays 0.
    ''' </summary>
    Private Function AlignFloatData(ByVal oDPMainSymbol As CNSDPBase, ByVal oDPSymbol As CNSDPBase, ByVal afData() As Single) As Single()
        'Aligns the Alternate Bounded Symbol's Data with the Chart Symbol's Dates.
        Dim oDPMainOT As COTDPBase = CType(oDPMainSymbol, COTDPBase)
        Dim oDPOT As COTDPBase = CType(oDPSymbol, COTDPBase)

        Dim nRec As Integer
        Dim nRecEx As Integer

        Dim adtDates() As Date = Nothing

        ' The direct date search is used only when both series share base periodicity and base
        ' compression.
        Dim bCanDirectLookup As Boolean = (oDPMainSymbol.Period.BasePeriodicity = oDPSymbol.Period.BasePeriodicity AndAlso oDPMainSymbol.Period.BaseCompression = oDPSymbol.Period.BaseCompression)

        Dim afFinal(oDPMainSymbol.NumRec - 1) As Single
        ' An empty symbol series yields a zero array of the chart's length.
        If oDPOT.NumRec = 0 Then Return (afFinal)

        '// If the base periodicity is identical, then we can use this 
        '// optimization to speed things up, otherwise we call upon the 
        '// STRONG SYMBOL LOOKUP which involves a memory DP and if needed
        '// an actual search of the DP, albeit an indexed search...
        If bCanDirectLookup Then
            adtDates = oDPOT.ArrDate
        End If

        For nRec = 0 To oDPMainSymbol.NumRec - 1
            ' Equal dates at the same index need no search at all.
            If nRec < oDPOT.NumRec AndAlso oDPMainOT.Date(nRec) = oDPOT.Date(nRec) Then
                nRecEx = nRec         '// On a one-to-one relationship, we know this is valid!
            ElseIf bCanDirectLookup Then
                nRecEx = Array.BinarySearch(adtDates, 0, adtDates.Length, oDPMainOT.Date(nRec))
                ' Example: symbol dates d1, d3, d5 and chart date d4. BinarySearch returns the
                ' complement of insertion index 2, which is -3; Not -3 is 2, and minus 1 gives 1,
                ' the d3 record. A date before d1 gives insertion index 0 and so -1, which the
                ' range check below rejects.
                If nRecEx < 0 Then
                    '// If the date doesn't exist, we get the record AT or BEFORE (preceding) the 
                    '// requested date.
                    nRecEx = (Not nRecEx) - 1
                End If
            Else
                nRecEx = CStrategyBlockUtils.ConvertRecord(oDPMainOT, oDPOT, nRec, True, False)
            End If

            ' The index is checked against afData, not the symbol's NumRec, so an index past the
            ' end of a shorter array also falls back to the previous value.
            If nRecEx >= 0 AndAlso nRecEx < afData.Length Then
                afFinal(nRec) = afData(nRecEx)
            ElseIf nRec > 0 Then
                '// Fill unknow fields blank from last record.
                afFinal(nRec) = afFinal(nRec - 1)
            End If
        Next nRec

        Return (afFinal)
    End Function

#End Region


#Region " Object Factories "
    ''' <summary>
    ''' Created on first use of the module; GetSignalObj returns its SignalObj, and _Terminate sets
    ''' it to Nothing.
    ''' </summary>
    Private moSig As New Signal
    Friend Function GetSignalObj() As CSignalsBase
        Return (moSig.SignalObj())
    End Function

#End Region

    Public Enum enumPlotSignalArea
        FullArea
        PriceArea
        VolArea
    End Enum


End Module
