Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Tasuki gap system. It marks Buy or Short on bar l, the last bar of the three-bar test in
''' RunSignals. RunSignals is Shared and reads no fields, so the same bars always give the same
''' marks.
''' </summary>
Public Class CSystemCNTAS
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Tasuki Gap", "CNTAS", "Tasuki gap candle pattern")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub


    '* FUNC: PROPERTY SystemAdvisorText
    '* PARM: 
    '*      
    '* RETN: String containing the user readable description of the system criteria for long and short positions.
    '*       Each plot command should write a seperate line.
    '* DESC: Returns a string containing the user readable description of the system criteria for long and short positions.
    '*       Called once after the clsSystem class is instantiated.
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sPrefix As String
            
            Dim sMsg As String
            
            ' sMsg is handed to the native exception filter. Whatever text it holds afterwards is
            ' appended to the logged stack under the native info heading.
            sMsg = String.Empty
            
            Try
                sPrefix = "a Tasuki Candle Pattern"
                            
                ' If the filter returns False, the exception passes to the caller. If it is caught
                ' and logged, the property returns Nothing.
                AdvisorText = sPrefix
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
        End Get
    End Property
    
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        '*****************************************************************************************
        '* FUNC: FUNCTION WarmupPeriod
        '* PARM: afMaxParm - an array of parameters comprising the individual parm values
        '*       as described by afMaxParameters in CreateSystemCollection
        '* RETN: Long containing the number of bars required to warmup prior to trading
        '* DESC: Returns a long containing the number of bars required to warmup prior to trading.
        '*       Typically this is the longest period of any indicator used in CreateSignals.
        '*       Called once before RunSignals is invoked.
        '*****************************************************************************************
        Dim sMsg As String
        
        sMsg = String.Empty
        
        Try
            ' Fixed at 4 to match the + 4 offset where the RunSignals loop starts. afMaxParm is
            ' not read. If the body is caught in the handler, the function returns 0.
            WarmupPeriod = 4
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function
    
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase)
        '*******************************************************************************************
        '* FUNC: SUB CreateSignals
        '* PARM: lStartRec - long containing the first record to analyze.
        '*       lEndRec - long containing the last record to analyze.
        '*       oDP - data provider class
        '*       oSignals - signals class to set buy/sell points
        '*       oIndicators - the library of indicators
        '* DESC: Analyzes records between the two record numbers for buy/sell signals.
        '*       Sets buy/sell points using the Signals class.
        '*******************************************************************************************
        Dim sMsg As String
        
        sMsg = String.Empty
        
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub
    
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        '*******************************************************************************************
        '* FUNC: SUB CreatePlot
        '* PARM: oDP - data provider class
        '*       oSignals - signals class returned by create signals
        '*       oIndicators - an array of indicator values to use for analysis
        '*       oPlot - the system plot class to recieve the indicator values
        '* DESC: Analyzes records between the two record numbers for buy/sell signals.
        '*       Sets buy/sell points using the Signals class.
        '*******************************************************************************************
        Dim sMsg As String
        
        sMsg = String.Empty
        
        Try
            ' Scans every bar from 0 to NumRec - 1, not a range given by the caller. With NumRec
            ' of 0 the end is -1, so RunSignals returns at once.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub
    
    
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                                            ByVal lEndRec As Integer, _
                                            ByVal oDP As CNSDPBase, _
                                            ByVal oSignals As CSignalsBase)
        Dim l As Integer
        Dim sngBody0 As Single
        Dim sngBody1 As Single
        Dim sngBody2 As Single
        Dim sngBody3 As Single
        Dim sngBody4 As Single
        Dim sngUpper0 As Single
        Dim sngUpper1 As Single
        Dim sngUpper2 As Single
        Dim sngLower0 As Single
        Dim sngLower1 As Single
        Dim sngLower2 As Single
        
        ' An inverted range returns before any price array is read.
        If lEndRec < lStartRec Then Exit Sub
        
        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        
        ' Starting 4 bars past lStartRec keeps the direct reads below, back to l - 2, at or after
        ' lStartRec + 2. A range of fewer than 5 bars runs no iterations.
        For l = lStartRec + 4 To lEndRec
            'Get candle measurements
            modSystemSignals.CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                    sngBody0, sngBody1, sngBody2, sngBody3, sngBody4, _
                    sngUpper0, sngUpper1, sngUpper2, _
                    sngLower0, sngLower1, sngLower2, l)
        
        'Long: Two white candles with a gap up between them, 3rd candle is black, opens within the
        '      body of the 2nd candle and closes below the low of the 2nd candle
        If sngBody2 > 0 And _
            sngBody1 > 0 And sngBody0 < 0 And _
            afHigh(l - 2) < afLow(l - 1) And _
            afOpen(l) > afOpen(l - 1) And _
            afOpen(l) < afClose(l - 1) And _
            afClose(l) < afLow(l - 1) Then
            
            ' Buy needs sngBody2 and sngBody1 above 0 and sngBody0 below 0. The high of l-2 must
            ' be under the low of l-1. Bar l must open strictly between the l-1 open and close and
            ' close under the l-1 low. Example: l-2 high 10.0; l-1 low 10.5, open 10.6, close
            ' 11.4; l opens 11.0, closes 10.3. Plain And evaluates every operand, and each index
            ' here is already in range.
            oSignals.AddSignal(enuSignals.enuSignalsLong, l)
            
        'Short: Two black candles with a gap down between them, 3rd candle is white, opens within the
        '       body of the 2nd candle and closes above the high of the 2nd candle
        ElseIf sngBody2 < 0 And _
            sngBody1 < 0 And _
            sngBody0 > 0 And _
            afLow(l - 2) > afHigh(l - 1) And _
            afOpen(l) < afOpen(l - 1) And _
            afOpen(l) > afClose(l - 1) And _
            afClose(l) > afHigh(l - 1) Then
            
            ' Because this is ElseIf, a bar that passed the Buy test is never also marked Short.
            ' This branch mirrors Buy: the low of l-2 is above the high of l-1, and bar l opens
            ' inside the l-1 body and closes above its high.
            oSignals.AddSignal(enuSignals.enuSignalsShort, l)
            
            End If
          
        Next l
    End Sub
End Class
