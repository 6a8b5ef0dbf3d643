' Computes a commodity selection index for futures and commodity symbols from bar highs, lows and
' closes plus the symbol's margin and price factor. Plot and GetEntryFilterData both route through
' the private PlotIndicator. PlotIndicator checks the inputs, reads the symbol properties, gets
' the values from oIndicators.indCommoditySelectionIndex, and draws them only on the Plot path.
' Periods and Commission are read from mafParamValue through two index constants, so the parameter
' order in the constructor must match them.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin


Public NotInheritable Class CCommoditySelectionIndex
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Commodity Selection Index", "CSI", "Commodity selection index from margin and price factor")
        Call InitializeDisplaySettings(1, New String() {"CSI"}, New Color() {Color.Blue})
        ' Parameter 0 is the integer Periods (default 14) and parameter 1 is the float Commission
        ' (default 0). Their display bounds are 1–200 and 0–100.
        Call InitializeParameters(2, New String() {"Periods", "Commission"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {14, 0})
        Call InitializeParameterDisplaySettings(New Single() {1, 0}, New Single() {200, 100})
        ' Only Periods is optimized, stepping by 1. Commission carries a step of 5 but is not
        ' enabled for optimization.
        Call InitializeOptimization(New Single() {1, 0}, New Single() {200, 100}, New Single() {1, 5}, New Boolean() {True, False})
    End Sub

    ''' <summary>
    ''' These are positions in mafParamValue, matching the order given to InitializeParameters.
    ''' </summary>
    Private Const mnPARAM_PERIODS As Integer = 0
    Private Const mnPARAM_COMMISSION As Integer = 1

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Both checks repeat those in PlotIndicator; an early exit leaves the result False
            ' with the message set.
            If mafParamValue(mnPARAM_PERIODS) < 1 Then
                sErrorDescription = "Periods must be greater than or equal to one (1)."
                Exit Function
            End If

            If mafParamValue(mnPARAM_COMMISSION) < 0 Then
                sErrorDescription = "Commisison must be greater than or equal to zero (0)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeInfo As String = String.Empty
        Dim afCommoditySelectionIndex() As Single

        Try
            ' The local array only carries the values being drawn; nothing is handed back to the
            ' caller.
            Call PlotIndicator(oDP, afCommoditySelectionIndex, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            bSeperateArrays = False

            ' Passing Nothing for the plot works because bShouldPlot is False, so PlotIndicator
            ' never uses oPlot.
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
    ''' <summary>
    ''' Returns False without computing when the symbol is not a future or commodity, a parameter is
    ''' out of range, there are no bars, or Periods exceeds the bar count. Otherwise it returns the
    ''' library call's result.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim oOtDP As EldeLin.COTDPBase
        Dim bReturnValue As Boolean

        ' This Exit Function returns the default False.
        If oDP.SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeFuture And oDP.SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeCommodity And oDP.SymbolType <> EldeLin.enuSymbolType.enuSymbolTypeCommodity Then Exit Function

        If mafParamValue(mnPARAM_PERIODS) < 1 Then PlotIndicator = False : Exit Function
        If mafParamValue(mnPARAM_COMMISSION) < 0 Then PlotIndicator = False : Exit Function
        If oDP.NumRec < 1 Then PlotIndicator = False : Exit Function
        ' Example: 14 periods with 10 bars stops here, while 14 periods with 14 bars proceeds.
        If mafParamValue(mnPARAM_PERIODS) > (oDP.NumRec) Then PlotIndicator = False : Exit Function

        'get sybol properties
        oOtDP = CType(oDP, EldeLin.COTDPBase)
        Dim oSymbol As EldeLin.INSSymbol = oOtDP.GetSymbolObject
        If IsNothing(oSymbol) Then PlotIndicator = False : Exit Function
        Dim dbMarginReq As Double = oSymbol.Margin
        Dim dbPriceFactor As Double = oSymbol.PriceFactor
        ' Margin and price factor are already held in locals, so nothing reads the symbol after
        ' Dispose.
        oSymbol.Dispose()

        ' The calculation starts at record 0 and covers all NumRec bars. Periods goes through
        ' CInt, which rounds, and Commission is passed as a Single.
        bReturnValue = oIndicators.indCommoditySelectionIndex(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, dbMarginReq, dbPriceFactor, CInt(mafParamValue(mnPARAM_PERIODS)), mafParamValue(mnPARAM_COMMISSION), afIndicator)

        If bReturnValue And bShouldPlot Then
            ' The indicator serves as both high and low bounds, so PlotFullScaleAuto fits the pane
            ' to the indicator's own range.
            oPlot.PlotFullIndicator(0, (oDP.NumRec - 1), afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
        End If

        PlotIndicator = bReturnValue

    End Function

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
