''' <summary>
''' Declares a notification contract. NotifyVote passes the four-part symbol key, periodicity,
''' compression, profile and strategy with current and previous signals in Integer, Short and
''' enuSignals forms. NotifyPattern passes a TypePatternInfo array ByRef, and NotifyThrottle takes
''' no arguments.
''' </summary>
<System.Runtime.InteropServices.Guid("5FD79C08-79EA-4F68-AACE-9C17EDEAF1F8")> Public Interface INSAnalyzeNotify
    ReadOnly Property Name() As String
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
    Sub NotifyThrottle()
End Interface
