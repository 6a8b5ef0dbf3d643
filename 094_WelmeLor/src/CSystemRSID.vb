' Looks for divergences between the close and a relative strength index of the close, following
' the same path as the rate-of-change divergence. RunSignals computes the RSI from record 0 to
' lEndRec, runs a zigzag over it for turning-point indexes, and passes them to GenericDivergence.
' On the plot path it first builds min and max arrays from the RSI. It hands them to
' GenericDivergence and PlotFullIndicator, and takes the chart scale from them. AdvisorText
' supplies a fixed phrase.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports EldeLin

#End Region

Public Class CSystemRSID
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("RSI Divergence", "RSID", "Divergences between the close and the RSI")
        InitializeDisplaySettings(3, New String() {"RSI", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Threshold", "Expires"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 0, 0})
    End Sub

    ''' <summary>
    ''' Returns a fixed phrase, with no dependence on parameters or data.
    ''' </summary>
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try

                AdvisorText = "a Relative Strength Divergence"

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            ' The first entry of afMaxParm is implicitly rounded to Integer. The function returns
            ' 0 if the filter catches an exception.
            Return afMaxParm(0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The filter captures native details before unwinding. Exceptions it rejects
            ' propagate.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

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

            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides Sub CreatePlot( _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try

            ' Plotting always spans records 0 to NumRec - 1.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Private Sub RunSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal bPlot As Boolean)

        Dim lPeriods As Integer
        Dim iRSIThreshold As Integer
        Dim lExpires As Integer
        Dim lNumRec As Integer

        Dim afRSI() As Single

        ' Only slots 0 and 1 are used, and the scale call is given a count of 2.
        Static afDivPlotData(0 To 2) As Single
        Static asDivPlotLabel(0 To 2) As String

        Dim lStartIndex As Integer
        Dim lHighValleyIndex() As Integer
        Dim lLowValleyIndex() As Integer

        Dim cMin As Single
        Dim cMax As Single
        ' These two arrays are Static, so each instance keeps them between calls. They are
        ' replaced only on the plot path.
        Static cMinMaxArray() As Single
        Static cRSIMinMaxArray() As Single

        If lEndRec >= lStartRec Then

            ' Parameters are read only after the range check, so a reversed range touches nothing.
            lPeriods = CInt(mafParamValue(0))
            iRSIThreshold = CInt(mafParamValue(1))
            lExpires = CInt(mafParamValue(2))

            lNumRec = lEndRec - lStartRec + 1

            ' The zigzag swing size is fixed and is not exposed as a parameter.
            Const DIV_ZIGZAGPCT As Single = 25

            ' Needs at least lPeriods + 1 records. RSI is computed from record 0 to lEndRec,
            ' the same span the zigzag scans.
            If lNumRec <= 0 Or _
                    lPeriods < 1 Or _
                              lNumRec <= lPeriods Then Exit Sub

            ' get the indicators
            If oIndicators.indRelStrengthIndex(0, lEndRec + 1, oDP.ArrClose, lPeriods, afRSI) AndAlso _
                   oIndicators.indZigZagOld(0, lEndRec + 1, afRSI, afRSI, DIV_ZIGZAGPCT, lHighValleyIndex, lLowValleyIndex) Then
                If bPlot Then
                    ' Both arrays are sized 0 to lEndRec, so their indexes match record numbers.
                    ReDim cMinMaxArray(lEndRec)
                    ReDim cRSIMinMaxArray(lEndRec)
                    ' The arrays returned by indMinArray and indMaxArray replace the ones just
                    ' sized. The ReDim only gives the call a buffer of the right length.
                    cMinMaxArray = oIndicators.indMinArray(lStartRec, lNumRec, cMinMaxArray, afRSI)
                    cRSIMinMaxArray = oIndicators.indMaxArray(lStartRec, lNumRec, cRSIMinMaxArray, afRSI)
                End If
                ' generate signals (and possibly plot)
                GenericDivergence(lStartRec, lEndRec, iRSIThreshold, lExpires, _
                                  lHighValleyIndex, lLowValleyIndex, oDP.ArrClose, _
                                  afRSI, bPlot, cMinMaxArray, cRSIMinMaxArray, manLineColor, manLineStyle, manLineWidth, 1, oDP, _
                                  oSignals, oPlot)

                ' plot signals  
                If bPlot Then

                    ' create plot scale 
                    lStartIndex = GetStartIndex(afRSI)
                    ' The scale comes from the min and max arrays rather than from the RSI itself.
                    ' The minimum skips lStartIndex warm-up records, and the maximum covers the
                    ' whole range.
                    cMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRec - lStartIndex, cMinMaxArray)
                    cMax = oIndicators.indMax(lStartRec, lNumRec, cRSIMinMaxArray)

                    afDivPlotData(0) = cMin
                    asDivPlotLabel(0) = ""
                    afDivPlotData(1) = cMax
                    asDivPlotLabel(1) = ""
                    oPlot.PlotFullScaleCustom(2, afDivPlotData, asDivPlotLabel, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                    ' draw the indicator
                    oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), cMinMaxArray, cRSIMinMaxArray)

                    ' draw the signals   
                    oPlot.PlotFullSignals(oSignals, Nothing, Nothing)

                End If
            End If
        End If

    End Sub

End Class
