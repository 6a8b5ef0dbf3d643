' Finds divergences between the close and the CCI. RunSignals computes the CCI and finds its
' turning points with a fixed 25 percent zig-zag. It passes the peak and valley lists to
' GenericDivergence, which adds the signals and, when plotting, takes line settings from line
' index 1. CreateSignals runs this without drawing over the caller's range, while CreatePlot runs
' it over all records and also draws the CCI with its scale. The low and high level parameters
' reach GenericDivergence as the slope tolerances for the indicator and for the close.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CSystemCCID
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("CCI Divergence", "CCID", "Divergences between the close and the CCI")
        InitializeDisplaySettings(3, New String() {"CCI", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Low Level", "High Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 0, 0})
    End Sub

    ''*************************************************************************************************
    ''* WarmupPeriod
    ''*
    ''* Purpose: Returns the system warmup period for the specified set of parameters
    ''* Parameters: maxParm()  - Max/Min numeric values for parameters
    ''* Returns: Warmup period
    ''*************************************************************************************************

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Twice the largest period: 14 gives 28. CInt rounds first, so 14.6 gives 15 × 2 = 30.
            WarmupPeriod = CInt(afMaxParm(0)) * 2

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            ' Only exceptions accepted by FilterNativeException are caught and logged; the
            ' function then returns 0 because nothing was assigned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try

    End Function

    ''*************************************************************************************************
    ''* Signals
    ''*
    ''* Purpose: Creates trading signals
    ''* Parameters: lStartRec   - First record to analyse
    ''*             lEndRec     - Last record to analyse
    ''*             oDP         - Dataprovider object
    ''*             oSignals    - Signals object
    ''*             oIndicators - Indicator library object
    ''* Returns: None
    ''*************************************************************************************************

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try

    End Sub

    ''*************************************************************************************************
    ''* Create plot
    ''*
    ''* Purpose: Runs signals and creates plot
    ''* Parameters: oDP         - Dataprovider object
    ''*             oSignals    - Signals object
    ''*             oIndicators - Indicator library object
    ''*             oPlot       - Plot object
    ''* Returns: None
    ''*************************************************************************************************

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Covers records 0 to NumRec − 1 and draws. With no records lEndRec is −1, and
            ' RunSignals returns at its first check.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Runs the CCI, the turning points and the divergence search for lStartRec..lEndRec. It
    ''' returns early if the range is reversed, shorter than the CCI period, or the period is below
    ''' 1; for example, 10 records with 14 periods yields nothing.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, oDP As CNSDPBase,
                           oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)


        Dim nPer As Integer
        Dim nLev1 As Integer
        Dim nLev2 As Integer
        Dim lLen As Integer
        Dim alPkTrPosL() As Integer
        Dim alPkTrPosS() As Integer
        Dim afBltCCI() As Single
        Dim afMinMax(2) As Single
        Dim astrMinMaxText(2) As String
        ' Fixed zig-zag threshold applied to the CCI values; it is not a parameter.
        Dim fZigZag As Single = 25
        Dim fMin As Single
        Dim fMax As Single

        If lEndRec < lStartRec Then Exit Sub 'Not enough data.

        'Set up parameters
        nPer = CInt(mafParamValue(0))
        ' The level parameters are Single but are rounded by CInt to whole numbers before use as
        ' slope tolerances: 0.4 becomes 0 and 2.6 becomes 3.
        nLev1 = CInt(mafParamValue(1))
        nLev2 = CInt(mafParamValue(2))
        lLen = lEndRec - lStartRec + 1 'Specifies number of records to analyse.

        'Check that we have enough data for at least one calculation
        If (lLen <= 0) Or (lLen < nPer) Or (nPer < 1) Then Exit Sub

        ' The CCI and the zig-zag both start at record 0 and run through lEndRec, so lStartRec
        ' only limits the divergence search and the plot, and the CCI at lStartRec draws on
        ' earlier records. A False return from either call ends the run with no signals.
        If oIndicators.indCCI(lStartRec:=0, lNumRec:=lEndRec + 1, afHigh:=oDP.ArrHigh, afLow:=oDP.ArrLow, afClose:=oDP.ArrClose, lPeriods:=nPer, afCCI:=afBltCCI) Then
            ' The CCI is passed as both highs and lows, so peaks and valleys come from the one
            ' series.
            If oIndicators.indZigZagOld(lStartRec:=0, lNumRec:=lEndRec + 1, afHigh:=afBltCCI, afLow:=afBltCCI, fPercentAdjusted:=fZigZag, anPeaks:=alPkTrPosL, anValleys:=alPkTrPosS) Then
                GenericDivergence(lStartRec:=lStartRec, lEndRec:=lEndRec, fSlopeTolIndic:=nLev1, fSlopeTolClose:=nLev2, anPeaks:=alPkTrPosL, anValleys:=alPkTrPosS,
                                  afPrice:=oDP.ArrClose, afIndicator:=afBltCCI, bPlot:=bPlot, afMin:=afBltCCI, afMax:=afBltCCI,
                                  anLineColor:=manLineColor, anLineStyle:=manLineStyle, anLineWidth:=manLineWidth, nLineIndex:=1,
                                  oDP:=oDP, oSignals:=oSignals, oPlot:=oPlot)

                If bPlot = True Then
                    ' First record of the CCI as reported by GetStartIndex; it starts both the
                    ' drawn line and the minimum.
                    Dim lMinLag As Integer = GetStartIndex(afBltCCI)

                    ' The minimum covers lLen − lMinLag records from lStartRec + lMinLag, while
                    ' the maximum below spans the whole window.
                    fMin = oIndicators.indMin(lStartRec:=lStartRec + lMinLag, lNumRec:=lLen - lMinLag, afValues:=afBltCCI)

                    fMax = oIndicators.indMax(lStartRec:=lStartRec, lNumRec:=lLen, afValues:=afBltCCI)

                    afMinMax(0) = fMin
                    astrMinMaxText(0) = ""
                    afMinMax(1) = fMax
                    astrMinMaxText(1) = ""

                    ' Count 2, so only the first two entries of afMinMax become scale lines, both
                    ' with empty labels.
                    oPlot.PlotFullScaleCustom(2, afMinMax, astrMinMaxText, afBltCCI, afBltCCI, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                    oPlot.PlotFullIndicator(nStartRecord:=CInt(lStartRec + lMinLag), nEndRecord:=lEndRec, afValues:=afBltCCI, lLineColor:=manLineColor(0), nLineStyle:=manLineStyle(0), nLineWidth:=manLineWidth(0), afScaleMinValue:=afBltCCI, afScaleMaxValue:=afBltCCI)
                    ' Signal markers are scaled against the CCI, so they appear in the indicator
                    ' pane.
                    oPlot.PlotFullSignals(oSignals:=CType(oSignals, CSignalsExBase), afMinScaleValue:=afBltCCI, afMaxScaleValue:=afBltCCI)

                End If 'plot

            End If 'zigzag
        End If 'cci

    End Sub


End Class
