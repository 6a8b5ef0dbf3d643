' This interface defines the methods that a calculations ActiveX must 
' implement so that OneTick can call in.
'
<System.Runtime.InteropServices.GuidAttribute("5C4A3B16-435D-4D22-AEF7-73D86EAFEDF1")> _
Public Interface INSAnalyzeNotify

    ' Method used to Identify the Notification object.
    '
    ReadOnly Property Name() As String

    ' Notification methods.
    '
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As OTBase2021.enuSignals, ByVal nPrevSignalEnum As OTBase2021.enuSignals)

    ''' <summary>
    ''' tPatternInfo is a ByRef array, so the implementation may resize or replace the caller's
    ''' array.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

    ''' <summary>
    ''' This call carries no symbol, periodicity or profile, so a receiver cannot tell which
    ''' data triggered it.
    ''' </summary>
    Sub NotifyThrottle()

End Interface
