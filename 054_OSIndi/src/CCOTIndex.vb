' Computes a COT index oscillator: at each calculated point of the COT net-long data, the basis
' (spot minus delivery minus storage) is placed within the minimum and maximum of the last Periods
' points and scaled to 0–100. GetEntryFilterData and Plot both call the shared indCalcCOTIndex.
' That method returns one value per record, plus the record count that Plot uses as its drawing
' range. Records between calculated points repeat the most recent value. Exceptions accepted by
' modOTError.FilterNativeException are logged together with the native details it collects.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CCOTIndex
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("COT Index", "COT_INDEX", "Commitments of traders basis scaled to 0-100 over the periods")
        Call InitializeDisplaySettings(1, New String() {"COT Index"}, New Color() {Color.Blue})
        ' There is one integer parameter, Periods, with a default of 26. The display and
        ' optimization settings below keep it within 1–200, stepping by 1.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {26})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    ''' <summary>
    ''' These are sentinels for a running min/max, so the first basis compared against them replaces
    ''' both.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -1.0E+38
    Public Const FLT_CEILING As Single = 1.0E+38

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim nRecs As Integer

        Try
            ' Long and short filters share one array. On failure the result stays False and
            ' afShortIndicator is not assigned.
            GetEntryFilterData = indCalcCOTIndex(CType(oDP, EldeLin.COTDPBase), CInt(ParameterValue(0)), afLongIndicator, nRecs)
            If GetEntryFilterData = True Then afShortIndicator = afLongIndicator

            bSeperateArrays = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sNativeInfo As String = String.Empty
        Dim afIVXC() As Single
        Dim afLines() As Single
        Dim asLabels() As String
        Dim nRecs As Integer

        Try
            If indCalcCOTIndex(CType(oDP, EldeLin.COTDPBase), CInt(ParameterValue(0)), afIVXC, nRecs) = True Then
                ReDim afLines(2)
                ReDim asLabels(2)

                'plot COT lines
                afLines(0) = 50#
                asLabels(0) = "50%"
                ' The indicator array is passed as its own high and low bounds, so the pane scale
                ' follows the indicator over all nRecs records.
                Call oPlot.PlotFullIndicator(0, nRecs - 1, afIVXC, manLineColor(0), manLineStyle(0), manLineWidth(0), afIVXC, afIVXC)
                ' This draws the 50 reference level, labelled "50%", in red on the indicator's
                ' pane.
                Call oPlot.PlotFullScaleCustom(1, afLines, asLabels, afIVXC, afIVXC, False, Drawing.ColorTranslator.ToWin32(Drawing.Color.Red))

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Exiting here leaves the result False, with the reason in sErrorDescription.
            If ParameterValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns False when the COT calculation is missing or empty. Otherwise it fills afIndicator
    ''' with one value per record and sets nRecs to the record count of array 0.
    ''' </summary>
    Private Shared Function indCalcCOTIndex(ByVal oDP As EldeLin.COTDPBase, ByVal nPeriods As Integer, ByRef afIndicator() As Single, ByRef nRecs As Integer) As Boolean
        Dim oCalc As EldeLin.CCalculationsBase
        Dim afSpot() As Single
        Dim afDelivery() As Single
        Dim afStorage() As Single
        Dim anIndex() As Integer
        Dim i As Integer
        Dim j As Integer
        Dim nNumRecs As Integer
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim nCalcIndex As Integer
        Dim fltBasis As Single
        Dim fltTempBasis As Single
        Dim fltMinimum As Single
        Dim fltMaximum As Single
        Dim fltRange As Single
        Dim fltTempIndex As Single
        Dim nTempIndex As Integer

        ' Arrays 0–2 of the net-long calculation supply spot, delivery and storage per record.
        ' Integer array 5 lists the record positions that get a fresh value. The main loop matches
        ' these positions one by one as i rises, so they are consumed in ascending order.
        oCalc = oDP.GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeCOTNetLongData, EldeLin.enuTerm.enuTermNone, New Single(0) {})
        If oCalc Is Nothing Then indCalcCOTIndex = False : Exit Function
        nRecs = oCalc.ArrayNumRec(0)
        nNumRecs = oCalc.ArrayNumRec(5)
        afSpot = modMain.CopyArray(oCalc.ArraySingleData(0))
        afDelivery = modMain.CopyArray(oCalc.ArraySingleData(1))
        afStorage = modMain.CopyArray(oCalc.ArraySingleData(2))
        anIndex = modMain.CopyArray(oCalc.ArrayIntegerData(5))

        'error handling
        If nRecs = 0 Then indCalcCOTIndex = False : Exit Function
        If nNumRecs = 0 Then indCalcCOTIndex = False : Exit Function

        'then loop thru all records
        ReDim afIndicator(nRecs - 1)
        fltMinimum = FLT_CEILING
        fltMaximum = FLT_FLOOR
        ' nStart counts the listed positions processed so far; nCalcIndex is the next record due a
        ' fresh value.
        nCalcIndex = anIndex(0)
        nStart = 0 'start  of range
        nEnd = anIndex(nNumRecs - 1)

        'loop thru indicator array
        For i = 0 To nEnd
            'if our index has been reached
            If i = nCalcIndex Then
                'get the basis for this index
                fltBasis = afSpot(nCalcIndex) - afDelivery(nCalcIndex) - afStorage(nCalcIndex)

                'get appropriate condition to CalcIndex
                If nStart < nPeriods Then
                    'if our range is less than the given periods
                    fltMinimum = System.Math.Min(fltMinimum, fltBasis)
                    fltMaximum = System.Math.Max(fltMaximum, fltBasis)
                Else
                    'if our range is greater than or equal to given periods
                    nTempIndex = anIndex(nStart - nPeriods)
                    fltTempBasis = afSpot(nTempIndex) - afDelivery(nTempIndex) - afStorage(nTempIndex)

                    'if this is the max or min - we need to recalc
                    If fltTempBasis = fltMinimum Or fltTempBasis = fltMaximum Then
                        'calc min and max since this index is gaining control
                        fltMinimum = FLT_CEILING
                        fltMaximum = FLT_FLOOR
                        For j = anIndex(nStart - nPeriods + 1) To (nCalcIndex - 1)
                            fltTempBasis = afSpot(j) - afDelivery(j) - afStorage(j)
                            fltMinimum = System.Math.Min(fltMinimum, fltTempBasis)
                            fltMaximum = System.Math.Max(fltMaximum, fltTempBasis)
                        Next
                    End If

                    'get the min/max with current values
                    fltMinimum = System.Math.Min(fltMinimum, fltBasis)
                    fltMaximum = System.Math.Max(fltMaximum, fltBasis)
                End If

                'calc range and ensure no div by zero
                fltRange = fltMaximum - fltMinimum
                If fltRange <> 0 Then
                    fltBasis = ((fltBasis - fltMinimum) / fltRange) * 100
                Else
                    fltBasis = 0
                End If

                'advance indexes
                If nStart < (nNumRecs - 1) Then
                    nStart = nStart + 1
                    nCalcIndex = anIndex(nStart)
                End If

            End If

            'set the return array
            afIndicator(i) = fltBasis

        Next

        indCalcCOTIndex = True

    End Function

    ''' <summary>
    ''' Each of these three properties reports its feature as unsupported; the Try only routes an
    ''' exception to the error log.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                SupportsTimeframe = False

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                SupportsMarketVision = False

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                SupportsHeatmap = False

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property
End Class
