' Plots an exponential moving average of closing prices over a Periods window as a line on the
' price chart. Periods defaults to 20 and ranges from 1 to 200. The constructor registers one line
' and one integer parameter with the base class. Plot and GetEntryFilterData both send the close
' array and mafParamValue(0) to the indicator library's EMA routine. Plot draws the result over
' all bars, while GetEntryFilterData returns the single series for both sides.
Imports System.Runtime.InteropServices

''' <summary>
''' Full Name: Exponential Moving Average
''' Short Name: EMA
''' Purpose: Similar to the simple moving average, but applies more weighting to more recent prices. 
''' Inputs: Close
''' Outputs: Single plot
''' </summary>
Public NotInheritable Class CExpMovAvg
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Exponential Moving Average", "EMA", "Exponential moving average of closing prices")
        Call InitializeDisplaySettings(1, New String() {"EMA"}, New Color() {Color.Blue})
        ' Periods is the only parameter, so index 0 of mafParamValue is read for it throughout.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

#Region "Functions override"
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sSource As String = String.Empty

        Try
            With oDP
                Dim afIndicator() As Single
                ' The library computes from record 0 over NumRec records; the line is drawn across
                ' bars 0 to NumRec-1 only when the library returns True.
                If oIndicators.indExpMovAvg(0, .NumRec, .ArrClose(), mafParamValue(0), afIndicator) Then
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSource As String = String.Empty
        Try

            ' A period of 0 or less is refused with a message, and the function keeps its default
            ' False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
            Else
                ValidParameters = True
            End If
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase _
        , ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSource As String = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indExpMovAvg(0, .NumRec, .ArrClose(), mafParamValue(0), afLongIndicator)
                ' The short array gets the same array reference as the long one, and this runs
                ' whether or not the calculation succeeded, so only the return value shows whether
                ' the shared array holds a result.
                afShortIndicator = afLongIndicator
                ' False tells the caller that both sides read one series.
                bSeperateArrays = False
            End With
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
#End Region
End Class
