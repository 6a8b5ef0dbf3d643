' Defines a volume-based indicator with one integer period (default 20, range 2 to 200), computed
' by the library's indSimpleMovAvg over ArrVolume. Plot and GetEntryFilterData both delegate to
' the private PlotIndicator. That method repeats the period check, runs the calculation and draws
' only when asked. Plot discards the success flag. GetEntryFilterData passes no plot object and
' returns the series as one array shared by the long and short sides.
Option Strict On
Option Explicit On

Imports EldeLin
Imports System.Runtime.InteropServices.Marshal

''' **********************************************************************************
''' IND_NAME: Volume Moving Average
''' 
''' INPUTS
'''   ' Periods     - Calc Periods for Moving Average
''' OUTPUTS
'''   ' NONE
''' 
''' METHODOLOGY:
''' 
''' **********************************************************************************
Public NotInheritable Class CVolumeMA
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)
        Call InitializeDescription("Volume Moving Average", "VMA", "Moving average of volume")
        Call InitializeDisplaySettings(1, New String() {"VMA"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    '** Array Index Contstants for Parameter Array
    Private Const mnPARAM_PERIODS As Integer = 0

    '
    ' Validates Paramets
    '
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRetVal As Boolean
        Dim sKey As String = String.Empty

        Try

            ' The raw Single is compared before any rounding, so 1.9 fails. Exit Function returns
            ' the default False. PlotIndicator repeats this same test.
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                sErrorDescription = "Periods must be at least two (2)"
                Exit Function
            End If
            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal '-- return the result of the function

    End Function 'ValidParameters

    Public Overloads Overrides Sub Plot( _
                    ByVal oDP As CNSDPBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal oPlot As CSystemPlotExBase, _
                    ByVal oSignals As CVoteLineBase _
                    )

        Dim sKey As String = String.Empty
        Dim afIndicator() As Single

        Try

            ' The success flag is ignored, so a failed calculation simply draws nothing.
            ' afIndicator is filled by the call and not used afterwards.
            Call PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            ' Only exceptions for which FilterNativeException returns True are caught and logged,
            ' including any thrown inside PlotIndicator.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

    End Sub

    Public Overrides Function GetEntryFilterData( _
    ByVal oDP As CNSDPBase, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByRef afLongIndicator() As Single, _
    ByRef afShortIndicator() As Single, _
    ByRef bSeperateArrays As Boolean _
    ) As Boolean

        Dim bRetVal As Boolean
        Dim sKey As String = String.Empty

        Try

            ' Set before the calculation, so it is False even when the method exits early.
            bSeperateArrays = False

            ' On failure, Exit Function returns the default False, and afShortIndicator is left as
            ' the caller passed it.
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
                bRetVal = False
                Exit Function
            End If

            ' Both outputs now reference the same array, so a write through either is visible
            ' through the other.
            afShortIndicator = afLongIndicator
            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Shared worker that returns False without calling the library when the period is under 2;
    ''' otherwise it returns the library's own flag. It has no Try block, so exceptions go to the
    ''' calling method's filtered handler.
    ''' </summary>
    Private Function PlotIndicator( _
    ByVal oDP As CNSDPBase, _
    ByRef afIndicator() As Single, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByVal oPlot As CSystemPlotBase, _
    ByVal bShouldPlot As Boolean _
    ) As Boolean

        Dim bRetVal As Boolean

        If mafParamValue(mnPARAM_PERIODS) < 2 Then
            Return False
        End If

        bRetVal = oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrVolume, _
                                             CInt(mafParamValue(mnPARAM_PERIODS)), _
                                             afIndicator)

        ' Drawing requires both success and bShouldPlot, and only then is oPlot dereferenced. That
        ' is why GetEntryFilterData can pass Nothing for it.
        If (bRetVal) And bShouldPlot Then

            Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, _
                                        manLineColor(0), manLineStyle(0), _
                                        manLineWidth(0), afIndicator, afIndicator)
            Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
        End If

        Return bRetVal

    End Function
End Class 'CVolumeMA
