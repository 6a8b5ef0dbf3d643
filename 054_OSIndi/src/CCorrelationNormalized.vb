' Computes a normalized correlation between this symbol's closes and those of a reference symbol
' named by a string parameter. Plot and GetEntryFilterData share the private PlotIndicator.
' PlotIndicator loads the reference series at the same periodicity and compression, aligns the
' closes through CIndicatorLib.GetCloseArrays, and calls oIndicators.indCorrelationNormalized over
' the start and count that come back. The result is then stretched to the full bar count, and when
' drawn the pane is held to the band from -1 to 1.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Public NotInheritable Class CCorrelationNormalized
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Normalized Correlation", "CORRNORM", "Normalized correlation of the closes with a reference symbol")
        Call InitializeDisplaySettings(1, New String() {"CORRNORM"}, New Color() {Color.Blue})
        ' Parameter 1 is a string parameter; its text default is set on the next line.
        Call InitializeParameters(2, New String() {"Periods", "Reference Symbol"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString}, New Single() {20, 0})
        ' Parameter index 1, the reference symbol, defaults to "SPY".
        Call InitializeParametersString(1, New Integer() {1}, New String() {"SPY"})
        Call InitializeParameterDisplaySettings(New Single() {2, 0}, New Single() {200, 0})
        Call InitializeOptimization(New Single() {2, 0}, New Single() {200, 0}, New Single() {1, 0}, New Boolean() {True, False})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' A correlation needs at least two points, which matches the lower bound of 2 used for
            ' display and optimization.
            If ParameterValue(0) < 2 Then
                sErrorDescription = "Period must be greater than one (1)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeInfo As String = String.Empty
        Dim afCorrelation() As Single

        Try
            Call PlotIndicator(oDP, afCorrelation, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            bSeperateArrays = False

            If PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False Then
                GetEntryFilterData = False
                Exit Function
            End If

            afShortIndicator = afLongIndicator
            GetEntryFilterData = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim oTempDP2 As EldeLin.CNSDPBase
        Dim nNumRecs1 As Integer
        Dim nIndex1 As Integer
        Dim afClose1() As Single
        Dim nCount As Integer
        Dim nCorrPeriods As Integer
        Dim sSymbol2 As String
        Dim bReturnValue As Boolean

        ' Each check returns False before any data is fetched. Periods must be at least 2 and
        ' strictly less than the bar count; for example, 20 periods needs at least 21 bars.
        If oDP.NumRec <= 0 Then PlotIndicator = False : Exit Function

        nCorrPeriods = CInt(ParameterValue(0))
        If nCorrPeriods >= oDP.NumRec Then PlotIndicator = False : Exit Function
        If nCorrPeriods < 2 Then PlotIndicator = False : Exit Function

        sSymbol2 = ParameterValueString(1)
        ' The reference data is requested at this chart's periodicity and compression so both
        ' series use the same bar spacing; the symbol type is left unset.
        oTempDP2 = oDP.GetDPEx(sSymbol2, "", "", EldeLin.enuSymbolType.enuSymbolTypeNotSet, oDP.Periodicity, oDP.Compression)
        If oTempDP2 Is Nothing Then PlotIndicator = False : Exit Function
        If oTempDP2.NumRec <= 0 Then PlotIndicator = False : Exit Function

        ' nNumRecs1 is seeded with this symbol's bar count. nIndex1 and nNumRecs1 come back from
        ' GetCloseArrays and then serve as the start record and record count for the correlation.
        nNumRecs1 = oDP.NumRec

        If CIndicatorLib.GetCloseArrays(CType(oDP, EldeLin.COTDPBase), CType(oTempDP2, EldeLin.COTDPBase), afClose1, nIndex1, nNumRecs1) = False Then
            PlotIndicator = False : Exit Function
        End If

        'Get the Correlation Indicator
        bReturnValue = oIndicators.indCorrelationNormalized(nIndex1, nNumRecs1, oDP.ArrClose, afClose1, nCorrPeriods, afIndicator)

        ' This stretches the result to one value per bar: records from nIndex1+nNumRecs1 onward
        ' get Single.MinValue, and the final bar copies its predecessor. Example: with 100 bars
        ' and a range ending at record 98, only record 99 is filled, and it copies record 98's
        ' computed value. If more records are missing, the last bar copies a Single.MinValue.
        If afIndicator.Length < oDP.NumRec Then
            ReDim Preserve afIndicator(oDP.NumRec - 1)
            For nCount = (nIndex1 + nNumRecs1) To (oDP.NumRec - 1)
                afIndicator(nCount) = Single.MinValue
                If nCount > 0 Then
                    If (nCount + 1) = oDP.NumRec Then
                        afIndicator(nCount) = afIndicator(nCount - 1)
                    End If
                End If
            Next
        End If

        If bReturnValue = True And bShouldPlot = True And Not oPlot Is Nothing Then
            'Set the pane Full Scale to -1 and 1
            Dim afTempHigh(oDP.NumRec - 1) As Single
            Dim afTempLow(oDP.NumRec - 1) As Single
            For nCount = 0 To oDP.NumRec - 1
                afTempHigh(nCount) = -1
                afTempLow(nCount) = 1
            Next

            ' Drawing starts nCorrPeriods records after nIndex1, skipping the stretch before a
            ' full window exists.
            oPlot.PlotFullIndicator(nIndex1 + nCorrPeriods, (nNumRecs1 + nIndex1) - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afTempHigh, afTempLow)
            oPlot.PlotFullScaleAuto(afTempHigh, afTempLow)
        End If

        ' The library's result is returned whether or not the array had to be extended.
        PlotIndicator = bReturnValue

    End Function
End Class
