Imports System
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports EldeLin

''' <summary>
''' Draws both legs of a pair-trader series in one panel. Any other series draws nothing.
''' </summary>
Public Class CPairTrader
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Pair Trader", "PAIR", "Both legs of a pair trading series")
        Call InitializeDisplaySettings(2, New String() {"Leg 1", "Leg 2"}, New Color() {Color.Blue, Color.Red})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub
    ''' <summary>
    ''' Plot stores the provider here and PlotEx reads it, so PlotEx depends on Plot having set it
    ''' first.
    ''' </summary>
    Private moDP As CNSDPBase

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sNativeInfo As String = String.Empty

        Try
            'cdouble our data provider so the data does not get flushed
            moDP = oDP

            'the real meat of the signal
            PlotEx(oIndicators, oPlot)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Sub PlotEx(ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase)
        Dim sNativeInfo As String = String.Empty

        Try
            'is this a pair tradeer symbol, just perform a return on this method
            '(in case the user was doing something like plotting these on a building block
            'chart)
            If Not (moDP.IsPairTrader) Then Exit Sub

            ' The graph manager measures label text, so the labels can be sized and placed.
            Dim oGM As EldeLin.IOTPicture = CType(oPlot.GraphManager, EldeLin.IOTPicture)

            Dim afValue1() As Single
            Dim afValue2() As Single
            Dim afValueHi() As Single
            Dim afValueLo() As Single
            Dim fMin As Single
            Dim D1 As Date
            Dim D2 As Date
            Dim fResult As Single
            Dim lCount As Integer

            ' The first and last dates of the chart's bars set the range each leg is read for.
            D1 = moDP.Date(0)
            D2 = moDP.Date(moDP.NumRec - 1)
            lCount = moDP.NumRec

            ' If either leg has no bars, nothing is drawn.
            If (moDP.PairDP1.NumRec = 0) OrElse (moDP.PairDP2.NumRec = 0) Then Exit Sub

            'we need to get the real signal values 
            OSUtility.CUtility.GetDataSetByDateRange(CType(moDP.PairDP1, EldeLin.CNSDPBase), D1, D2, afValue1)
            OSUtility.CUtility.GetDataSetByDateRange(CType(moDP.PairDP2, EldeLin.CNSDPBase), D1, D2, afValue2)

            ' The line names follow the two leg symbols.
            masLineName(0) = moDP.PairDP1.Symbol
            masLineName(1) = moDP.PairDP2.Symbol

            'MAKING SURE SCALES MATCH Y 

            'check validation, make sure both streams are the same length

            'Here is a little bit of a problem, if the length is not the same then the 
            'signals WILL be bad! I will leave the signals as bad however and let the
            'parent deal with it (let the user deal with it)
            If afValue1.Length <> afValue2.Length Then
                'the problem - afValues or afValue2 can overrun the arrays and cause a crash
                'should we give a crash or show only the indicators that can match
            End If

            'ok, now we must first resize afValue1 so both datastream sre the same length
            'we will use the high string to resize the low string
            fResult = System.Math.Abs(moDP.PairWeight2(moDP.NumRec - 1))

            ' The second leg is scaled by the absolute value of its weight at the last bar, one
            ' factor for every point. Example: weight -0.5 turns 40 into 20.
            For lCount = 0 To afValue2.Length - 1
                afValue2(lCount) *= fResult
            Next lCount

            'First the line
            afValueLo = oIndicators.indMinArray(0, moDP.NumRec, afValue1, afValue2)
            ' The element-wise minimum and maximum of both legs form one shared band. Both lines
            ' are drawn against it, so they share a Y scale.
            afValueHi = oIndicators.indMaxArray(0, moDP.NumRec, afValue1, afValue2)
            ' The lowest point is the Y position of both symbol labels. The second label's X is 1
            ' plus the first label's text width, so the labels sit side by side.
            fMin = oIndicators.indMin(0, moDP.NumRec, afValueLo)

            'Do the symbol 1
            oPlot.PlotFullIndicator(0, afValue1.Length - 1, afValue1, manLineColor(0), manLineStyle(0), manLineWidth(0), afValueLo, afValueHi)
            oPlot.PlotFullIndicator(0, afValue2.Length - 1, afValue2, manLineColor(1), manLineStyle(1), manLineWidth(1), afValueLo, afValueHi)
            oPlot.PlotFullScaleAuto(afValueLo, afValueHi)

            ' Now we need to add the name of the stock
            Call oPlot.PlotFullText(1, fMin, "-" & moDP.PairDP1.Symbol, afValueLo, afValueHi, oGM.TextWidth("-" & moDP.PairDP1.Symbol), oGM.TextHeight("-" & moDP.PairDP1.Symbol), manLineColor(0), Nothing, EldeLin.enuTextFormat.enuTextFormatLeft)

            'Now the second symbol
            Call oPlot.PlotFullText(CInt(1 + oGM.TextWidth("-" & moDP.PairDP1.Symbol)), fMin, "-" & moDP.PairDP2.Symbol, afValueLo, afValueHi, oGM.TextWidth("-" & moDP.PairDP2.Symbol), oGM.TextHeight("-" & moDP.PairDP2.Symbol), manLineColor(1), Nothing, EldeLin.enuTextFormat.enuTextFormatLeft)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

#Region " Helper Methods "

#End Region

#Region " Indicator Definition "

#End Region

End Class
