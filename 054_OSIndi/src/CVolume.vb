' Shows raw bar volume, with no parameters and no library calculation. Plot passes the data
' provider's volume array straight to the volume plotting call. GetEntryFilterData returns that
' same array as both the long and short data. ValidParameters always reports success because there
' is nothing to check.
Option Strict On
Option Explicit On

Imports EldeLin
Imports System.Runtime.InteropServices.Marshal

'*
'* IND_NAME: Volume
'*
Public NotInheritable Class CVolume
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)
        Call InitializeDescription("Volume", "VOL", "Volume of each bar")
        Call InitializeDisplaySettings(1, New String() {"Volume"}, New Color() {Color.Blue})
        ' Declares zero parameters with empty arrays; no parameter display or optimization ranges
        ' are initialized.
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overloads Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotExBase, _
            ByVal oSignals As CVoteLineBase _
            )

        Dim sKey As String = String.Empty

        Try

            With oDP
                ' Draws records 0 to NumRec - 1 directly from ArrVolume; with no records the end
                ' index is -1.
                Call oPlot.PlotVolumeIndicator(0, .NumRec - 1, .ArrVolume, _
                            manLineColor(0), manLineStyle(0), manLineWidth(0))
            End With

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            ' Only exceptions for which FilterNativeException returns True are caught and logged;
            ' all others reach the caller.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

    End Sub

    '
    ' Validates Parameters
    '
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bRetVal As Boolean
        Dim sKey As String = String.Empty

        Try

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

                ' Both outputs receive what ArrVolume returns, with no calculation, so success
                ' does not depend on the period or on the number of records.
                afLongIndicator = oDP.ArrVolume
                afShortIndicator = oDP.ArrVolume
                bSeperateArrays = False
                ' The result is True unless a caught exception occurs before this line.
                bRetVal = True

            End With

        Catch oEx As Exception When FilterNativeException(GetExceptionPointers, sKey)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKey, False)
        End Try

        Return bRetVal

    End Function 'GetEntryFilterData

End Class 'CVolume
