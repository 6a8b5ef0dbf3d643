Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Three white soldiers or black crows system. It tests three same-sign bodies with short shadows
''' and stepped opens and closes ending at bar l. Direct reads go back to l - 2.
''' </summary>
Public Class CSystemCNTSC
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Three Soldiers/Crows", "CNTSC", "Three white soldiers and three black crows candle patterns")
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
            
            ' sMsg goes to the filter, and its text is added to the log after the native info
            ' heading.
            sMsg = String.Empty
            
            Try
                sPrefix = "a Three White Soldiers/Black Crows Candle Pattern"
                            
                ' Gives Nothing if the handler catches. An exception the filter rejects reaches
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
            ' Fixed at 7, with afMaxParm unread. The start of the scan in RunSignals is set
            ' separately by its own + 4 offset. The value is 0 if the handler catches.
            WarmupPeriod = 7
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
            ' Scans from bar 0 through NumRec - 1. An empty series gives an end of -1 and no work.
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
        
        ' An inverted range exits before the arrays are read.
        If lEndRec < lStartRec Then Exit Sub
        
        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        
        ' The first bar tested is lStartRec + 4, so reads of l - 2 stay in range. Ranges under 5
        ' bars return no signals.
        For l = lStartRec + 4 To lEndRec
            'Get candle measurements
            modSystemSignals.CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                    sngBody0, sngBody1, sngBody2, sngBody3, sngBody4, _
                    sngUpper0, sngUpper1, sngUpper2, _
                    sngLower0, sngLower1, sngLower2, l)
            
        'Long: 3 consecutive white soldiers, each one opens within the previous body and with small
        '      or no upper shadows.  This is considered a bullish reversal. Must have increasing
        '      closes.
        If sngBody0 > 0 AndAlso sngBody1 > 0 AndAlso sngBody2 > 0 AndAlso _
            sngUpper0 < sngBody0 / 3 AndAlso sngUpper1 < sngBody1 / 3 AndAlso sngUpper2 < sngBody2 / 3 AndAlso _
            afClose(l) > afClose(l - 1) AndAlso _
            afClose(l - 1) > afClose(l - 2) AndAlso _
            afOpen(l) > afOpen(l - 1) AndAlso _
            afOpen(l - 1) > afOpen(l - 2) AndAlso _
            afOpen(l) < afClose(l - 1) AndAlso _
            afOpen(l - 1) < afClose(l - 2) Then
            
            ' Buy needs sngBody0 to sngBody2 above 0, each upper shadow strictly under a third of
            ' its body, and strictly rising closes and opens. Each open must also lie below the
            ' previous close. Example: a body of 0.9 allows an upper shadow under 0.3. Bars l-2
            ' open 10.0, close 11.0; l-1 open 10.5, close 11.6; l open 11.2, close 12.1. The sign
            ' tests run first under AndAlso.
            oSignals.AddSignal(enuSignals.enuSignalsLong, l)
        
        'Short: 3 Consecutive black crows, each one opening within the previous body and with small
        '       or no lower shadows.  Must have decresing closes.
        ElseIf sngBody0 < 0 AndAlso sngBody1 < 0 AndAlso sngBody2 < 0 AndAlso _
            sngLower0 < Math.Abs(sngBody0) / 3 AndAlso sngLower1 < Math.Abs(sngBody1) / 3 AndAlso sngLower2 < Math.Abs(sngBody2) / 3 AndAlso _
            afClose(l) < afClose(l - 1) AndAlso _
            afClose(l - 1) < afClose(l - 2) AndAlso _
            afOpen(l) < afOpen(l - 1) AndAlso _
            afOpen(l - 1) < afOpen(l - 2) AndAlso _
            afOpen(l) > afClose(l - 1) AndAlso _
            afOpen(l - 1) > afClose(l - 2) Then
            
            ' Short is reached only if Buy failed. The bodies here are negative, so Math.Abs turns
            ' the third-of-body limit on lower shadows into a positive number. Closes and opens
            ' must fall strictly, and each open must sit above the previous close.
            oSignals.AddSignal(enuSignals.enuSignalsShort, l)
        End If
          
        Next l
    End Sub
    
End Class
