Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Trading system that signals on divergences between the close and the Chaikin oscillator, using
''' zig-zag points found on the oscillator. It keeps the base AdvisorText.
''' </summary>
Public Class CSystemCHAD
    Inherits CSystemBase        ' IMPORTANT: You need this, or create your own implementation if inheriting from CSystemXBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Chaikin Divergence", "CHAD", "Divergences between the close and the Chaikin oscillator")
        InitializeDisplaySettings(3, New String() {"Chaikin", "Connector", "Divergence"})
        InitializeParameters(2, New String() {"Top", "Bottom"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {0, 0})
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            ' Fixed warm-up of 32 records. afMaxParm is not read, so the parameters never change
            ' it.
            WarmupPeriod = 32

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub CreateSignals( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty

        Try

            ' This procedure generates buy/sell signals only

            ' The Signals object is used to store the (intermediate/final) results
            ' The Data object is passed for all data-relared info (price/volume, dates)
            ' The IndicatorLib Object is used to access to approved standard indicators and signals

            ' Do the signals & plot...
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs over the whole series, records 0 to NumRec - 1. An empty series gives lEndRec = -1, and
    ''' RunSignals returns at once.
    ''' </summary>
    Public Overrides Sub CreatePlot( _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase)

        ' This procedure generates buy/sell signals AND plots indicators
        ' It can also be used to generate custom signals that can be plotted by an AdvisorPlot...

        ' The Signals object is used to store the (intermediate/final) results
        ' The Data object is passed for all data-relared info (price/volume, dates)
        ' The IndicatorLib Object is used to access to approved standard indicators and signals
        ' The CHD_PlotLib oPlot object is used to access the plotting functions
        ' oPlot can also be Nothing if ONLY trading signals are needed !!!!

        Dim sNativeInfo As String = String.Empty

        Try

            ' Do the signals & plot...
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' Run theaytsu function
    Private Sub RunSignals( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                 ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase, _
                ByVal bPlot As Boolean)

        Dim lNumRec As Integer

        ' alTrendLine and alSigType are filled by indZigZagOld and read by GenericDivergence. The
        ' zig-zag runs from record 0 through lEndRec, whatever lStartRec is, with a fixed fZigZag
        ' of 25.
        Dim alTrendLine() As Integer, alSigType() As Integer
        Dim lTop, lBot, lStart As Integer
        Dim fSMSlow, fSMFast As Single
        Dim afChaik() As Single

        Dim afScale(2) As Single
        Dim asScaleNames(2) As String

        ' Get number of records 
        lNumRec = lEndRec - lStartRec + 1
        ' An empty or reversed range returns before any indicator is computed, so no signals are
        ' added.
        If lNumRec <= 0 Or lEndRec < 0 Or lEndRec < lStartRec Then Exit Sub

        ' Lets get some variable values, just for clarity
        lTop = CInt(mafParamValue(0))
        ' lTop and lBot are only passed on to GenericDivergence.
        lBot = CInt(mafParamValue(1))

        ' Zig Zag...
        Dim fZigZag As Single = 25

        ' Calculate Chaikin Index...
        If oIndicators.indChaikinOsc(0, lEndRec + 1, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afChaik) Then

            ' Build the technicals needed for divergence
            If oIndicators.indZigZagOld(0, CInt(lEndRec + 1), afChaik, afChaik, fZigZag, alTrendLine, alSigType) Then

                ' Find divergences
                GenericDivergence(lStartRec, lEndRec, lTop, lBot, alTrendLine, alSigType, oDP.ArrClose(), afChaik, _
                                    bPlot, afChaik, afChaik, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

                ' Plot also if necessary
                If bPlot Then

                    ' Get the plot range
                    lStart = GetStartIndex(afChaik)
                    ' fSMFast receives the minimum and fSMSlow the maximum of afChaik. The minimum
                    ' starts at lStartRec + lStart, the maximum at lStartRec.
                    fSMFast = oIndicators.indMin((lStartRec + lStart), (lNumRec - lStart), afChaik)
                    fSMSlow = oIndicators.indMax(lStartRec, lNumRec, afChaik)

                    ' Put together lowe thrshold, sm_index and high threshold for later autoscaling
                    afScale(0) = fSMFast : asScaleNames(0) = ""
                    ' There are no fixed levels: the scale is just the data range, with blank
                    ' names. The count 2 passed below must match.
                    afScale(1) = fSMSlow : asScaleNames(1) = ""

                    ' Draw scale and indicator
                    oPlot.PlotFullScaleCustom(2, afScale, asScaleNames, afChaik, afChaik, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                    oPlot.PlotFullIndicator((lStartRec + lStart), lEndRec, afChaik, manLineColor(0), manLineStyle(0), manLineWidth(0), afChaik, afChaik)

                    ' Draw the indicators signals 
                    oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afChaik, afChaik)

                End If

            End If

        End If

    End Sub


End Class
