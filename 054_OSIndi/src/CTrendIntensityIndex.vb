' Turns closing prices into a trend intensity oscillator, using two integer periods (major and
' minor) and drawing it in a fixed 0 to 100 band. The constructor registers the line, the defaults
' 60 and 30, and the 2 to 200 range that both the display and optimisation use. Plot asks the
' indicator library for the full series, draws it against that band, then adds guide levels at 80
' and 20. GetCustomScale hands out the same 0 to 100 band, so callers that scale the series
' themselves match the chart. GetEntryFilterData passes on the same series for both trade
' directions. Each method catches only those exceptions that FilterNativeException accepts and
' logs them; any other exception propagates to the caller.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.CParameterBase.enuParameterType
Imports EldeLin.CParameterBase
Imports EldeLin.enuHorizontalAlignment
Imports EldeLin.enuFillStyle
Imports EldeLin.enuLineStyle
Imports EldeLin.enuVerticalAlignment
Imports EldeLin.enuSignalLineType
Imports EldeLin.modOTMath

Public NotInheritable Class CTrendIntensityIndex
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Trend Intensity Index", "TRII", "Trend intensity index of closing prices")
        Call InitializeDisplaySettings(1, New String() {"TRII"}, New Color() {Color.Blue})
        ' Index 0 is Major and index 1 is Minor; every mafParamValue lookup below relies on this
        ' order.
        Call InitializeParameters(2, New String() {"Major Periods", "Minor Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {60, 30})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {200, 200})
        ' The minimum, maximum and step arrays give each period an optimisation sweep of 2 to 200
        ' in whole steps.
        Call InitializeOptimization(New Single() {2, 2}, New Single() {200, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim l As Integer
        Dim afData() As Single
        Dim afUpperScale(), afLowerScale() As Single
        Dim afMinMaxData(1) As Single
        Dim astrIncrement(1) As String

        Try
            With oDP
                ' The series covers every record from 0 to NumRec and is read only when the
                ' library reports success. Otherwise nothing is drawn.
                If (oIndicators.indTrendIntensityIndex(0, .NumRec, .ArrClose(), _
                    CInt(mafParamValue(0)), CInt(mafParamValue(1)), afData)) Then
                    ' ReDim zero-fills, so the lower band stays 0 at each bar while the loop below
                    ' raises the upper band to 100. For example, NumRec = 3 gives lower {0,0,0}
                    ' and upper {100,100,100}.
                    ReDim afLowerScale(.NumRec - 1)
                    ReDim afUpperScale(.NumRec - 1)

                    For l = 0 To .NumRec - 1
                        afUpperScale(l) = 100
                    Next l
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afData, _
                                                       manLineColor(0), manLineStyle(0), manLineWidth(0), afLowerScale, _
                                                       afUpperScale)

                    ' The two levels pair by index with their labels in astrIncrement. The leading
                    ' 2 passed to PlotFullScaleCustom is the count of those pairs.
                    afMinMaxData(0) = 80
                    afMinMaxData(1) = 20
                    astrIncrement(0) = "80"
                    astrIncrement(1) = "20"
                    oPlot.PlotFullScaleCustom(2, afMinMaxData, _
                                              astrIncrement, afLowerScale, afUpperScale, _
                                           False, oPlot.Palette(enuPCDPalette.enuPalScale))
                End If
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            ' The message that FilterNativeException leaves in sMsg is appended to the managed
            ' stack trace, so both traces are logged together.
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sMsg As String = String.Empty

        Try
            If (mafParamValue(0) < 2) Then
                sErrorDescription = "Major Periods cannot be less than two (2)."
                Return False
            End If

            ' The checks run in order and stop at the first failure, so only one error description
            ' is reported at a time.
            If (mafParamValue(1) < 2) Then
                sErrorDescription = "Minor Periods cannot be less than two (2)."
                Return False
            End If

            ' Equal values pass, because only a strictly smaller major period is rejected. For
            ' example, 30/30 is accepted, while 20/30 fails here.
            If (mafParamValue(0) < mafParamValue(1)) Then
                sErrorDescription = "Major Periods cannot be less then Minor Periods."
                Return False
            End If

            ' This is reached only when all three checks pass. On a logged exception the function
            ' keeps its default False.
            ValidParameters = True
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef _
        afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sMsg As String = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indTrendIntensityIndex(0, .NumRec, .ArrClose(), _
                        CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)

                If (GetEntryFilterData) Then
                    ' Arrays are reference types, so both outputs point to one array, and a change
                    ' through either one shows in the other.
                    afShortIndicator = afLongIndicator
                End If

                ' This is set whether or not the calculation succeeded, which tells the caller
                ' that the long and short data are the same.
                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function

    Public Overrides Function GetCustomScale(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef _
                                            afMin() As Single, ByRef afMax() As Single) As Boolean
        Dim sMsg As String = String.Empty
        Dim l As Integer

        Try
            ' Custom scale: 0 - 100
            ReDim afMin(oDP.NumRec - 1)
            ' When NumRec is 0, both ReDims yield empty arrays and the loop does not run. The
            ' function still returns True.
            ReDim afMax(oDP.NumRec - 1)

            For l = 0 To oDP.NumRec - 1
                afMax(l) = 100
            Next l

            GetCustomScale = True
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
