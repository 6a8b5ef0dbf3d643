' Five candlestick-pattern systems, each scanning the data provider's open, high, low and close
' arrays and adding long or short signals at bars whose shape matches a pattern. Every class
' follows the same path. CreateSignals passes the host's record range, and CreatePlot passes the
' whole series, to a private shared RunSignals. RunSignals asks
' modSystemSignals.CandleMeasurements for body and wick sizes at each bar and tests them.
' WarmupPeriod returns 4 to match RunSignals starting four bars after the range start, and each
' overridden member wraps its work in a filtered catch that logs native exception details.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports EldeLin.enuSignals

''' <summary>
''' Finds an inverted hammer (long) or shooting star (short) at one bar, judged against the prior
''' bar's body. The class keeps no state between calls, because RunSignals is shared and works only
''' on its arguments.
''' </summary>
Public Class CSystemCNIHM
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        ' Registers the system as a pattern with zero display settings and zero parameters, so
        ' neither WarmupPeriod nor RunSignals has any parameter value to read.
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Inverted Hammer/Shooting Star", "CNIHM", "Inverted hammer and shooting star candle patterns")
        InitializeDisplaySettings(0)
        ' The count 0 agrees with the three empty arrays of names, types and defaults.
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            ' FilterNativeException runs as the filter before the stack unwinds, and the exception
            ' is caught and logged only when it returns True; otherwise it passes to the caller.
            ' If it is caught, the getter ends without a Return and so yields Nothing.
            Try
                Return "an Inverted Hammer Candle Pattern"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Four bars of history match RunSignals starting at lStartRec + 4, where its
            ' measurements reach back to bar i - 4. afMaxParm is not read because the system has
            ' no parameters.
            WarmupPeriod = 4
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The host's range is passed through unchanged, signals go straight into oSignals, and
            ' oIndicators is not used.
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The plot pass scans every record from 0 to NumRec - 1. With NumRec of 0 the end is
            ' -1, which RunSignals rejects before touching any array; oPlot is not drawn on here.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the price arrays and measurements on each call, so a second call over an overlapping
    ''' range calls AddSignal again for the same bars.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        ' Recipes 
        ' Look for an upper wick that is at least three times longer than the candle's body,
        ' a lower wick shorter than half of the body, and a body smaller than half of the
        ' prior body. After a bearish bar this is a buy, after a bullish bar
        ' (shooting star) a sell.
        If lEndRec < lStartRec Then Exit Sub
        ' All four arrays are indexed by record number, the same i that is passed to
        ' CandleMeasurements.
        Dim aClose() As Single = oDP.ArrClose()
        Dim aOpen() As Single = oDP.ArrOpen()
        Dim aHigh() As Single = oDP.ArrHigh()
        Dim aLow() As Single = oDP.ArrLow()
        Dim fCurBody As Single
        Dim fPriorBody As Single
        Dim fPrior2Body As Single
        Dim fPrior3Body As Single
        Dim fPrior4Body As Single
        Dim fCurUpperWick As Single
        Dim fPriorUpperWick As Single
        Dim fPrior2UpperWick As Single
        Dim fCurLowerWick As Single
        Dim fPriorLowerWick As Single
        Dim fPrior2LowerWick As Single
        Dim i As Integer
        ' Starting four bars in keeps i - 4 no lower than lStartRec. If the range holds fewer than
        ' five records, the loop body never runs.
        For i = lStartRec + 4 To lEndRec
            ' Body and wick sizes for bar i and up to four bars before it come back through the
            ' variables passed here, and the tests below read them only after this call for the
            ' same i.
            Call modSystemSignals.CandleMeasurements(aOpen, aClose, aHigh, aLow, fCurBody, fPriorBody, fPrior2Body, fPrior3Body, fPrior4Body, fCurUpperWick, fPriorUpperWick, fPrior2UpperWick, fCurLowerWick, fPriorLowerWick, fPrior2LowerWick, i)
            ' Long case example: fPriorBody -0.6, fCurBody 0.2, fCurUpperWick 0.9 and
            ' fCurLowerWick 0.05. Then 0.9 > 0.6, 0.05 < 0.1 and 0.2 < 0.3 all hold, and since the
            ' body is positive, IIf picks aClose(i), so the prior close must lie above it. CSng is
            ' required because IIf returns Object under Option Strict, and IIf evaluates both
            ' prices either way.
            If fPriorBody < 0 AndAlso (fCurUpperWick > (3 * Math.Abs(fCurBody))) AndAlso (fCurLowerWick < (Math.Abs(fCurBody) / 2)) AndAlso Math.Abs(fCurBody) < Math.Abs(fPriorBody) / 2 AndAlso aClose(i - 1) > CSng(IIf(fCurBody > 0, aClose(i), aOpen(i))) Then
                oSignals.AddSignal(enuSignalsLong, i)
            ElseIf fPriorBody > 0 AndAlso (fCurUpperWick > (3 * Math.Abs(fCurBody))) AndAlso (fCurLowerWick < (Math.Abs(fCurBody) / 2)) AndAlso Math.Abs(fCurBody) < Math.Abs(fPriorBody) / 2 AndAlso aClose(i - 1) < CSng(IIf(fCurBody < 0, aClose(i), aOpen(i))) Then
                oSignals.AddSignal(enuSignalsShort, i)
            End If
        Next i
    End Sub
