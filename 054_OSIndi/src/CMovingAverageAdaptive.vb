' Exposes a price-based moving average that reads one chosen price series (open, high, low or
' close) and three period parameters, and hands them to the library. The numeric price field
' parameter is mapped through enuPriceField to one of the oDP arrays. Plot and GetEntryFilterData
' both go through PlotIndicator. PlotIndicator repeats the period checks and also requires enough
' records. It then either draws the result through PlotPriceIndicator or returns it for the entry
' filter as one array shared by the long and short sides.
Imports EldeLin

Public NotInheritable Class CMovingAverageAdaptive
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Adaptive Moving Average", "AMA", "Adaptive moving average tuned by efficiency, fast and slow periods")
        Call InitializeDisplaySettings(1, New String() {"AMA"}, New Color() {Color.Blue})
        ' Positions follow the constants below: 0 is the price field (default 3, which is Close),
        ' 1 the efficiency periods (10), 2 the fast periods (2) and 3 the slow periods (30).
        Call InitializeParameters(4, New String() {"Price Field", "Efficiency Periods", "Fast Periods", "Slow Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {3, 10, 2, 30})
        Call InitializeParameterDisplaySettings(New Single() {0, 2, 2, 2}, New Single() {3, 100, 50, 200})
        ' The price field has range 0 to 3 and its Boolean flag is False, while the three periods
        ' all have True.
        Call InitializeOptimization(New Single() {0, 2, 2, 2}, New Single() {3, 100, 50, 200}, New Single() {1, 1, 1, 1}, New Boolean() {False, True, True, True})
    End Sub

    Private Const mnPARAM_PRICEFIELD As Integer = 0
    Private Const mnPARAM_EFF_PERIOD As Integer = 1
    Private Const mnPARAM_F_PERIODS As Integer = 2
    Private Const mnPARAM_S_PERIODS As Integer = 3

    ''' <summary>
    ''' These values match the numbers entered for the price field parameter.
    ''' </summary>
    Public Enum enuPriceField As Integer
        [Open] = 0
        High = 1
        Low = 2
        Close = 3
    End Enum


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "CMovingAverageAdaptive.ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' This is a range check only. A fraction such as 3.4 passes here and is rounded later
            ' when converted to the enum; 3.5 and above would round to 4, so they are rejected.
            If mafParamValue(mnPARAM_PRICEFIELD) < 0 Or mafParamValue(mnPARAM_PRICEFIELD) >= 3.5 Then
                sErrorDescription = "Price Field must be (0=Open, 1=High, 2=Low, 3=Close)"
                Exit Function
            ElseIf mafParamValue(mnPARAM_EFF_PERIOD) < 2 Then
                sErrorDescription = "Efficiency Periods must be greater than one (1)"
                Exit Function
            ElseIf mafParamValue(mnPARAM_F_PERIODS) < 2 Then
                sErrorDescription = "Fast Periods must be greater than one (1)"
                Exit Function
            ElseIf mafParamValue(mnPARAM_S_PERIODS) < 2 Then
                sErrorDescription = "Slow Periods must be greater than one (1)"
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "CMovingAverageAdaptive.Plot"

        Dim sNativeStack As String = String.Empty

        Dim afMovingAvg() As Single

        Try

            ' The result is discarded, so when any check or the library call fails, nothing is
            ' drawn.
            Call PlotIndicator(oDP, afMovingAvg, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "CMovingAverageAdaptive.GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            bSeperateArrays = False

            ' Passing Nothing for oPlot is allowed here because bShouldPlot is False.
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
                Exit Function
            End If

            afShortIndicator = afLongIndicator

            Return True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        Dim afValues() As Single

        ' These checks repeat ValidParameters so that an unvalidated call returns False without
        ' reaching the library.
        If mafParamValue(mnPARAM_S_PERIODS) < 2 Then
            Return False
        ElseIf mafParamValue(mnPARAM_F_PERIODS) < 2 Then
            Return False
        ElseIf mafParamValue(mnPARAM_EFF_PERIOD) < 2 Then
            Return False
        ElseIf oDP.NumRec < 1 Then
            Return False
        ElseIf Math.Max(Math.Max(mafParamValue(mnPARAM_S_PERIODS), mafParamValue(mnPARAM_F_PERIODS)), mafParamValue(mnPARAM_EFF_PERIOD)) > oDP.NumRec Then
            Return False
        End If

        ' This path does not check the price field range itself, so values ValidParameters would
        ' reject, such as 4, land in Case Else.
        Select Case CType(mafParamValue(mnPARAM_PRICEFIELD), enuPriceField)

            Case enuPriceField.Open
                afValues = oDP.ArrOpen

            Case enuPriceField.High
                afValues = oDP.ArrHigh

            Case enuPriceField.Low
                afValues = oDP.ArrLow

            Case enuPriceField.Close
                afValues = oDP.ArrClose

            Case Else
                Return False

        End Select

        ' The library takes fast, slow, then efficiency, which differs from the parameter index
        ' order (efficiency 1, fast 2, slow 3). Keep this argument order when changing either
        ' side.
        PlotIndicator = oIndicators.indMovingAverageAdaptive(0, oDP.NumRec, afValues, CInt(mafParamValue(mnPARAM_F_PERIODS)), CInt(mafParamValue(mnPARAM_S_PERIODS)), CInt(mafParamValue(mnPARAM_EFF_PERIOD)), afIndicator)

        If PlotIndicator And bShouldPlot Then

            ' Uses PlotPriceIndicator, as the median price indicator does, over indices 0 to
            ' NumRec - 1.
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))

        End If

    End Function

End Class
