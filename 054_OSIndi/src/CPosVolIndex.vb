' Computes the Positive Volume Index from closing prices and volume over all records, using the
' indicator library, and either draws it or hands it out as entry-filter data. The indicator takes
' no parameters, so parameter validation always succeeds. Both Plot and GetEntryFilterData call
' the same library routine independently, and nothing is kept between calls.
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Public NotInheritable Class CPosVolIndex
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeAccumulation)
        Call InitializeDescription("Positive Volume Index", "PVI", "Positive volume index")
        Call InitializeDisplaySettings(1, New String() {"PVI"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE As String = "Plot()"

        Dim sStack As String = String.empty

        Try

            Dim afIndi() As Single

            With oDP

                ' The plot happens only when the library reports success; on failure nothing is
                ' drawn.
                If oIndicators.indPosVolumeIndex(0, .NumRec, .ArrClose(), .ArrVolume(), afIndi) Then

                    ' The same array serves as the line and as its lower and upper bounds, so the
                    ' plot's vertical range follows the index values alone.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIndi, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndi, afIndi)
                    oPlot.PlotFullScaleAuto(afIndi, afIndi)

                End If

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "ValidParameters()"

        Dim sStack As String = String.empty

        Try

            ' Without parameters there is nothing to reject.
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData()"

        Dim sStack As String = String.empty

        Try

            With oDP

                ' The series lands in afLongIndicator, and the library's success flag becomes the
                ' result.
                GetEntryFilterData = oIndicators.indPosVolumeIndex(0, .NumRec, .ArrClose(), .ArrVolume(), afLongIndicator)

                ' On success, the short output is the very same array object as the long one,
                ' because arrays are reference types, and not a copy.
                If GetEntryFilterData = True Then afShortIndicator = afLongIndicator
                ' Reported as not separate even when the calculation failed.
                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

End Class
