' Computes a price oscillator from closing prices through the indicator library, then either draws
' it or supplies it as entry-filter data. The constructor registers one output line and two
' integer parameters, short and long periods, with defaults 12 and 26. ValidParameters checks
' those values. Plot and GetEntryFilterData both call indPriceOscillator over all NumRec closes
' with the same rounded periods. Exceptions that pass the FilterNativeException filter are logged
' together with the native stack text it fills in.
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Public NotInheritable Class CPriceOscillator
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Price Oscillator", "PRO", "Difference of a short and a long moving average")
        Call InitializeDisplaySettings(1, New String() {"PRO"}, New Color() {Color.Blue})
        ' Defaults are stored as Single and rounded with CInt when used, so a value such as 12.5
        ' rounds to 12 under banker's rounding.
        Call InitializeParameters(2, New String() {"Short Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {12, 26})
        Call InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 200})
        ' The arrays give per-parameter lower bounds, upper bounds, steps of 1 and enabled flags.
        ' The bounds repeat the 1–100 and 1–200 display ranges.
        Call InitializeOptimization(New Single() {1, 1}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE As String = "Plot()"

        ' FilterNativeException fills this while the Catch filter runs, before LogError appends it
        ' to the logged stack trace.
        Dim sStack As String = String.empty

        Try

            Dim afIndi() As Single

            With oDP

                ' Parameter 0 is the short period and parameter 1 the long one, each rounded with
                ' CInt. Nothing is drawn when the calculation fails.
                If oIndicators.indPriceOscillator(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIndi) Then

                    ' The drawn range is index 0 through NumRec - 1, so the result array must hold
                    ' NumRec values.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIndi, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndi, afIndi)
                    oPlot.PlotFullScaleAuto(afIndi, afIndi)

                End If

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            ' Inside a Catch block, Err.Number and Err.Description reflect the caught exception.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "ValidParameters()"

        Dim sStack As String = String.empty

        Try

            ' Checks run in order and only the first failure's message is returned. Exit Try
            ' leaves the result False.
            If mafParamValue(0) < 1 Then

                sErrorDescription = "Short Periods cannot be less than one (1)."
                Exit Try

            End If

            If mafParamValue(1) < 1 Then

                sErrorDescription = "Long Periods cannot be less than one (1)."
                Exit Try

            End If

            ' Short must be strictly less than long, so equal periods are rejected.
            If mafParamValue(0) >= mafParamValue(1) Then

                sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
                Exit Try

            End If

            ' With 12 and 26, all three checks pass and the result is True. With 26 and 26, the
            ' third check fails.
            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

    ''' <summary>
    ''' The library fills afLongIndicator directly, and the return value is the library's success
    ''' flag.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData()"

        Dim sStack As String = String.empty

        Try

            With oDP

                ' Short shares the long array reference, not a copy, and is assigned only on
                ' success. bSeperateArrays False means a single series.
                GetEntryFilterData = oIndicators.indPriceOscillator(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)

                If GetEntryFilterData = True Then afShortIndicator = afLongIndicator
                ' This is set whether or not the calculation succeeded.
                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

End Class
