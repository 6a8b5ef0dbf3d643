' Maps each bar's date onto a seasonal curve carried by the data provider, giving one value per
' bar for plotting or for use as an entry filter. Plot and GetEntryFilterData both call
' indSeasonality, which needs the provider to be a COTDPBase with seasonality data loaded. That
' function scales each bar's day of year onto the curve's index range. The indicator takes no
' parameters and returns False for its timeframe, MarketVision and heatmap support properties.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Public NotInheritable Class CSeasonalityIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' No parameters are registered; the indicator draws a single blue "Seasonality" line.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Seasonality", "SEAFUT", "Seasonal curve value at each bar")
        Call InitializeDisplaySettings(1, New String() {"Seasonality"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub
    Public Const FLT_FLOOR As Single = -1.0E+38F
    Public Const FLT_CEILING As Single = 1.0E+38F

    ''' <summary>
    ''' CType throws InvalidCastException when the provider is not a COTDPBase. When the curve is
    ''' computed, the short filter points at the same array as the long one; otherwise the result is
    ''' False and afShortIndicator is left as passed in.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CSeasonalityIndicator.GetEntryFilterData"
        
        Dim bGotIt As Boolean
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            bGotIt = indSeasonality(CType(oDP, COTDPBase), afLongIndicator)
            If bGotIt Then
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
            GetEntryFilterData = bGotIt
                        
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
        
    End Function

    ''' <summary>
    ''' Draws only when indSeasonality succeeds, so a provider without seasonality data plots
    ''' nothing.
    ''' </summary>
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Const sPROC As String = "CSeasonalityIndicator.Plot"

        Dim sNativeErrInfo As String = String.Empty
        Dim afIndicator() As Single
        
        Try
            If indSeasonality(CType(oDP, COTDPBase), afIndicator) Then
                '
                ' Draw the picture
                '
                Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
        
    End Sub

    ''' <summary>
    ''' With no parameters there is nothing to check, so the setup is always reported valid.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CSeasonalityIndicator.ValidParameters"
        Dim sNativeErrInfo As String = String.Empty
        Try
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Const sPROC As String = "CSeasonalityIndicator.SupportsTimeframe"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Const sPROC As String = "CSeasonalityIndicator.SupportsMarketVision"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap As Boolean
        Get
            Const sPROC As String = "CSeasonalityIndicator.SupportsHeatmap"

            Dim sNativeErrInfo As String = String.Empty

            Try
                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            Finally
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the provider has no seasonality data, when the curve has no points, or
    ''' when there are no bars. Otherwise each bar takes the curve point at the same fraction of the
    ''' year.
    ''' </summary>
    Private Shared Function indSeasonality(oDP As COTDPBase, ByRef afIndicator() As Single) As Boolean
        Const sPROC As String = "indSeasonality"

        Dim nIndex As Integer
        Dim afSeason() As Single
        Dim nNumRecs As Integer
        Dim adDates() As Date

        If oDP.SeasonalityData Is Nothing Then Return False

        nNumRecs = oDP.SeasonalityData.NumRecs

        If (nNumRecs = 0) Or (oDP.NumRec = 0) Then Return False

        afSeason = oDP.SeasonalityData.Data()
        adDates = oDP.ArrDate()

        ReDim afIndicator(oDP.NumRec)

        ' The divisor is 366 in leap years and 365 otherwise, so the last day of any year maps to
        ' the curve's last index. For example, with a 53-point curve in a non-leap year, day 365
        ' gives 52 and day 1 gives 1/365 × 52 ≈ 0.14, which rounds to 0. In a leap year, day 183
        ' gives 183/366 × 52 = 26.
        For nIndex = 0 To oDP.NumRec - 1
            If Date.IsLeapYear(adDates(nIndex).Year) Then
                afIndicator(nIndex) = afSeason(CInt(Math.Round((adDates(nIndex).DayOfYear / 366) * (nNumRecs - 1))))
            Else
                afIndicator(nIndex) = afSeason(CInt(Math.Round((adDates(nIndex).DayOfYear / 365) * (nNumRecs - 1))))
            End If
        Next nIndex
        Return True
    End Function
End Class
