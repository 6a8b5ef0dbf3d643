' Plots, bar by bar, the closing price of one option contract chosen for that bar, as a dark gray
' zero-based line. The constructor registers four parameters, an in-the-money flag and three
' integers, with defaults, display ranges and optimization limits, none marked for optimization or
' display. ValidParameters rejects a negative value in any of the three integer slots, and Plot
' draws whatever GetEntryFilterData fills in. GetEntryFilterData asks the option data for a
' contract at each bar's date and close, then takes that contract's historical close at the same
' bar.
Imports System.Drawing
Imports EldeLin

Public Class CCallValue
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim asparameters(), asPlotName() As String
        Dim astrColors() As Color
        Dim styles() As enuLineStyle
        Dim widths() As Short
        Dim aenuTypes() As enuParamType
        Dim afMin(), afMax() As Single, bAllOptimizes() As Boolean, bAllDisplay() As Boolean
        Dim afStep() As Single
        Dim afDefault(), afDisplayMin(), afDisplayMax() As Single

        sDescription = "Call Value indicator"

        ReDim asPlotName(0)
        asPlotName(0) = "Call Value"

        ReDim astrColors(0)
        astrColors(0) = Color.DarkGray

        ReDim styles(0)
        styles(0) = enuLineStyle.enuLineStyleSolid

        ReDim widths(0)
        widths(0) = 1

        ReDim asparameters(3)
        asparameters(0) = "In the Money"
        asparameters(1) = "Strike"
        asparameters(2) = "Expiration"
        asparameters(3) = "Roll"

        ReDim aenuTypes(3)
        aenuTypes(0) = enuParamType.enuParamTypeBoolean
        aenuTypes(1) = enuParamType.enuParamTypeInteger
        aenuTypes(2) = enuParamType.enuParamTypeInteger
        aenuTypes(3) = enuParamType.enuParamTypeInteger

        ' Defaults are flag off, strike offset 0, index 2 at 1 and index 3 at 20;
        ' GetEntryFilterData reads them back through ParameterValue.
        ReDim afDefault(3)
        afDefault(0) = 0.0!
        afDefault(1) = 0.0!
        afDefault(2) = 1.0!
        afDefault(3) = 20.0!

        ReDim afDisplayMin(3)
        afDisplayMin(0) = -1.0!
        afDisplayMin(1) = 0.0!
        afDisplayMin(2) = 0.0!
        afDisplayMin(3) = 1.0!

        ReDim afDisplayMax(3)
        afDisplayMax(0) = 0.0!
        afDisplayMax(1) = 10.0!
        afDisplayMax(2) = 12.0!
        afDisplayMax(3) = 30.0!

        ReDim afMin(3)
        afMin(0) = -1.0!
        afMin(1) = 0.0!
        afMin(2) = 0.0!
        afMin(3) = 1.0!

        ReDim afMax(3)
        afMax(0) = 0.0!
        afMax(1) = 10.0!
        afMax(2) = 12.0!
        afMax(3) = 30.0!

        ReDim afStep(3)
        afStep(0) = 1.0!
        afStep(1) = 1.0!
        afStep(2) = 1.0!
        afStep(3) = 5.0!

        ReDim bAllOptimizes(3)
        bAllOptimizes(0) = False
        bAllOptimizes(1) = False
        bAllOptimizes(2) = False
        bAllOptimizes(3) = False

        ReDim bAllDisplay(3)
        bAllDisplay(0) = False
        bAllDisplay(1) = False
        bAllDisplay(2) = False
        bAllDisplay(3) = False

        MyBase.SeparateArrays = False

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        MyBase.InitializeDescription("Call Value", "CallVal", sDescription)

        MyBase.InitializeDisplaySettings(1, asPlotName, astrColors, _
            styles, widths)

        MyBase.InitializeParameters(4, asparameters, aenuTypes, afDefault)

        MyBase.InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax, bAllDisplay)

        MyBase.InitializeOptimization(afMin, afMax, afStep, bAllOptimizes)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Index 0, the flag, is not checked, so its display minimum of -1 is accepted; a negative
        ' value in any other slot, such as a strike of -1, fails with the message below.
        If Me.ParameterValue(1) >= 0 And Me.ParameterValue(2) >= 0 And Me.ParameterValue(3) >= 0 Then
            Return True
        Else
            sErrorDescription = "Parameter value cannot be negative."
            Return False
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afLong() As Single
        Dim afShort() As Single
        Dim bSeperate As Boolean

        If Not Me.GetEntryFilterData(oDP, oIndicators, afLong, afShort, bSeperate) Then
            Exit Sub
        End If

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLong, Me.ArrLineColor(0), _
            Me.ArrLineStyle(0), Me.ArrLineWidth(0), afLong, afLong)

        oPlot.PlotFullScaleAuto(afLong, afLong)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        If oDP.OptionData Is Nothing Then Return False

        Dim nLastRec As Integer = oDP.NumRec - 1
        If nLastRec < 0 Then Return False

        ' ReDim fills the series with zeros, so a bar for which no contract is found plots as 0.
        ReDim afLongIndicator(nLastRec)

        ' Any nonzero flag value, such as -1, selects in-the-money; the default 0 does not.
        Dim bInTheMoney As Boolean = Me.ParameterValue(0) <> 0

        Dim fStrike As Single = Me.ParameterValue(1)
        ' Index 2, labelled Expiration, is passed as the roll argument and index 3, labelled Roll,
        ' as the delay argument; with the defaults that gives nRoll 1 and nEODDelay 20.
        Dim nRoll As Integer = CInt(Me.ParameterValue(2))
        Dim nEODDelay As Integer = CInt(Me.ParameterValue(3))
        Dim oResults As IOptionContract
        For i As Integer = 0 To nLastRec
            ' The lookup runs once per bar with that bar's close and date, the data provider's
            ' symbol and the money offset mode enuStrike, so its cost grows with the number of
            ' bars.
            oResults = oDP.OptionData.GetContractsByInTheMoney(fStrike, bInTheMoney, _
                IOptionable.enuMoneyOffset.enuStrike, nEODDelay, _
                nRoll, True, oDP.Close(i), oDP.Date(i), oDP.Symbol, False, False, False)
            If Not oResults Is Nothing Then
                afLongIndicator(i) = oResults.HistClose(oDP, i)
            End If

        Next

        afShortIndicator = afLongIndicator

        bSeperateArrays = False

        Return True

    End Function

End Class
