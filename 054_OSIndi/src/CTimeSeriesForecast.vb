' Computes a time series forecast of closing prices and supplies it both for drawing on a chart
' and as entry filter data. The constructor registers one plotted line and one integer Periods
' parameter with a default of 14, and passes 2 and 200 to both the display setup and the
' optimization setup. ValidParameters rejects periods below two. Plot and GetEntryFilterData each
' read Periods and pass the close series to indTimeSeriesForecast over bars 0 to NumRec - 1, then
' use the output array that call produces. Exceptions that pass the native exception filter are
' logged, not rethrown.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.CUtility
Imports EldeLin.modOTError

<Serializable()> _
Public Class CTimeSeriesForecast
    Inherits CIndicatorBase

    ''' <summary>
    ''' These calls run after MyBase.New, so the base object exists before they set the type,
    ''' description, display, parameter and optimization settings. Each array has one element,
    ''' matching the count of one line and one parameter.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Time Series Forecast", "TSF", "Time series forecast of closing prices")
        Call InitializeDisplaySettings(1, New String() {"TSF"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    ''' <summary>
    ''' If a filtered exception is caught, it is logged and control reaches End Function, so the
    ''' caller gets False.
    ''' </summary>
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CTimeSeriesForecast.ValidParameters"

        ' It is declared before Try so that the exception filter and the Catch block both see it.
        ' The handler appends it to the logged stack trace.
        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' Parameter 0 is Periods and must be at least two. For example, 1 fails and 2 passes.
            If ParameterValue(0) >= 2 Then
                Return True
            Else
                sErrorDescription = "Periods cannot be less than two."
                Return False
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            ' This block runs only when FilterNativeException returns True. Any other exception
            ' passes on to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Public Overloads Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Const sPROC As String = "CTimeSeriesForecast.Plot"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            Dim nPeriods As Integer
            Dim afOutput() As Single

            With Me
                ' Periods is read once and has two uses: the lookback given to the library and the
                ' first bar that is drawn.
                nPeriods = .ParameterValue(0)

                Dim afSeries() As Single = oDP.ArrClose
                With oDP
                    ' Drawing happens only when the library reports success. On failure nothing is
                    ' drawn and no error is raised here.
                    If oIndicators.indTimeSeriesForecast(0, .NumRec - 1, nPeriods, afSeries, afOutput) Then
                        ' Drawing starts at bar nPeriods rather than 0. For example, 100 bars with
                        ' Periods 10 draws bars 10 through 99.
                        oPlot.PlotFullIndicator(nPeriods, .NumRec - 1, afOutput, manLineColor(0), LineStyle(0), LineWidth(0), afOutput, afOutput)
                        ' The scale is fitted to the same output array, which is passed for both
                        ' of its array arguments.
                        oPlot.PlotFullScaleAuto(afOutput, afOutput)
                    End If
                End With
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub

    ''' <summary>
    ''' This uses the same series, bar range and period as Plot, so the filter values match the
    ''' drawn line.
    ''' </summary>
    Public Overloads Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CTimeSeriesForecast.GetEntryFilterData"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            Dim bRet As Boolean
            Dim nPeriods As Integer
            Dim afOutput() As Single

            With Me
                nPeriods = .ParameterValue(0)

                Dim afSeries() As Single = oDP.ArrClose
                With oDP
                    ' Unlike the other indicators, the close series is passed with end position
                    ' NumRec - 1.
                    bRet = oIndicators.indTimeSeriesForecast(0, .NumRec - 1, nPeriods, afSeries, afOutput)
                End With

                ' Long and short get separate copies of the output, so changing one array leaves
                ' the other intact.
                afLongIndicator = afOutput.Clone
                afShortIndicator = afOutput.Clone
                ' False tells the caller both arrays hold the same values.
                bSeperateArrays = False

                ' The returned flag is the library's success result. It does not check what the
                ' copied arrays contain.
                Return bRet
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

End Class
