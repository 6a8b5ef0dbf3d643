Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Three methods system. It compares a reference body, sngBody4, against three smaller opposite
''' bodies, then checks a closing bar l. Bars back to l - 3 are read directly.
''' </summary>
Public Class CSystemCNTM
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Three Methods", "CNTM", "Rising/falling three methods candle pattern")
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
            
            ' sMsg is given to the filter, and its final text goes into the logged stack after the
            ' native info heading.
            sMsg = String.Empty
            
            Try
                sPrefix = "a Three Methods Candle Pattern"
                            
                ' Returns Nothing if the handler catches. Exceptions the filter declines are
                ' raised to the caller.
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
            ' A fixed 4, equal to the loop offset in RunSignals. It does not read afMaxParm. It is
            ' 0 only when the handler catches.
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
            ' Runs over bars 0 to NumRec - 1. An empty series gives an end of -1, so no bar is
            ' read.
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
        
        ' Starting at lStartRec + 4 keeps the deepest direct read, afClose(l - 3), at or after
        ' lStartRec + 1. Ranges under 5 bars yield nothing.
        For l = lStartRec + 4 To lEndRec
            'Get candle measurements
            modSystemSignals.CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                    sngBody0, sngBody1, sngBody2, sngBody3, sngBody4, _
                    sngUpper0, sngUpper1, sngUpper2, _
                    sngLower0, sngLower1, sngLower2, l)
            
        'Long: Open with a long white candle, next 3 have small black bodies with lower closes,
        '      then a white candle closes above the open of the previous candle.
        If sngBody0 > 0 AndAlso sngBody1 < 0 AndAlso _
            sngBody2 < 0 AndAlso sngBody3 < 0 AndAlso _
            sngBody4 > 0 AndAlso Math.Abs(sngBody3) < sngBody4 / 2 AndAlso _
            Math.Abs(sngBody2) < sngBody4 / 2 AndAlso Math.Abs(sngBody1) < sngBody4 / 2 AndAlso _
            afClose(l - 1) < afClose(l - 3) AndAlso afClose(l) > afOpen(l - 1) Then
            
            ' Buy needs sngBody0 and sngBody4 above 0 and sngBody1 to sngBody3 below 0. Each small
            ' body must be strictly under half of sngBody4 in size. Example: sngBody4 of 2.0 sets
            ' a limit of 1.0, so 0.8 passes and 1.0 fails. Only the close of l-1 is compared with
            ' the close of l-3, not each step. Bar l must close above the l-1 open. The sign tests
            ' come first under AndAlso.
            oSignals.AddSignal(enuSignals.enuSignalsLong, l)
        
        'Short: Open with a long black candle, next 3 have small white bodies with higher closes,
        '       then a black candle closes below the open of the previous candle.
        ElseIf sngBody0 < 0 AndAlso sngBody1 > 0 AndAlso _
            sngBody2 > 0 AndAlso sngBody3 > 0 AndAlso _
            sngBody4 < 0 AndAlso sngBody3 < Math.Abs(sngBody4) / 2 AndAlso _
            sngBody2 < Math.Abs(sngBody4) / 2 AndAlso sngBody1 < Math.Abs(sngBody4) / 2 AndAlso _
            afClose(l - 1) > afClose(l - 3) AndAlso afClose(l) < afOpen(l - 1) Then
            
            ' Short keeps the same layout. Here sngBody1 to sngBody3 are positive and compared
            ' directly, while sngBody4 is negative, so Math.Abs makes the half-size limit
            ' positive. ElseIf keeps a bar from getting both marks.
            oSignals.AddSignal(enuSignals.enuSignalsShort, l)
        End If
          
        Next l
    End Sub
End Class