End Class

''' <summary>
''' Finds a kicking pattern: two bars of opposite sign with wicks shorter than their bodies, the
''' second opening beyond the first bar's open.
''' </summary>
Public Class CSystemCNKCK
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        ' The short name given here is the system's identifier; the long text is its description.
        InitializeDescription("Kicking", "CNKCK", "Kicking candle pattern")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return "a Kicking Candle Pattern"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only bars i - 1 and i are tested, but the loop still starts four bars in, so this
            ' stays 4 to match.
            WarmupPeriod = 4
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Same hand-off as the other systems in this file: the range goes to RunSignals
            ' unchanged.
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Full-series pass; an empty series ends at -1 and RunSignals exits at once.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        ' Recipes 
        'ID a Kicking Candle Pattern - a two-bar event..
        'if today's marubozu-like candle is opposite of yesterday's, and opens
        ' past yesterday's open...
        If lEndRec < lStartRec Then Exit Sub
        Dim aClose() As Single = oDP.ArrClose()
        Dim aOpen() As Single = oDP.ArrOpen()
        Dim aHigh() As Single = oDP.ArrHigh()
        Dim aLow() As Single = oDP.ArrLow()
        Dim fCurBody As Single
        Dim fPriorBody As Single
        Dim fPrior2Body As Single
        Dim fPrior3Body As Single
        Dim fPrior4Body As Single
        Dim fCurUpperWick As Single
        Dim fPriorUpperWick As Single
        Dim fPrior2UpperWick As Single
        Dim fCurLowerWick As Single
        Dim fPriorLowerWick As Single
        Dim fPrior2LowerWick As Single
        Dim i As Integer
        ' The first bar tested is lStartRec + 4, even though the pattern itself needs only the bar
        ' before i.
        For i = lStartRec + 4 To lEndRec
            Call modSystemSignals.CandleMeasurements(aOpen, aClose, aHigh, aLow, fCurBody, fPriorBody, fPrior2Body, fPrior3Body, fPrior4Body, fCurUpperWick, fPriorUpperWick, fPrior2UpperWick, fCurLowerWick, fPriorLowerWick, fPrior2LowerWick, i)
            ' Long case example: fPriorBody -1.0 with wicks 0.2 and 0.3, and fCurBody 1.2 with
            ' wicks 0.1 and 0.1. With aOpen(i) 10.5 against aOpen(i - 1) 10.0 every test passes.
            ' The current body is compared directly because it is already known to be positive.
            If fPriorBody < 0 AndAlso fCurBody > 0 AndAlso fCurUpperWick < fCurBody AndAlso fCurLowerWick < fCurBody AndAlso (aOpen(i) - aOpen(i - 1)) > 0 AndAlso fPriorUpperWick < Math.Abs(fPriorBody) AndAlso fPriorLowerWick < Math.Abs(fPriorBody) Then
                oSignals.AddSignal(enuSignalsLong, i)
            ElseIf fPriorBody > 0 AndAlso fCurBody < 0 AndAlso fPriorUpperWick < fPriorBody AndAlso fPriorLowerWick < fPriorBody AndAlso (aOpen(i) - aOpen(i - 1)) < 0 AndAlso fCurUpperWick < Math.Abs(fCurBody) AndAlso fCurLowerWick < Math.Abs(fCurBody) Then
                oSignals.AddSignal(enuSignalsShort, i)
            End If
        Next i
    End Sub
