' Builds the Bull Power indicator, a single zero-based line that the indicator library computes
' from highs and closes using one period count. The constructor registers the line and its
' parameter with the base class. Plot computes the series and draws it with automatic scaling, and
' GetEntryFilterData computes the same series and hands it back as both the long and the short
' filter. ValidParameters requires at least one period.
Imports EldeLin
Imports OSUtility

Imports System.Windows.Forms

Public NotInheritable Class CBullPower
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Zero-based type means the line is drawn in its own scaled pane through
        ' PlotFullIndicator, not on the price chart.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Bull Power", "BULL", "High minus an exponential moving average")
        Call InitializeDisplaySettings(1, New String() {"Bull"}, New Color() {Color.Blue})
        ' The single parameter occupies slot 0 of mafParamValue with default 13, which
        ' mnPARAM_PERIODS indexes.
        Call InitializeParameters(1, New String() {"Number of Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {13})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    '-------------------------------------------------------------------------------
    'Bull Power
    ' Detailed description of Bull Power can be found in the
    'book
    'Input Parameters:
    'Close(),High()
    '
    'BPWP  ' Standard Default value is 13 (EMA Periods)
    'typ
    'Periods
    'Output Parameters:
    'Bullishness  'Bullishness Current Bar
    'User Interface:
    '
    'Int1|1|Number of Periods|1||13|False
    'Signal Interface:
    'Signal1|1|
    '-----------------------------------------------------------------------------

    Private Const mnPARAM_PERIODS As Integer = 0

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const sPROCEDURE As String = "Plot"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            Dim adDPResults() As Single

            With oDP
                ' Highs are passed before closes, and drawing happens only when the library
                ' reports success.
                If oIndicators.indBullPower(0, .NumRec, .ArrHigh, .ArrClose, mafParamValue(mnPARAM_PERIODS), adDPResults) Then
                    ' The same result array fills the value argument and both trailing array
                    ' arguments.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, adDPResults, manLineColor(0), manLineStyle(0), manLineWidth(0), adDPResults, adDPResults)
                    ' Scaling is derived from the result series alone, passed for both arguments.
                    oPlot.PlotFullScaleAuto(adDPResults, adDPResults)
                End If
            End With
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try

    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROCEDURE As String = "ValidParameters"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            ' A value of 0 fails and 1 passes.
            If mafParamValue(mnPARAM_PERIODS) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
                ' Exit Function leaves the result at False, so the caller sees failure together
                ' with the message.
                Exit Function
            End If
            Return True
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData"
        Dim sNATIVE_EXCEPTION_INFO As String = String.Empty
        Try
            With oDP
                ' Assigning to the function name sets the return value, so a failed library call
                ' returns False.
                GetEntryFilterData = oIndicators.indBullPower(0, .NumRec, .ArrHigh, .ArrClose, mafParamValue(mnPARAM_PERIODS), afLongIndicator)
                ' Arrays are reference types, so both names now point at one array, and a change
                ' through one shows through the other.
                If GetEntryFilterData Then afShortIndicator = afLongIndicator
                ' False tells the caller that long and short share one series. It is set even when
                ' the computation failed.
                bSeperateArrays = False
            End With
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_EXCEPTION_INFO)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNATIVE_EXCEPTION_INFO, False)
        End Try

    End Function

End Class
