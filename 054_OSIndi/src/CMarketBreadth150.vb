' Shows the market-breadth series selected by enuAbove150MA on a fixed 0 to 100 scale. The
' constructor passes that selector and the indicator names to CMarketBreadthBase. PlotScale draws
' labelled ticks at 0, 50 and 100, and GetMinMax produces bounds of 0 and 100 for every bar to
' match that scale.
Option Explicit On
Option Strict On

Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CMarketBreadth150
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New(CIndicatorLibBase.enuMarketBreadthIndicator.enuAbove150MA, "Market Breadth Above 150 MA", "MB_150MA")
    End Sub

#Region "Exposed Methods"

    Public Overrides Sub PlotScale(ByVal oPlot As CSystemPlotBase, afMinIndicator() As Single, afMaxIndicator() As Single)

        Const sPROC As String = "CMarketBreadth150.PlotScale()"

        Dim sNativeError As String = String.Empty

        Try

            ' The three tick positions pair with the three labels in order, drawn in the scale
            ' colour from the plot palette.
            Call oPlot.PlotFullScaleCustom(3, New Single() {0, 50, 100}, New String() {"0", "50", "100"}, afMinIndicator, afMaxIndicator, False, oPlot.Palette(enuPCDPalette.enuPalScale))

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Set min / max for market breadth.
    ''' </summary>
    Public Overrides Sub GetMinMax(afIndicator As Single(), ByRef afMinIndicator As Single(), ByRef afMaxIndicator As Single())

        Const sPROC As String = "CMarketBreadth150.GetMinMax()"

        Dim nPos As Integer
        Dim sNativeError As String = String.Empty

        Try

            ' Only the length of afIndicator is used. ReDim fills Singles with 0, so the minimum
            ' stays 0 for every bar. For 250 bars this gives 250 zeros and 250 values of 100, and
            ' an empty input gives two empty arrays.
            ReDim afMinIndicator(afIndicator.Length - 1)
            ReDim afMaxIndicator(afIndicator.Length - 1)
            For nPos = 0 To afMaxIndicator.Length - 1
                afMaxIndicator(nPos) = 100
            Next nPos

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

#End Region

End Class