End Class

''' <summary>
''' Finds a morning star (long) or evening star (short) over bars i - 2 to i: a large first body, a
''' middle body under a third of it, and a last bar closing more than half of the first body beyond
''' the first close.
''' </summary>
Public Class CSystemCNMES
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Morning/Evening Star", "CNMES", "Morning star and evening star candle patterns")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Text the host can show for a signal from this system; the getter returns Nothing
                ' only if the filtered catch handles an exception.
                Return "a Morning/Evening Star Candle Pattern"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' The pattern spans three bars, well inside the four-bar warmup.
            WarmupPeriod = 4
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Plots over every record, the same as each sibling system.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        ' Recipes 
        ' MES are bearish for tops, bullish for bottoms
        ' The Evening/Morning Star formation consists of three candles.
        ' A Bullish Morning Star: the first candle is black, the second candle has a small body
        '   below the first close, and the third candle is white, closing above the midpoint
        '   of the first candle's body.
        ' A Bearish Evening Star: the first candle is white, the second candle has a small body
        '   above the first close, and the third candle is black, closing below the midpoint
        '   of the first candle's body.
        If lEndRec < lStartRec Then Exit Sub
        Dim aClose() As Single = oDP.ArrClose()
        Dim aOpen() As Single = oDP.ArrOpen()
        Dim aHigh() As Single = oDP.ArrHigh()
        Dim aLow() As Single = oDP.ArrLow()
        Dim fCurBody As Single
        Dim fPriorBody As Single
        Dim fPrior2Body As Single
        Dim fPrior3Body As Single
        Dim fPrior4Body As Single
        Dim fCurUpperWick As Single
        Dim fPriorUpperWick As Single
        Dim fPrior2UpperWick As Single
        Dim fCurLowerWick As Single
        Dim fPriorLowerWick As Single
        Dim fPrior2LowerWick As Single
        Dim i As Integer
        ' i - 2 is the first candle of the star, i - 1 the small middle candle and i the
        ' confirming one.
        For i = lStartRec + 4 To lEndRec
            Call modSystemSignals.CandleMeasurements(aOpen, aClose, aHigh, aLow, fCurBody, fPriorBody, fPrior2Body, fPrior3Body, fPrior4Body, fCurUpperWick, fPriorUpperWick, fPrior2UpperWick, fCurLowerWick, fPriorLowerWick, fPrior2LowerWick, i)
            ' Long case example: fPrior2Body -3 and aClose(i - 2) 20. The middle body must be
            ' under 1 in size and lie below 20 at the price IIf picks, and aClose(i) must exceed
            ' 20 + 1.5 = 21.5 with a positive current body.
            If (fPrior2Body < 0 AndAlso fCurBody > 0 AndAlso aClose(i - 2) > CSng(IIf(fPriorBody > 0, aClose(i - 1), aOpen(i - 1))) AndAlso Math.Abs(fPriorBody) < CSng(Math.Abs(fPrior2Body) / 3) AndAlso aClose(i) > (aClose(i - 2) + (Math.Abs(fPrior2Body) / 2))) Then 'bullish MES
                oSignals.AddSignal(enuSignalsLong, i)
            ElseIf (fPrior2Body > 0 AndAlso fCurBody < 0 AndAlso aClose(i - 2) < CSng(IIf(fPriorBody < 0, aClose(i - 1), aOpen(i - 1))) AndAlso Math.Abs(fPriorBody) < CSng(Math.Abs(fPrior2Body) / 3) AndAlso aClose(i) < (aClose(i - 2) - (Math.Abs(fPrior2Body) / 2))) Then 'bearish MES
                oSignals.AddSignal(enuSignalsShort, i)
            End If
        Next i
    End Sub
End Class

''' <summary>
''' Finds a piercing line (long) or dark cloud cover (short) on bars i - 1 and i: a gap open past
''' the prior bar's low or high, and a close inside the prior body beyond its halfway point.
''' </summary>
Public Class CSystemCNPL
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Piercing Line/Dark Cloud", "CNPL", "Piercing line and dark cloud cover candle patterns")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Advisor text for this pattern; it does not depend on which of the two cases
                ' fired.
                Return "a Piercing Line/Dark Cloud Candle Pattern"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Two bars are tested; the 4 keeps pace with the loop start.
            WarmupPeriod = 4
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Whole series, so signals from an earlier CreateSignals range are added to oSignals
            ' again for the plot.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        ' Recipes 
        ' Piercing Line (Bullish Bottom) / Dark Cloud Cover (Bearish Top)
        ' Bullish: In the Piercing Line formation, the first candle is bearish. 
        '   In the second candle, the bar must gap below the low of the prior black candle 
        '   before closing up at least half of the way up into the black body of the 
        '   first candle, with a small upper wick. The close indicates Buy.
        ' Bearish: In the Dark Cloud Cover formation, the first candle is bullish (or white)
        '   and the second gaps above its high, but closes below the center 
        '   of the white body of the first candle with a small lower wick, creating a Bearish signal.
        If lEndRec < lStartRec Then Exit Sub
        Dim aClose() As Single = oDP.ArrClose()
        Dim aOpen() As Single = oDP.ArrOpen()
        Dim aHigh() As Single = oDP.ArrHigh()
        Dim aLow() As Single = oDP.ArrLow()
        Dim fCurBody As Single
        Dim fPriorBody As Single
        Dim fPrior2Body As Single
        Dim fPrior3Body As Single
        Dim fPrior4Body As Single
        Dim fCurUpperWick As Single
        Dim fPriorUpperWick As Single
        Dim fPrior2UpperWick As Single
        Dim fCurLowerWick As Single
        Dim fPriorLowerWick As Single
        Dim fPrior2LowerWick As Single
        Dim i As Integer
        ' Bars before lStartRec + 4 are never tested, even though the pattern needs only one
        ' earlier bar.
        For i = lStartRec + 4 To lEndRec
            Call modSystemSignals.CandleMeasurements(aOpen, aClose, aHigh, aLow, fCurBody, fPriorBody, fPrior2Body, fPrior3Body, fPrior4Body, fCurUpperWick, fPriorUpperWick, fPrior2UpperWick, fCurLowerWick, fPriorLowerWick, fPrior2LowerWick, i)
            ' Long case example: aOpen(i - 1) 50, fPriorBody -4 and aLow(i - 1) 45. The open must
            ' be under 45, and the close must land strictly between 50 + (-4 / 2) = 48 and 50.
            ' With a current body of 2, the upper wick must stay under 0.6.
            If (fPriorBody < 0 AndAlso fCurBody > 0 AndAlso aOpen(i) < aLow(i - 1) AndAlso aClose(i) > (aOpen(i - 1) + (fPriorBody / 2)) AndAlso aClose(i) < aOpen(i - 1)) AndAlso fCurUpperWick < (0.3 * Math.Abs(fCurBody)) Then 'bullish PL
                oSignals.AddSignal(enuSignalsLong, i)
            ElseIf (fPriorBody > 0 AndAlso fCurBody < 0 AndAlso aOpen(i) > aHigh(i - 1) AndAlso aClose(i) < (aOpen(i - 1) + (fPriorBody / 2)) AndAlso aClose(i) > aOpen(i - 1)) AndAlso fCurLowerWick < (0.3 * Math.Abs(fCurBody)) Then 'bearish DC
                oSignals.AddSignal(enuSignalsShort, i)
            End If
        Next i
    End Sub
End Class

''' <summary>
''' Finds a stick sandwich (long) using bars i - 4 to i, or side-by-side white lines (short) using
''' bars i - 2 to i. In both cases "nearly equal" closes are measured as a fraction of the larger
''' body.
''' </summary>
Public Class CSystemCNSSS
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Stick Sandwich", "CNSSS", "Stick sandwich and side-by-side white lines candle patterns")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The advisor text names both patterns because either branch can produce a signal.
                Return "a Stick Sandwich/Side by Side White Lines Candle Pattern"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Here 4 is exactly the long test's lookback, since it compares aClose(i - 3) with
            ' aClose(i - 4).
            WarmupPeriod = 4
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The host's range goes to RunSignals as is.
            RunSignals(lStartRec, lEndRec, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        ' Recipes 
        ' Stick Sandwich (Bullish) / Side by Side White Lines (Bearish) Candle Pattern
        ' Bullish Formation (Long)
        ' Three candles: black, white, black. The prior white candle's low stays above
        '   the close of the first black candle, and the closes of the two black candles
        '   are nearly equal.
        ' Bearish Formation (Short)
        ' Two white candles of similar size whose closes are nearly equal, the second
        '   following a close lower than the candle before it.
        If lEndRec < lStartRec Then Exit Sub
        Dim aClose() As Single = oDP.ArrClose()
        Dim aOpen() As Single = oDP.ArrOpen()
        Dim aHigh() As Single = oDP.ArrHigh()
        Dim aLow() As Single = oDP.ArrLow()
        Dim fCurBody As Single
        Dim fPriorBody As Single
        Dim fPrior2Body As Single
        Dim fPrior3Body As Single
        Dim fPrior4Body As Single
        Dim fCurUpperWick As Single
        Dim fPriorUpperWick As Single
        Dim fPrior2UpperWick As Single
        Dim fCurLowerWick As Single
        Dim fPriorLowerWick As Single
        Dim fPrior2LowerWick As Single
        Dim i As Integer
        ' This is the one system here that reads bar i - 4 directly, so the four-bar start is what
        ' keeps aClose(i - 4) in range at the first tested bar.
        For i = lStartRec + 4 To lEndRec
            Call modSystemSignals.CandleMeasurements(aOpen, aClose, aHigh, aLow, fCurBody, fPriorBody, fPrior2Body, fPrior3Body, fPrior4Body, fCurUpperWick, fPriorUpperWick, fPrior2UpperWick, fCurLowerWick, fPriorLowerWick, fPrior2LowerWick, i)
            ' Long case example: fPrior2Body -2 and fCurBody -1.6 give a tolerance of the larger
            ' size, 2, divided by 8, which is 0.25, so aClose(i - 2) and aClose(i) must differ by
            ' less than that. Bar i - 1 must have a positive body with its low above aClose(i -
            ' 2), and aClose(i - 3) must be below aClose(i - 4).
            If (fCurBody < 0 AndAlso fPriorBody > 0 AndAlso fPrior2Body < 0 AndAlso aClose(i - 3) < aClose(i - 4) AndAlso aLow(i - 1) > aClose(i - 2) AndAlso Math.Abs(aClose(i - 2) - aClose(i)) < (CSng(IIf(Math.Abs(fPrior2Body) > Math.Abs(fCurBody), Math.Abs(fPrior2Body), Math.Abs(fCurBody))) / 8)) Then 'bullish SSS
                oSignals.AddSignal(enuSignalsLong, i)
            ElseIf (fCurBody > 0 AndAlso fPriorBody > 0 AndAlso aClose(i - 2) > aClose(i - 1) AndAlso Math.Abs(aClose(i) - aClose(i - 1)) < (CSng(IIf(fCurBody > fPriorBody, fCurBody, fPriorBody)) / 5)) AndAlso fCurBody < (2 * fPriorBody) AndAlso (fPriorBody < 2 * fCurBody) Then 'bearish SBSWL
                oSignals.AddSignal(enuSignalsShort, i)
            End If
        Next i
    End Sub
End Class
