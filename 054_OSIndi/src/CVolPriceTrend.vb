' Defines an accumulation-type indicator with one integer period (default 14, range 2 to 200),
' computed by the library's indVolumePriceTrend from the closing-price and volume arrays. Plot
' draws the series across all records. GetEntryFilterData returns the same calculation as a single
' array shared by the long and short sides. All three methods read the period straight from
' mafParamValue. Only ValidParameters checks that it is at least two.
Option Strict On
Option Explicit On


Imports EldeLin
Imports OSUtility.modUtilityMain
Imports System.Runtime.InteropServices.Marshal

''' ********************************************************************************
''' IND_ NAME: Volume Price Trend Indicator (VPT)
''' 
''' INPUTS
'''   ' NONE
''' OUTPUTS
'''   ' NONE
''' 
''' METHODOLOGY:
''' 
''' **********************************************************************************
Public NotInheritable Class CVolPriceTrend
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeAccumulation)
        Call InitializeDescription("Volume Price Trend", "VPTR", "Volume price trend")
        Call InitializeDisplaySettings(1, New String() {"VPT"}, New Color() {Color.Blue})
        ' The period sits at index 0 of mafParamValue, which Plot, ValidParameters and
        ' GetEntryFilterData all read directly.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overloads Overrides Sub Plot( _
                            ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal oPlot As CSystemPlotExBase, _
                            ByVal oSignals As CVoteLineBase _
                            )

        Dim sKey As String = String.Empty
        Dim aflIndicator() As Single

        Try

            With oDP
                ' Close comes before volume in the argument list. The period goes through CInt, so
                ' 14.5 becomes 14. Nothing is drawn unless the call reports success.
                If oIndicators.indVolumePriceTrend(0, .NumRec, .ArrClose, .ArrVolume, CInt(mafParamValue(0)), aflIndicator) Then

                    ' The last plotted index is NumRec - 1 because NumRec counts records from
                    ' index 0.
                    Call oPlot.PlotFullIndicator(0, .NumRec - 1, aflIndicator, _
                                                manLineColor(0), manLineStyle(0), _
                                                manLineWidth(0), aflIndicator, aflIndicator)
                    Call oPlot.PlotFullScaleAuto(aflIndicator, aflIndicator)

                End If

            End With


        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            ' Only exceptions for which FilterNativeException returns True are caught and logged;
            ' all others propagate to the caller.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

    End Sub

    '
    ' Validates Paramets
    '
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRetVal As Boolean

        Dim sKey As String = String.Empty

        Try

            ' The comparison uses the raw Single, so 1.9 fails here even though CInt would later
            ' round it to 2. Exit Function returns the default False without reaching Return
            ' bRetVal.
            If mafParamValue(0) < 2 Then
                sErrorDescription = "Periods cannot be less than two (2)."
                Exit Function
            End If

            bRetVal = True

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal '-- return the result of the function

    End Function 'ValidParameters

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

            With oDP
                bRetVal = oIndicators.indVolumePriceTrend( _
                            0, _
                            .NumRec, _
                            .ArrClose, _
                            .ArrVolume, _
                            CInt(mafParamValue(0)), _
                            afLongIndicator _
                            )
                ' Both outputs reference one array, so a write through either is visible through
                ' the other. On failure, afShortIndicator is left as the caller passed it.
                If bRetVal Then
                    afShortIndicator = afLongIndicator
                End If
                ' Set to False even when the calculation fails.
                bSeperateArrays = False

            End With

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function 'GetEntryFilterData

End Class 'CVolPriceTrend
