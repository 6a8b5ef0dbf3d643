' Builds price envelopes as two price-overlay lines, Upper and Lower, from the high and low
' arrays, a period count and a percentage. Plot and GetEntryFilterData both go through
' PlotIndicator, which checks the record count, runs the library calculation, and draws only when
' asked. Plot keeps nothing from the result, while GetEntryFilterData returns the upper line as
' the long series and the lower line as the short series.
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Public NotInheritable Class CPriceEnvelopes
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Price Envelopes", "TB", "Envelopes a percentage above and below the moving average")
        Call InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Red, Color.Green})
        ' Periods (default 20) is read back at index 0 and Percent (default 2.5) at index 1.
        Call InitializeParameters(2, New String() {"Periods", "Percent"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {20, 2.5F})
        Call InitializeParameterDisplaySettings(New Single() {2, 0.1F}, New Single() {200, 20})
        ' Only Periods is flagged for optimization; both use a step of 1 within their display
        ' ranges.
        Call InitializeOptimization(New Single() {2, 0.1F}, New Single() {200, 20}, New Single() {1, 1}, New Boolean() {True, False})
    End Sub

    'PARAMETER CONSTANTS
    Private Const mnPARAM_PERIODS As Integer = 0
    Private Const mnPARAM_PERCENT As Integer = 1

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "ValidParameters()"

        Dim sStack As String = String.empty

        Try

            'ENSURE PERIODS > 1
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                ' Leaving through Exit Try without setting the result makes the function return
                ' False; Percent is never checked.
                sErrorDescription = "Periods Must be greater than one (1)"
                Exit Try
            End If

            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE As String = "Plot()"

        Dim sStack As String = String.empty

        Try

            'PLOT THE CALCULATED INDICATORS
            Dim afLongIndicator(), afShortIndicator() As Single
            ' The computed arrays are local and are dropped once drawn.
            PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData()"

        Dim sStack As String = String.empty

        Try

            ' The upper and lower lines come back as two distinct series.
            bSeperateArrays = True
            ' Passing Nothing for the plot is allowed only because plotting is switched off here.
            GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

#Region "PROCEDURES FOR CALCULATING INDICATOR"
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        ' Refuses to run with no records, with fewer records than periods, or with periods below
        ' 1; for example, 15 records with 20 periods returns False.
        If (oDP.NumRec <= 0) Or (oDP.NumRec < mafParamValue(mnPARAM_PERIODS)) Or (mafParamValue(mnPARAM_PERIODS) < 1) Then Return False 'TOO FEW RECORDS

        ' Periods is rounded to an integer by CInt; the upper line fills afLongIndicator and the
        ' lower line fills afShortIndicator.
        If Not oIndicators.indPriceEnvelopes(0, oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), CInt(mafParamValue(mnPARAM_PERIODS)), mafParamValue(mnPARAM_PERCENT), afLongIndicator, afShortIndicator) Then Return False 'INDICATOR CALCULATION FAILURE

        If bShouldPlot = True Then
            ' Requires a non-null plot whenever bShouldPlot is True; the upper line uses the first
            ' line settings and the lower line the second.
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afShortIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))
        End If

        Return True

    End Function
#End Region

End Class
