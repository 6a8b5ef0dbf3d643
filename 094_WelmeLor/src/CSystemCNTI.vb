Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Three inside system. It marks a harami followed by a confirming close on bar l. RunSignals is
''' Shared, so CreateSignals and CreatePlot differ only in the range they pass.
''' </summary>
Public Class CSystemCNTI
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Three Inside", "CNTI", "Three inside up/down candle pattern")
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
            
            ' sMsg starts empty and is passed to the filter. Any text the filter leaves in it is
            ' added to the logged stack.
            sMsg = String.Empty
            
            Try
                sPrefix = "a Three Inside Candle Pattern"
                            
                ' A caught exception leaves this as Nothing. An exception the filter rejects
                ' passes to the caller unlogged.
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
            ' Always 4, the same offset RunSignals adds to lStartRec. The afMaxParm values do not
            ' change it. It returns 0 only if the handler catches.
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
            ' Covers the whole series from bar 0. NumRec of 0 makes the end -1, and RunSignals
            ' exits before reading arrays.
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
        
        ' Guards an inverted range before the arrays are fetched.
        If lEndRec < lStartRec Then Exit Sub
        
        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        
        ' The first bar tested is lStartRec + 4, so reads at l - 2 stay inside the range. If fewer
        ' than 5 bars are given, no signal is produced.
        For l = lStartRec + 4 To lEndRec
            'Get candle measurements
            modSystemSignals.CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                    sngBody0, sngBody1, sngBody2, sngBody3, sngBody4, _
                    sngUpper0, sngUpper1, sngUpper2, _
                    sngLower0, sngLower1, sngLower2, l)
            
        'Long:  A black candle followed by a white candle within its body to form a bullish harami,
        '       then a white candle that closes higher as the bulls are taking control.
        If sngBody2 < 0 AndAlso _
            sngBody1 > 0 AndAlso sngBody0 > 0 AndAlso _
            afOpen(l - 2) > afClose(l - 1) AndAlso _
            afClose(l - 2) < afOpen(l - 1) AndAlso _
            afClose(l) > afClose(l - 1) Then
            
            ' Buy needs sngBody2 below 0, then sngBody1 and sngBody0 above 0. The l-1 open and
            ' close must lie strictly inside the l-2 open and close, and bar l must close above
            ' the l-1 close. The limits are strict, so an l-1 close equal to the l-2 open fails.
            ' Example: l-2 open 12.0, close 10.0; l-1 open 10.5, close 11.5; l close 12.0. AndAlso
            ' stops at the first false sign test.
            oSignals.AddSignal(enuSignals.enuSignalsLong, l)
        
        'Short: A white candle followed by a black candle within its body to form a bearish harami,
        '       then a black candle that closes lower as the bears are taking control.
        ElseIf sngBody2 > 0 AndAlso sngBody1 < 0 AndAlso sngBody0 < 0 AndAlso _
            afOpen(l - 2) < afClose(l - 1) AndAlso afClose(l - 2) > afOpen(l - 1) AndAlso _
            afClose(l) < afClose(l - 1) Then
            
            ' This is reached only when Buy failed, so each bar gets at most one mark. Short
            ' mirrors the harami test with the signs reversed and needs the bar l close under the
            ' l-1 close.
            oSignals.AddSignal(enuSignals.enuSignalsShort, l)
        End If
        
        
        Next l
    End Sub
End Class
