Imports System.Math
Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports OSIndi.modIndicators

#Region " Class CRelativeStrength "

''' <summary>
''' Relative Strength
''' </summary>
''' <remarks>
''' Returns the relative strength of the symbol compared with another symbol.
''' </remarks>
Public NotInheritable Class CRelativeStrength

    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Relative Strength", "RS", "Relative strength of the symbol compared with another symbol")
        Call InitializeDisplaySettings(1, New String() {"RS"}, New Color() {Color.Blue})
        Call InitializeParameters(3, New String() {"Period", "Symbol", "Unit"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeString, enuParamType.enuParamTypeInteger}, New Single() {20, 0, 1})
        Call InitializeParametersString(1, New Integer() {1}, New String() {"SPY"})
        Call InitializeParameterDisplaySettings(New Single() {3, 0, 1}, New Single() {100, 0, 2})
        Call InitializeOptimization(New Single() {3, 0, 1}, New Single() {100, 0, 2}, New Single() {1, 0, 1}, New Boolean() {True, False, False})
    End Sub

#Region "Constants"

    'Parameter enumerations.
    Private Const mnPARAM_PERIOD As Integer = 0
    ''' <summary>
    ''' Positions in the parameter list. The period and unit are read as numbers, and the comparison
    ''' symbol at position 1 is read as a string.
    ''' </summary>
    Private Const mnPARAM_SYMBOL As Integer = 1
    Private Const mnPARAM_UNIT As Integer = 2

    'Value for bars without indicator data.
    Private Const FLT_FLOOR As Single = -3.4028235E+38F

#End Region

#Region " Methods "

#Region " Public "

    ''' <summary>
    ''' ValidParameters for CRelativeStrength.
    ''' </summary>
    ''' <param name="sErrorDescription">String containing text that is reported if a Validation Error occurs.</param>
    ''' <returns>Boolean value.</returns>
    ''' <remarks>
    ''' Are the parameters for the Indicator Data Valid?
    ''' </remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            'The parameters for the Indicator should be tested here.
            If ParameterValue(mnPARAM_PERIOD) < 2 Then

                ' The accepted range is 2 through 100 inclusive.
                sErrorDescription = "Period must be greater than two (2)."
                Return False

            End If

            If ParameterValue(mnPARAM_PERIOD) > 100 Then

                sErrorDescription = "Period cannot be greater than one hundred (100)."
                Return False

            End If

            ' Only 1 and 2 pass, because PlotIndicator casts the value straight to enuUnitType
            ' with no further check.
            If ParameterValue(mnPARAM_UNIT) < 1 Or ParameterValue(mnPARAM_UNIT) > 2 Then

                sErrorDescription = "Invalid Unit value!"
                Return False

            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Plot(Overrides) method for the CRelativeStrength class.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="oPlot">System Ex Plot</param>
    ''' <param name="oSignals">Vote Line</param>
    ''' <remarks>
    ''' Computes the indicator through PlotIndicator and plots it with an auto scale.
    ''' </remarks>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)

        Dim sNativeInfo As String = String.Empty
        Dim afIndicator() As Single

        Try

            ' The Boolean result is ignored, so a failed computation just draws nothing.
            PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' GetEntryFilterData for CRelativeStrength.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="afLongIndicator">Filter Data array for Long Signals</param>
    ''' <param name="afShortIndicator">Filter Data array for Short Signals</param>
    ''' <param name="bSeperateArrays">Indicates that Symmetric Filter data should share array</param>
    ''' <returns>Boolean value</returns>
    ''' <remarks>
    ''' Entry Filter data returns the data for filtering and confirming long_entry and short entry signals.
    ''' The same array is returned for long and short signals.
    ''' </remarks>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
                                                 ByVal oIndicators As CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try

            ' Set first, so it is False on every return path, failures included.
            bSeperateArrays = False

            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
                Return False
            End If

            ' Both outputs now refer to one array. On failure the short array is left as the
            ' caller passed it.
            afShortIndicator = afLongIndicator
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

#End Region

#Region " Private "

    ''' <summary>
    ''' PlotIndicator for CRelativeStrength.
    ''' </summary>
    ''' <param name="oDP">Data Provider</param>
    ''' <param name="afIndicator">Relative Strength values</param>
    ''' <param name="oIndicators">Indicator Library</param>
    ''' <param name="oPlot">Plot object</param>
    ''' <param name="bShouldPlot">Bool indicating plotting</param>
    ''' <returns>Boolean value.</returns>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                   ByRef afIndicator() As Single, _
                                   ByVal oIndicators As CIndicatorLibBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bShouldPlot As Boolean) As Boolean

        Dim bRet As Boolean
        Dim sSymbol As String
        Dim nBars As Integer
        Dim afCompareClose() As Single
        ' nStart is never assigned, so it stays 0 and every range below begins at bar 0.
        Dim nStart As Integer, nPeriod As Integer
        ' The cast runs before any check, on the raw parameter value.
        Dim eUnit As enuUnitType = CType(ParameterValue(mnPARAM_UNIT), enuUnitType)

        If Not (oDP.NumRec > 0) Then
            Return False
        End If

        ' CInt rounds to nearest with ties to even, so 2.5 becomes 2 and 3.5 becomes 4. The period
        ' must then be below the bar count, so 50 bars allow at most 49.
        nPeriod = CInt(ParameterValue(mnPARAM_PERIOD))
        If Not (nPeriod < oDP.NumRec) Then
            Return False
        End If

        'Get the close values of the symbol to compare with.
        sSymbol = ParameterValueString(mnPARAM_SYMBOL)
        nBars = oDP.NumRec
        afCompareClose = modMain.GetClose(oDP, sSymbol, String.Empty, String.Empty)

        ' Without a comparison series, bRet stays False and afIndicator is left as passed in.
        If afCompareClose IsNot Nothing Then

            'Fill the array with the values by calling the indicator function.
            bRet = oIndicators.indRelativeStrength(nStart, _
                                                   nBars, _
                                                   nPeriod, _
                                                   eUnit, _
                                                   oDP.ArrClose, _
                                                   afCompareClose, _
                                                   afIndicator)

            'Pad the array up to the bar count.
            If afIndicator.Length < oDP.NumRec Then
                ' Preserve keeps the computed values. Slots added here start at 0.
                ReDim Preserve afIndicator(oDP.NumRec - 1)
                For i As Integer = nStart + nBars To oDP.NumRec - 1
                    ' FLT_FLOOR equals Single.MinValue. The i > 0 test keeps i - 1 in range, and
                    ' the final bar copies its predecessor instead of holding the floor.
                    afIndicator(i) = FLT_FLOOR
                    If i > 0 AndAlso i + 1 = oDP.NumRec Then
                        afIndicator(i) = afIndicator(i - 1)
                    End If
                Next
            End If

            ' oPlot is Nothing when called from GetEntryFilterData, hence the IsNothing test.
            ' Drawing starts after the first nPeriod bars, so with period 14 and 100 bars, bars 14
            ' through 99 are drawn.
            If bRet And bShouldPlot And Not IsNothing(oPlot) Then

                'Call the indicator data plot with variable fill. 
                oPlot.PlotFullIndicator(nStart + nPeriod, _
                       nBars + nStart - 1, _
                       afIndicator, _
                       manLineColor(0), _
                       manLineStyle(0), _
                       manLineWidth(0), _
                       afIndicator, _
                       afIndicator)

                'Call the auto scale plot.
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

            End If

        End If

        Return bRet

    End Function

#End Region

#End Region

End Class

#End Region
