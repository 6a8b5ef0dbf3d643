' Wraps the indicator library's minus and plus directional index computations as two single-line
' oscillator indicators with matching structure, each fed highs, lows and closes. Each constructor
' registers one line, red -DI or green +DI, and an integer period that defaults to 14 and is shown
' and optimized over 2 to 200 in steps of 1. ValidParameters refuses periods below 2. Plot
' computes the series and draws it from the period's bar onward, and GetEntryFilterData computes
' it again and hands out two independent copies. All three read the period through
' ParameterValue(0), and an exception accepted by FilterNativeException is logged and swallowed.
Imports EldeLin

''' <summary>
''' Minus directional index from highs, lows and closes. The period in parameter 0 must be at least
''' 2.
''' </summary>
Public Class CDirectionalIndexMinus
    Inherits CIndicatorBase

    ''' <summary>
    ''' Lower bounds of 2 for display and optimization keep the offered periods inside what
    ''' ValidParameters accepts.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Directional Index Minus", "DI_MINUS", "Minus directional index")
        Call InitializeDisplaySettings(1, New String() {"-DI"}, New Color() {Color.Red})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Periods below 2 are rejected with a message and False.
            If ParameterValue(0) >= 2 Then
                ValidParameters = True
            Else
                sErrorDescription = "Periods cannot be less than two."
                ValidParameters = False
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Computes the minus index over indices 0 to NumRec - 1 and draws it only when the library
    ''' reports success. Nothing is drawn otherwise.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeStackInfo As String = String.Empty

        Dim nARPPeriod As Integer
        Dim afDirectionalIndex() As Single

        Try
            ' The parameter is held as an Integer because it both sets the indicator length and
            ' becomes the first bar drawn.
            nARPPeriod = ParameterValue(0)
            With oDP
                ' Called with the last index, NumRec - 1, while drawing starts at bar nARPPeriod
                ' rather than 0.
                If oIndicators.indDirectionalIndexMinus(0, .NumRec - 1, nARPPeriod, .ArrHigh, .ArrLow, .ArrClose, afDirectionalIndex) = True Then
                    ' Bars before the period are left undrawn. For example, with 14 periods and
                    ' 100 records, bars 14 through 99 appear.
                    oPlot.PlotFullIndicator(nARPPeriod, .NumRec - 1, afDirectionalIndex, manLineColor(0), LineStyle(0), LineWidth(0), afDirectionalIndex, afDirectionalIndex)
                    oPlot.PlotFullScaleAuto(afDirectionalIndex, afDirectionalIndex)
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the library's success flag and fills both outputs with clones of one computed
    ''' minus-index series.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Dim afValues() As Single

        Try
            Dim bRV As Boolean
            Dim nPeriod As Integer

            nPeriod = ParameterValue(0)
            With oDP
                bRV = oIndicators.indDirectionalIndexMinus(0, .NumRec - 1, nPeriod, .ArrHigh, .ArrLow, .ArrClose, afValues)
            End With

            ' Clone gives long and short separate arrays, so either can change without touching
            ' the other. bSeperateArrays False still marks them as one series for both sides.
            afLongIndicator = CType(afValues.Clone(), Single())
            ' Cloning happens before bRV is checked, so afValues has to be an array even when the
            ' library reports failure. If it is Nothing, Clone raises an exception that goes to
            ' the filtered Catch below.
            afShortIndicator = CType(afValues.Clone(), Single())
            bSeperateArrays = False

            ' The indicator result passes through unchanged. An exception caught below leaves the
            ' default of False.
            Return bRV

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

End Class


''' <summary>
''' Plus directional index, with the same period rule, ranges and outputs as CDirectionalIndexMinus.
''' </summary>
Public Class CDirectionalIndexPlus
    Inherits CIndicatorBase

    ''' <summary>
    ''' Same setup as the minus class, apart from the names and the green line colour.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Directional Index Plus", "DI_PLUS", "Plus directional index")
        Call InitializeDisplaySettings(1, New String() {"+DI"}, New Color() {Color.Green})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' A period of 1 sets the message and returns False, while 2 or the default 14 returns
            ' True.
            If ParameterValue(0) >= 2 Then
                ValidParameters = True
            Else
                sErrorDescription = "Periods cannot be less than two."
                ValidParameters = False
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors the minus Plot: it calls the plus index on the same highs, lows and closes and draws
    ''' only on success.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeStackInfo As String = String.Empty

        Dim nARPPeriod As Integer
        Dim afDirectionalIndex() As Single

        Try
            nARPPeriod = ParameterValue(0)
            With oDP
                ' Same ranges as the minus index: last index NumRec - 1, with drawing from bar
                ' nARPPeriod.
                If oIndicators.indDirectionalIndexPlus(0, .NumRec - 1, nARPPeriod, .ArrHigh, .ArrLow, .ArrClose, afDirectionalIndex) = True Then
                    ' With the default of 14 periods, drawing runs from bar 14 to the last record,
                    ' and earlier bars stay blank.
                    oPlot.PlotFullIndicator(nARPPeriod, .NumRec - 1, afDirectionalIndex, manLineColor(0), LineStyle(0), LineWidth(0), afDirectionalIndex, afDirectionalIndex)
                    oPlot.PlotFullScaleAuto(afDirectionalIndex, afDirectionalIndex)
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Computes the plus index and returns the library's flag, with the long and short outputs both
    ''' filled from one result.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Dim afValues() As Single

        Try
            Dim bRV As Boolean
            Dim nPeriod As Integer

            nPeriod = ParameterValue(0)
            With oDP
                ' The period is read fresh on each call, so a change to parameter 0 since the last
                ' Plot takes effect in the filter data.
                bRV = oIndicators.indDirectionalIndexPlus(0, .NumRec - 1, nPeriod, .ArrHigh, .ArrLow, .ArrClose, afValues)
            End With

            ' Separate copies here too, so the long and short filters can be changed
            ' independently.
            afLongIndicator = CType(afValues.Clone(), Single())
            ' As in the minus class, afValues must not be Nothing at this point, even after a
            ' failed computation, or the Clone calls throw into the Catch below.
            afShortIndicator = CType(afValues.Clone(), Single())
            ' False tells the caller that the two arrays carry the same series, even though they
            ' are distinct objects.
            bSeperateArrays = False

            ' A False from the library reaches the caller here, with both copies already assigned.
            Return bRV

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

End Class
