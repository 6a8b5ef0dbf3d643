' Computes the lowest low over a rolling number of bars and presents it as a price-based indicator
' with one parameter, Periods. The constructor registers Periods with a default of 20 and a
' display and optimization range of 1 to 200 in steps of 1. Plot and GetEntryFilterData both pass
' the bar lows and the Periods value to indLowestLow. They act only when that call reports
' success, so a failed calculation draws nothing and yields False. ValidParameters enforces the
' lower bound of 1.
Option Strict On
Option Explicit On

Imports EldeLin
Imports System.Runtime.InteropServices


''' <summary>
''' Headers for indicator functions
''' </summary>
Public NotInheritable Class CLowestLow
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Lowest Low Price", "LLV", "Lowest low over the periods")
        Call InitializeDisplaySettings(1, New String() {"LLV"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub


#Region "Exposed Methods"

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROC As String = "CLowestLow.Plot()"

        Dim afIndicator() As Single
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                ' CInt rounds the Single parameter to the nearest whole number, so a stored 20.0
                ' becomes 20. NumRec is passed as the count of bars, while the plot below ends at
                ' the last index, NumRec - 1.
                If oIndicators.indLowestLow(0, .NumRec, .ArrLow(), CInt(mafParamValue(0)), afIndicator) Then
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''	Allows user to verify user parameters
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROC As String = "CLowestLow.ValidParameters()"

        Dim sNativeError As String = String.Empty

        Try

            ' Only the lower bound is tested here; the limit of 200 lives in the constructor's
            ' display and optimization settings. For example, 0 fails with the message below and 1
            ' passes. A caught exception ends the function without a Return, giving False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Number of periods needs to be at least 1."
                Return False
            End If

            Return True

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROC As String = "CLowestLow.GetEntryFilterData()"

        Dim bReturnCode As Boolean
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                bReturnCode = oIndicators.indLowestLow(0, .NumRec, .ArrLow(), CInt(mafParamValue(0)), afLongIndicator)
                If bReturnCode Then
                    ' Clone gives the short side its own copy, so a caller that alters one array
                    ' leaves the other unchanged. When the calculation fails, afShortIndicator is
                    ' not assigned here.
                    afShortIndicator = CType(afLongIndicator.Clone, Single())
                End If

                bSeperateArrays = False
            End With

            ' The result of indLowestLow is passed straight through. A caught exception skips this
            ' Return, and the function ends with the Boolean default, False.
            Return bReturnCode

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function

#End Region

End Class
