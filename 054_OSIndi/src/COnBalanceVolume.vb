' Computes on-balance volume from closing prices and volume through the indicator library. It
' either draws the result in its own full-scale pane or hands it back as entry-filter data. Plot
' and GetEntryFilterData make the same library call; only Plot draws. Without parameters,
' ValidParameters has nothing to check.
Imports EldeLin
Imports EldeLin.modOTError
Public NotInheritable Class COnBalanceVolume
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Accumulation type with a single blue OBV line and an empty parameter list.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeAccumulation)
        Call InitializeDescription("On Balance Volume", "OBV", "On balance volume")
        Call InitializeDisplaySettings(1, New String() {"OBV"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE_NAME As String = "COnBalanceVolume.Plot"

        Dim sNativeStackTrace As String = String.Empty

        Dim afCalc() As Single

        Try

            With oDP

                ' afCalc is filled over NumRec bars from index 0; a False result skips drawing
                ' entirely.
                If oIndicators.indOnBalanceVol(0, .NumRec, .ArrClose, .ArrVolume, afCalc) Then

                    ' The last index is NumRec - 1, and the OBV array is passed for every array
                    ' argument of both plot calls.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afCalc, manLineColor(0), manLineStyle(0), manLineWidth(0), afCalc, afCalc)
                    oPlot.PlotFullScaleAuto(afCalc, afCalc)

                End If

            End With

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE_NAME As String = "COnBalanceVolume.ValidParameters"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' The empty parameter list leaves nothing to validate.
            ValidParameters = True

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function

    ''' <summary>
    ''' Returns the OBV series as filter data using the same library call that Plot uses.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE_NAME As String = "COnBalanceVolume.GetEntryFilterData"

        Dim sNativeStackTrace As String = String.Empty

        Try

            With oDP

                GetEntryFilterData = oIndicators.indOnBalanceVol(0, .NumRec, .ArrClose, .ArrVolume, afLongIndicator)

            End With

            ' Assigning the array shares one instance between long and short instead of copying
            ' it, and only on success; a failed call leaves afShortIndicator untouched.
            If GetEntryFilterData Then afShortIndicator = afLongIndicator

            ' One shared series, so the caller should not expect distinct long and short values.
            bSeperateArrays = False

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function

End Class
