' Builds a two-line price envelope from the highest highs and lowest lows over a lookback window,
' shifted by an offset. The constructor registers two display lines and two integer parameters
' with the base class: Periods defaults to 20 and Offset defaults to 0. Their stored values in
' mafParamValue later feed the calculation. Plot and GetEntryFilterData both go through the shared
' PlotIndicator helper, which checks the bar count, gets the upper and lower arrays from the
' indicator library, and draws them only when asked. ValidParameters rejects a period below 2.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Indicator Name = Donchian Channels
''' Short Name = DCH
''' Inputs = Price(high, low), Periods
''' Outputs = Price(high, low)
''' https://www.metastock.com/Customer/Resources/TAS/?TAIndID=120
''' </summary>
Public NotInheritable Class CDonchianChannels
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Donchian Channels", "DC", "Highest high and lowest low channel")
        Call InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Red, Color.Green})
        ' Parameter order here fixes the indices read through mnPARAM_PERIODS (0) and
        ' mnPARAM_OFFSET (1); reordering the name array would make those constants read the wrong
        ' value.
        Call InitializeParameters(2, New String() {"Periods", "Offset"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {20, 0})
        Call InitializeParameterDisplaySettings(New Single() {2, 0}, New Single() {200, 20})
        ' Ranges are index-aligned with the parameters: Periods runs from 2 to 200 and Offset from
        ' 0 to 20, both in steps of 1, and the Boolean array marks Periods True and Offset False.
        Call InitializeOptimization(New Single() {2, 0}, New Single() {200, 20}, New Single() {1, 1}, New Boolean() {True, False})
    End Sub
#Region "class constants"
    Private Const mnPARAM_PERIODS As Int32 = 0
    Private Const mnPARAM_OFFSET = 1
#End Region

#Region "Functions override"
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSource As String = String.Empty
        Try
            ' Returns the function's default False with a message when Periods is below 2, so 1
            ' fails and 2 passes; an exception is logged and also leaves False.
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                sErrorDescription = "Periods Must be greater than one (1)"
                Exit Function
            End If
            ValidParameters = True
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sSource As String = String.Empty

        Try
            Dim afHighIndicator() As Single
            Dim afLowIndicator() As Single
            ' The arrays are local and discarded after the call; PlotIndicator fills them and
            ' draws them because bShouldPlot is True.
            PlotIndicator(oDP, afHighIndicator, afLowIndicator, oIndicators, oPlot, True)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase _
        , ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSource As String = String.Empty

        Try
            ' The upper and lower bands are distinct outputs: the upper band returns through
            ' afLongIndicator and the lower through afShortIndicator.
            bSeperateArrays = True
            ' Passing Nothing for the plot object works only because bShouldPlot is False, so
            ' PlotIndicator never touches it.
            GetEntryFilterData = PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase,
                                    ByRef afHighIndicator() As Single, ByRef afLowIndicator() As Single,
                                    ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase,
                                    ByVal bShouldPlot As Boolean) As Boolean
        ' No bars, fewer bars than Periods (e.g. 15 bars with Periods 20), or a period below 1 all
        ' return False before the library is called.
        If (oDP.NumRec <= 0) Or (oDP.NumRec < mafParamValue(mnPARAM_PERIODS)) Or (mafParamValue(mnPARAM_PERIODS) < 1) Then
            PlotIndicator = False
            Exit Function
        End If

        ' The library fills both ByRef arrays from record 0 over NumRec records; a False result is
        ' passed on without plotting.
        If oIndicators.indDonchianChannels(0, oDP.NumRec, oDP.ArrHigh(), oDP.ArrLow(), mafParamValue(mnPARAM_PERIODS), mafParamValue(mnPARAM_OFFSET), afHighIndicator, afLowIndicator) = False Then
            PlotIndicator = False
            Exit Function
        End If
        If bShouldPlot Then
            ' Each band is drawn across bars 0 to NumRec-1 with its own display line's settings:
            ' index 0 for Upper and 1 for Lower.
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afHighIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLowIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))
        End If
        PlotIndicator = True
    End Function

#End Region
End Class
