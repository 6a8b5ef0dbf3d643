' Defines a zero-based volume indicator with two integer periods (defaults 12 and 26, each 1 to
' 200), computed by the library's indVolOsc from the bar volume array. Plot and GetEntryFilterData
' make the same library call, with parameter 0 as the short period and parameter 1 as the long
' one. Plot draws the result, and GetEntryFilterData returns it as one array used for both the
' long and short sides. ValidParameters enforces 1 ≤ short < long, but neither computing method
' repeats these checks.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSUtility.modUtilityMain
Imports System.Runtime.InteropServices.Marshal

'** IND_NAME: VolOsc **
'Volume Oscillator
'
'INPUTS
'   Periods  Long   - Calc Periods for Long Volume MA
'   Periods  Short  - Calc Periods for Short Volume MA
'OUTPUTS
'   Oscillator
' 
'  
Public NotInheritable Class CVolOsc
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Volume Oscillator", "VOSC", "Difference of a short and a long volume average")
        Call InitializeDisplaySettings(1, New String() {"VOSC"}, New Color() {Color.Blue})
        ' Parameter 0 is the short period and parameter 1 the long one; every later read uses
        ' these indexes.
        Call InitializeParameters(2, New String() {"Short Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {12, 26})
        Call InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 200})
        Call InitializeOptimization(New Single() {1, 1}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase _
            )

        Dim sKey As String = String.Empty
        Dim afIndicator() As Single

        Try

            With oDP

                ' Covers records 0 to NumRec, and nothing is drawn unless the call reports
                ' success. CInt rounds a fractional Single to the nearest integer, with halves
                ' going to even, so 12.5 becomes 12.
                If oIndicators.indVolOsc(0, .NumRec, .ArrVolume, CInt(Me.ParameterValue(0)), CInt(Me.ParameterValue(1)), afIndicator) Then

                    ' The end index is NumRec - 1 because NumRec is a count of records starting at
                    ' index 0.
                    Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, _
                                                manLineColor(0), manLineStyle(0), _
                                                manLineWidth(0), afIndicator, afIndicator)
                    Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

                End If

            End With

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            ' Only exceptions for which FilterNativeException returns True are caught and logged
            ' here; any other exception propagates to the caller. sKey is the text logged as
            ' native information.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

    End Sub

    '
    ' Validates Parameters
    '
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRetVal As Boolean
        Dim nSP As Integer
        Dim nLP As Integer

        Dim sKey As String = String.Empty

        Try

            nSP = CInt(ParameterValue(0))
            nLP = CInt(ParameterValue(1))

            ' The checks run in order, and the first failure sets the message. Exit Function
            ' returns the function's default False without reaching Return bRetVal. Example: 12
            ' and 26 pass, 0 and 26 stop here, and 26 and 26 stop at the third check.
            If nSP < 1 Then
                sErrorDescription = "Short Periods cannot be less than one (1)."
                Exit Function
            End If
            If nLP < 1 Then
                sErrorDescription = "Long Periods cannot be less than one (1)."
                Exit Function
            End If

            If nSP >= nLP Then
                sErrorDescription = "Short Periods cannont equal or be greater than Long Periods."
                Exit Function
            End If

            ' Reached only when all three checks pass; if an exception is caught above, the result
            ' stays False.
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
                bRetVal = oIndicators.indVolOsc( _
                            0, _
                            .NumRec, _
                            .ArrVolume, _
                            CInt(Me.ParameterValue(0)), _
                            CInt(Me.ParameterValue(1)), _
                            afLongIndicator _
                            )
                ' Both outputs then reference the same array, so a write through one is visible
                ' through the other. On failure, afShortIndicator keeps whatever the caller passed
                ' in.
                If bRetVal Then
                    afShortIndicator = afLongIndicator
                End If
                ' Set to False whether or not the calculation succeeded.
                bSeperateArrays = False

            End With

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function 'GetEntryFilterData

End Class 'CVolOsc
