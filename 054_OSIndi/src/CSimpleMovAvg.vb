' Computes a simple moving average of closing prices, either for drawing on the price chart or as
' entry-filter data. The constructor registers one blue line and one integer "Periods" parameter
' (default 20, range 1 to 200). ValidParameters rejects periods below one. Plot and
' GetEntryFilterData both ask the indicator library for the same series. Each of these three
' methods catches an exception only when the native-exception filter accepts it, logs it, and
' leaves its result at the default, False.
Option Strict Off
Option Explicit On

Imports System.Math
Imports OSUtility

Public NotInheritable Class CSimpleMovAvg
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Simple Moving Average", "SMA", "Simple moving average of closing prices")
        Call InitializeDisplaySettings(1, New String() {"SMA"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    ''' <summary>Positions of the parameters in mafParamValue.</summary>
    Public Enum enuParameters
        ''' <summary>
        ''' Index 0 of the parameter array; the methods below use the literal 0 rather than this
        ''' enum member.
        ''' </summary>
        eLength = 0
    End Enum

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sProcName As String = String.Empty
        Dim afMA() As Single

        Try
            With oDP
                ' The period is rounded with CInt, which rounds halves to even, so a stored 20.5
                ' becomes 20. The line is drawn only when the library call reports success, and it
                ' runs from bar 0 to the last bar, NumRec - 1.
                If oIndicators.indSimpleMovAvg(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afMA) Then
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afMA, manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sProcName As String = String.Empty

        Try
            ' Exiting without setting the result leaves it False. A period of 0.5 fails here,
            ' while 1.4 passes and is later rounded to 1.
            If mafParamValue(0) < 1 Then
                ' Length of moving average
                sErrorDescription = "Periods cannot be less than one (1)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sProcName As String = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indSimpleMovAvg(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
                ' Arrays are reference types, so the short side receives the very same array as
                ' the long side. This assignment happens even when the library call returned
                ' False.
                afShortIndicator = afLongIndicator
                bSeperateArrays = False
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

End Class
