' Exposes Commitments of Traders net-long data as a filter and chart indicator with three series:
' commercial, non-commercial and unreportable. Both public entry points go through indCOTNetLongs.
' It asks the data provider for its COT net-long calculation and hands back the three series,
' their record counts and shared min/max scale arrays. GetEntryFilterData uses only the commercial
' series, and uses it for both the long and the short side. Plot draws all three series against
' the same bounds. The indicator takes no parameters and reports no timeframe, MarketVision or
' heatmap support.
Imports EldeLin

Public NotInheritable Class CCOTNetLongs
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers three display lines. Their order (0 commercial, 1 non-commercial, 2 unreportable)
    ''' is the index Plot uses into manLineColor, manLineStyle and manLineWidth. Zero parameters are
    ''' declared, so ValidParameters has nothing to check.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("COT Net Longs", "COT_NET", "Commitments of traders net longs")
        Call InitializeDisplaySettings(3, New String() {"Commercial", "Non-Commercial", "Unreportable"}, New Color() {Color.Blue, Color.Red, Color.Green})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    ''' <summary>
    ''' Only the commercial series is passed out as filter data. The non-commercial, unreportable
    ''' and min/max outputs are fetched but then discarded.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Dim nNumRecLongCommercial As Integer
        Dim nNumRecLongNonCommercial As Integer
        Dim nNumRecLongUnreportable As Integer
        Dim afNetLongNonCommercial() As Single
        Dim afNetLongUnreportable() As Single
        Dim afMin() As Single
        Dim afMax() As Single

        Try
            GetEntryFilterData = indCOTNetLongs(oDP, afLongIndicator, nNumRecLongCommercial, _
                afNetLongNonCommercial, nNumRecLongNonCommercial, _
                afNetLongUnreportable, nNumRecLongUnreportable, _
                afMin, afMax)

            ' afShortIndicator is pointed at the same array as afLongIndicator only on success; on
            ' failure it is left as the caller passed it. bSeperateArrays is cleared on every
            ' non-throwing path.
            If GetEntryFilterData = True Then afShortIndicator = afLongIndicator
            bSeperateArrays = False

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            ' After logging, the function returns its default value, False, so callers see a
            ' caught exception as a failed fetch.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeStackInfo As String = String.Empty

        Dim afNetLongCommercial() As Single
        Dim nNumRecLongCommercial As Integer
        Dim nNumRecLongNonCommercial As Integer
        Dim nNumRecLongUnreportable As Integer
        Dim afNetLongNonCommercial() As Single
        Dim afNetLongUnreportable() As Single
        Dim afMin() As Single
        Dim afMax() As Single

        Try
            If indCOTNetLongs(oDP, afNetLongCommercial, nNumRecLongCommercial, _
                afNetLongNonCommercial, nNumRecLongNonCommercial, _
                afNetLongUnreportable, nNumRecLongUnreportable, _
                afMin, afMax) = True Then

                ' Each count is turned into an inclusive end index, so a series with 250 records
                ' plots bars 0 to 249. All three lines receive the same afMin and afMax, so they
                ' share one vertical scale.
                oPlot.PlotFullIndicator(0, nNumRecLongCommercial - 1, afNetLongCommercial, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
                oPlot.PlotFullIndicator(0, nNumRecLongNonCommercial - 1, afNetLongNonCommercial, manLineColor(1), manLineStyle(1), manLineWidth(1), afMin, afMax)
                oPlot.PlotFullIndicator(0, nNumRecLongUnreportable - 1, afNetLongUnreportable, manLineColor(2), manLineStyle(2), manLineWidth(2), afMin, afMax)
                ' Scaling runs only after all three lines are drawn, and only when the fetch
                ' succeeded; on failure nothing is plotted.
                oPlot.PlotFullScaleAuto(afMin, afMax)

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Always True, because the constructor declares no parameters; sErrorDescription is never
    ''' written.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Fixed at False. The two properties below follow the same pattern for MarketVision and
    ''' heatmap support.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sNativeStackInfo As String = String.Empty

            Try
                SupportsTimeframe = False
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sNativeStackInfo As String = String.Empty

            Try
                SupportsMarketVision = False
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sNativeStackInfo As String = String.Empty

            Try
                SupportsHeatmap = False
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
            End Try
        End Get
    End Property

#Region "Indicator Code"

    ''' <summary>
    ''' Result is True only when the calculation exists and all five arrays are non-Nothing. The
    ''' ByRef outputs may already hold partial results when it returns False.
    ''' </summary>
    Public Function indCOTNetLongs(ByVal oDP As COTDPBase, ByRef afNetLongCommercial() As Single, ByRef nNumLongCommercial As Integer, _
        ByRef afNetLongNonCommercial() As Single, ByRef nNumLongNonCommercial As Integer, _
        ByRef afNetLongUnreportable() As Single, ByRef nNumLongUnreportable As Integer, _
        ByRef afMin() As Single, ByRef afMax() As Single) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            Dim oCalc As CCalculationsBase

            ' No term and a one-element parameter array are passed, matching the constructor's
            ' empty parameter list.
            oCalc = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeCOTNetLongData, enuTerm.enuTermNone, New Single(0) {})
            If oCalc Is Nothing Then
                indCOTNetLongs = False
                Exit Function
            End If

            ' Slots 0 to 2 of ArraySingleData hold the three series and slots 3 and 4 the min and
            ' max bounds. Only slots 0 to 2 have record counts read.
            afNetLongCommercial = CopyArray(oCalc.ArraySingleData(0))
            afNetLongNonCommercial = CopyArray(oCalc.ArraySingleData(1))
            afNetLongUnreportable = CopyArray(oCalc.ArraySingleData(2))
            afMin = CopyArray(oCalc.ArraySingleData(3))
            afMax = CopyArray(oCalc.ArraySingleData(4))
            nNumLongCommercial = oCalc.ArrayNumRec(0)
            nNumLongNonCommercial = oCalc.ArrayNumRec(1)
            nNumLongUnreportable = oCalc.ArrayNumRec(2)

            ' Or evaluates every test, so any Nothing among the five arrays fails the whole call.
            If afNetLongCommercial Is Nothing Or afNetLongNonCommercial Is Nothing Or afNetLongUnreportable Is Nothing Or afMin Is Nothing Or afMax Is Nothing Then
                indCOTNetLongs = False
                Exit Function
            End If

            indCOTNetLongs = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

#End Region

End Class
