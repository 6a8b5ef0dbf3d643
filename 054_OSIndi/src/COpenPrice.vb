' Presents each bar's opening price as an indicator. Plot overlays the open series on the price
' chart, and GetEntryFilterData returns the same series as filter data without any library
' calculation. There are no parameters, so ValidParameters returns True whenever it completes.
Imports EldeLin
Imports EldeLin.CIndicatorBase
Imports EldeLin.modOTError
Public NotInheritable Class COpenPrice
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Price-based type with one blue Open line.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Open Price", "OPEN", "Opening price of each bar")
        Call InitializeDisplaySettings(1, New String() {"Open"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE_NAME As String = "COpenPrice.Plot"

        Dim sNativeStackTrace As String = String.Empty

        Try

            With oDP

                ' Draws indices 0 to NumRec - 1 directly from the data provider's open array, with
                ' no calculation step.
                oPlot.PlotPriceIndicator(0, .NumRec - 1, .ArrOpen, manLineColor(0), manLineStyle(0), manLineWidth(0))

            End With

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE_NAME As String = "COpenPrice.ValidParameters"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ValidParameters = True

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE_NAME As String = "COpenPrice.GetEntryFilterData"

        Dim sNativeStackTrace As String = String.Empty

        Try

            With oDP

                ' afLongIndicator receives whatever array ArrOpen returns.
                afLongIndicator = .ArrOpen()

                ' Clone gives the short side its own copy of the values, so changing one array
                ' does not affect the other. If ArrOpen returned Nothing, calling Clone on it
                ' would throw NullReferenceException and go to the filtered catch.
                afShortIndicator = DirectCast(afLongIndicator.Clone(), Single())

                ' Both arrays hold identical values, so the caller can treat them as one series.
                bSeperateArrays = False

                ' Set only after both arrays are assigned; an exception before this point leaves
                ' the result False.
                GetEntryFilterData = True

            End With

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function

End Class
