' Exposes a price-based indicator with no parameters: it passes the high and low arrays to the
' library and, on success, draws the result through PlotPriceIndicator or returns it as
' entry-filter data. Plot and GetEntryFilterData each make the library call themselves rather than
' sharing a helper, so any change to the inputs must be made in both.
Imports EldeLin

Public NotInheritable Class CMedianPrice
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Median Price", "MP", "Median of high and low")
        Call InitializeDisplaySettings(1, New String() {"MP"}, New Color() {Color.Blue})
        ' With zero parameters and empty arrays, no parameter display or optimization settings
        ' need to be registered.
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "CMedianPrice.Plot"

        Dim sNativeStack As String = String.Empty

        Dim afMedianPrice() As Single

        Try

            With oDP

                ' Nothing is drawn when the library call returns False.
                If oIndicators.indMedianPrice(0, .NumRec, .ArrHigh, .ArrLow, afMedianPrice) Then

                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afMedianPrice, manLineColor(0), manLineStyle(0), manLineWidth(0))

                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "CMedianPrice.ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' There is nothing to check, so only an exception that the filter accepts can make
            ' this return False.
            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "CMedianPrice.GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            With oDP

                bSeperateArrays = False

                ' If the library returns False, control falls out of the With block and the
                ' function returns its default False, leaving afShortIndicator unassigned.
                If oIndicators.indMedianPrice(0, .NumRec, .ArrHigh, .ArrLow, afLongIndicator) Then

                    ' Both sides receive one array object, which is why bSeperateArrays is False.
                    afShortIndicator = afLongIndicator

                    Return True

                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

End Class
