' Declares a listener that receives analysis results as votes, patterns and a bare throttle call,
' with Name identifying the listener.
Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Provides communication between OTBase and an Analyze object. Read the doc of CNSAnalyze for more info.
''' </summary>
<Guid("BF94B71B-F2AF-4945-9D02-CB0168BC670A")> Public Interface INSAnalyzeNotify

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Each vote carries current and previous readings side by side in three forms: an Integer
    ''' signal with a Short adv value, an Integer OP value, and an enuSignals member.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, _
                    ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, _
                    ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, _
                    ByVal nPrevSignalEnum As enuSignals)

    ''' <summary>
    ''' tPatternInfo is an array passed ByRef, so the receiver gets the caller's array variable
    ''' itself.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

    Sub NotifyThrottle()

End Interface
