' Defines a zero-based indicator with one integer period (default 12, range 2 to 200). It is
' computed by the library's indPriceRateOfChange, applied to ArrVolume in place of a price array.
' Plot and GetEntryFilterData both go through the private PlotIndicator. That method guards the
' record count and the period, runs the calculation and draws only when asked. GetEntryFilterData
' passes no plot object and returns the series as one array shared by the long and short sides.
Option Strict On
Option Explicit On


Imports EldeLin
Imports System.Runtime.InteropServices.Marshal

''' **********************************************************************************
''' IND_NAME: Volume Rate of Change
''' 
''' INPUTS
'''   ' Periods     - Calc Periods for Rate of Change
''' OUTPUTS
'''   ' NONE
''' 
''' METHODOLOGY:
''' 
''' **********************************************************************************
Public NotInheritable Class CVolumeROC
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Volume Rate of Change", "VROC", "Percentage change of volume")
        Call InitializeDisplaySettings(1, New String() {"VROC"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {12})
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

            ' The raw Single is compared, so 1.5 fails; for whole numbers, "greater than one" is
            ' the same bound as at least two. Exit Function returns the default False.
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                sErrorDescription = "Periods must be greater than one (1)."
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
        Dim aflIndicator() As Single

        Try

            ' The success flag is ignored, so any failed guard or calculation simply draws
            ' nothing.
            Call PlotIndicator(oDP, aflIndicator, oIndicators, oPlot, True)

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            ' Only exceptions for which FilterNativeException returns True are caught and logged,
            ' including those thrown inside PlotIndicator.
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

            ' Set before the calculation, so it is False even on an early exit.
            bSeperateArrays = False

            ' Nothing is passed for the plot object, which is safe because bShouldPlot is False.
            ' On failure, Exit Function returns the default False.
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
                bRetVal = False
                Exit Function
            End If

            ' Both outputs reference one array, so a write through either is visible through the
            ' other.
            afShortIndicator = afLongIndicator
            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function

    ''' <summary>
    ''' Shared worker that applies three guards in order before calling the library, returning False
    ''' at the first one that fails. It has no Try block, so exceptions reach the caller's handler.
    ''' </summary>
    Private Function PlotIndicator( _
            ByVal oDP As CNSDPBase, _
            ByRef afIndicator() As Single, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal bShouldPlot As Boolean _
            ) As Boolean

        Dim bRetVal As Boolean

        ' Rejecting an empty data set first means the plotting end index NumRec - 1 is never -1
        ' here.
        If oDP.NumRec < 1 Then
            Return False
        End If

        ' The period may not exceed the record count: with NumRec 10, a period of 12 returns
        ' False, while 10 passes. With NumRec 12, a period of 12.5 fails even though CInt would
        ' make it 12.
        If mafParamValue(mnPARAM_PERIODS) > oDP.NumRec Then
            Return False
        End If

        ' Repeats the ValidParameters bound, so an unvalidated period never reaches the library.
        If mafParamValue(mnPARAM_PERIODS) < 2 Then
            Return False
        End If

        ' Volume goes where a price array would; CInt rounds the period, with halves going to
        ' even.
        bRetVal = oIndicators.indPriceRateOfChange(0, oDP.NumRec, oDP.ArrVolume, CInt(mafParamValue(mnPARAM_PERIODS)), afIndicator)

        ' Drawing requires success and bShouldPlot, and only then is oPlot dereferenced.
        If (bRetVal) And bShouldPlot Then

            Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

        End If

        Return bRetVal

    End Function

End Class 'CVolumeROC
