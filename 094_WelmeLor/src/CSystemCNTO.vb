Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Three outside system. It marks an engulfing pair followed by a close beyond it on bar l.
''' RunSignals is Shared and keeps no state between calls.
''' </summary>
Public Class CSystemCNTO
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Three Outside", "CNTO", "Three outside up/down candle pattern")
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
            
            ' The filter receives sMsg. Its text after the filter is appended to the log entry's
            ' stack.
            sMsg = String.Empty
            
            Try
                sPrefix = "a Three Outside Candle Pattern"
                            
                ' A handled exception returns Nothing. One the filter does not accept goes on to
                ' the caller.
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
            ' Returns 4, matching the + 4 at the start of the RunSignals loop. afMaxParm has no
            ' effect. The value is 0 if the handler catches.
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
            ' Always scans from bar 0 to the last record. NumRec of 0 gives -1 and an immediate
            ' return.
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
        
        ' An inverted range exits before the price arrays are fetched.
        If lEndRec < lStartRec Then Exit Sub
        
        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        
        ' The + 4 start keeps reads of l - 2 inside the range. Fewer than 5 bars means no
        ' iterations.
        For l = lStartRec + 4 To lEndRec
            'Get candle measurements
            modSystemSignals.CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                    sngBody0, sngBody1, sngBody2, sngBody3, sngBody4, _
                    sngUpper0, sngUpper1, sngUpper2, _
                    sngLower0, sngLower1, sngLower2, l)
            
        'Long:  A black candle engulfed by a white candle, then a white candle that closes higher,
        '       signifying a downward trend reversal.
        If sngBody2 < 0 AndAlso sngBody1 > 0 AndAlso sngBody0 > 0 AndAlso _
            afOpen(l - 2) < afClose(l - 1) AndAlso _
            afClose(l - 2) > afOpen(l - 1) AndAlso _
            afClose(l) > afClose(l - 1) Then
            
            ' Buy needs sngBody2 below 0 and sngBody1 and sngBody0 above 0. The l-1 open must be
            ' under the l-2 close, and the l-1 close above the l-2 open, so the l-1 body strictly
            ' covers the l-2 body. Bar l must then close above the l-1 close. Example: l-2 open
            ' 11.0, close 10.5; l-1 open 10.2, close 11.3; l close 11.6.
            oSignals.AddSignal(enuSignals.enuSignalsLong, l)
        
        'Short: A white candle engulfed by a black candle, then a black candle that closes lower,
        '       signifying a downwart trend
        ElseIf sngBody2 > 0 AndAlso sngBody1 < 0 AndAlso sngBody0 < 0 AndAlso _
            afOpen(l - 2) > afClose(l - 1) AndAlso _
            afClose(l - 2) < afOpen(l - 1) AndAlso _
            afClose(l) < afClose(l - 1) Then
            
            ' This is tested only after Buy fails, so a bar carries one mark at most. Short
            ' reverses every sign and inequality and needs the bar l close under the l-1 close.
            oSignals.AddSignal(enuSignals.enuSignalsShort, l)
        End If
          
        Next l
    End Sub
End Class
