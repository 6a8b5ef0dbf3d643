''' <summary>
''' The host's mouse pointer (goMouse). A console host has no pointer to change, so every call is a no-op.
''' </summary>
Public Class CHostMouse
    Implements INSMouse

    Public Sub Busy() Implements INSMouse.Busy
    End Sub
    Public Sub Done() Implements INSMouse.Done
    End Sub
    Public Sub Reset() Implements INSMouse.Reset
    End Sub
    Public Sub HourGlass() Implements INSMouse.HourGlass
    End Sub
    Public Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String) Implements INSMouse.AddNotify
    End Sub
    Public Sub RemoveNotify(ByVal sKey As String) Implements INSMouse.RemoveNotify
    End Sub

    Public Property DefaultMousePointer() As enuMousePointers Implements INSMouse.DefaultMousePointer
    Public Property MouseIcon() As Cursor Implements INSMouse.MouseIcon
    Public Property Pointer() As enuMousePointers Implements INSMouse.Pointer
    Public Property Dragging() As Boolean Implements INSMouse.Dragging
    Public Property DropSupported() As Boolean Implements INSMouse.DropSupported
    Public Property Locked() As Boolean Implements INSMouse.Locked
End Class

''' <summary>
''' The host's process status bar (goProcess). Nothing is shown and nothing is ever canceled.
''' </summary>
Public Class CHostProcess
    Implements IOTProcessStatus

    Public Property ProcessMajor() As String Implements IOTProcessStatus.ProcessMajor
    Public Property LockProcessMajor() As Boolean Implements IOTProcessStatus.LockProcessMajor
    Public Property ProcessPercent() As Single Implements IOTProcessStatus.ProcessPercent
    Public Property ProcessMinorPercent() As Single Implements IOTProcessStatus.ProcessMinorPercent
    Public Property ProcessIsDone() As Boolean Implements IOTProcessStatus.ProcessIsDone
    Public Property ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
    Public Property ProcessIsCancelable() As Boolean Implements IOTProcessStatus.ProcessIsCancelable
    Public Property GameSymbol() As String Implements IOTProcessStatus.GameSymbol

    Public Sub ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
    End Sub
    Public Sub CancelProcess() Implements IOTProcessStatus.CancelProcess
    End Sub
    Public Sub PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
    End Sub
    Public Sub DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
    End Sub
    Public Sub PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
    End Sub
    Public Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
    End Sub
    Public Sub PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
    End Sub
    Public Sub DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
    End Sub
    Public Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
    End Sub
End Class

''' <summary>
''' The host's data provider manager, as far as the plug-ins use it: symbol lists. A list is the
''' file LIST.txt beside the bars file, one symbol a line. CreateDP makes an empty provider that
''' its caller fills with bars (the scans do). Symbol lookups, symbol objects and fundamentals are
''' not supplied.
''' </summary>
Public Class CHostDPMgr
    Implements IOTDPMgr

    Private Const NOT_SUPPLIED As String = "the host stand-in's data provider manager holds symbol lists and creates empty providers only"
    Private ReadOnly msFolder As String

    Public Sub New(ByVal sFolder As String)
        msFolder = sFolder
    End Sub

    ''' <summary>
    ''' True when sSymbol is a line of sList's file (any letter case); False where there is no such list.
    ''' </summary>
    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
        Dim sPath As String = Path.Combine(msFolder, sList & ".txt")
        If sList.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse Not File.Exists(sPath) Then Return False
        Return File.ReadAllLines(sPath).Any(Function(s) String.Compare(s.Trim(), sSymbol, True) = 0)
    End Function

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP Implements IOTDPMgr.GetDPEx
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDPMgr.GetDPExEx
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP Implements IOTDPMgr.GetDataReference
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Sub FreeDataReference(ByVal oRTData As IOTRTData) Implements IOTDPMgr.FreeDataReference
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTDPMgr.GetTradePeriod
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) Implements IOTDPMgr.GetConfirmingSymbolOT
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol Implements IOTDPMgr.GetSymbolObject
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP Implements IOTDPMgr.CreateDP
        Return CBarsDP.Empty(sSymbol, oTimeframe, msFolder)
    End Function
    Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer, ByVal nQuartersBack As Integer) As Single() Implements IOTDPMgr.GetFundamentalsSingle
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements IOTDPMgr.GetFundamentalsDate
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
End Class
