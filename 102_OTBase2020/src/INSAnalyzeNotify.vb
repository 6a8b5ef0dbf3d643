Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. NotifyVote passes each signal twice, as an Integer and as
''' enuSignals, with current and previous values side by side.
''' </summary>
<Guid("0BF23700-F898-4EE3-A3DD-9D0DF6FD5457")> _
Public Interface INSAnalyzeNotify

#Region "Properties"

    ''' <summary>
    ''' NotifyPattern takes tPatternInfo ByRef, so the listener may replace the caller's array.
    ''' NotifyThrottle carries no arguments.
    ''' </summary>
    ReadOnly Property Name() As String

#End Region

    ''' <summary>
    ''' Notifies of a Signal, Ranking and OpinionPower
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sProfile"></param>
    ''' <param name="sStrategy"></param>
    ''' <param name="nCurrentSignal"></param>
    ''' <param name="nCurrentAdv"></param>
    ''' <param name="nPreviousSignal"></param>
    ''' <param name="nPreviousAdv"></param>
    ''' <param name="nCurrentSignalOP"></param>
    ''' <param name="nPreviousSignalOP"></param>
    ''' <param name="nCurrentSignalEnum"></param>
    ''' <param name="nPrevSignalEnum"></param>
    ''' <remarks></remarks>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)

    ''' <summary>
    ''' Notifies of a Pattern Object
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <param name="sProfile"></param>
    ''' <param name="tPatternInfo"></param>
    ''' <remarks></remarks>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

    ''' <summary>
    ''' Informs that there is a backlog in the signal generation
    ''' </summary>
    ''' <remarks></remarks>
    Sub NotifyThrottle()

End Interface
