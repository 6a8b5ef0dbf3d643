' Tracks the historical closing price of one option contract, chosen afresh for each bar.
' GetEntryFilterData reads the four parameters once: In the Money, Strike, Expiration and Roll. On
' every bar it passes them, with that bar's close, date and symbol, to GetContractsByInTheMoney.
' Bars where no contract matches stay at 0, and Plot draws the whole series as one line.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CPutValue
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Put Value indicator"

        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        InitializeDescription("Put Value", "PutVal", sDescription)

        InitializeDisplaySettings(1, New String() {"Put Value"}, _
                                  New Color() {Color.Brown}, _
                                  New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
                                  New Short() {1})

        ' Defaults are In the Money 0 (False), Strike 0, Expiration 1 and Roll 20. Roll is typed
        ' as a period; the others are a boolean and two integers.
        InitializeParameters(4, New String() {"In the Money", "Strike", "Expiration", "Roll"}, _
                             New enuParamType() {enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypePeriod}, _
                             New Single() {0.0F, 0.0F, 1.0F, 20.0F})

        ' The two arrays pair up per parameter as -1 to 0, 0 to 10, 0 to 12 and 1 to 30, in
        ' parameter order.
        InitializeParameterDisplaySettings(New Single() {-1.0F, 0.0F, 0.0F, 1.0F}, New Single() {0.0F, 10.0F, 12.0F, 30.0F}, New Boolean() {False, False, False, False})

        InitializeOptimization(New Single() {-1.0F, 0.0F, 0.0F, 1.0F}, New Single() {0.0F, 10.0F, 12.0F, 30.0F}, New Single() {1.0F, 1.0F, 1.0F, 5.0F}, New Boolean() {False, False, False, False})

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' In the Money is not checked here, and its range of -1 to 0 includes a negative value.
        If ParameterValue(1) >= 0 And ParameterValue(2) >= 0 And ParameterValue(3) >= 0 Then
            Return True
        Else
            sErrorDescription = "Parameter value cannot be negative."
            Return False
        End If
        '       validate parameters
        '       and return false if invalid
        '       return true otherwise

    End Function

    Public Overrides Sub Plot(oDP As CNSDPBase, _
                              oIndicators As CIndicatorLibBase, _
                              oPlot As CSystemPlotExBase, _
                              oSignals As CVoteLineBase)

        Dim afLongIndicator(-1) As Single
        Dim afShortIndicator(-1) As Single
        Dim bSeparateArrays As Boolean

        If GetEntryFilterData(oDP, oIndicators, _
                              afLongIndicator, _
                              afShortIndicator, _
                              bSeparateArrays) = False Then
            Exit Sub
        End If

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongIndicator, afLongIndicator)

        oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)

    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
                          ByRef afLongIndicator() As Single, _
                          ByRef afShortIndicator() As Single, _
                          ByRef bSeperateArrays As Boolean) As Boolean

        Dim iMax As Integer
        Dim pIndex As Integer

        If oDP.OptionData Is Nothing Then
            Return False
        End If

        iMax = oDP.NumRec - 1
        If iMax < 0 Then
            Return False
        End If

        ReDim afLongIndicator(iMax)

        Dim bInMoney As Boolean
        Dim sStrike As Single
        Dim sExp As Integer
        Dim iRoll As Integer
        Dim oContract As IOptionContract

        ' CBool turns any nonzero value, such as -1, into True, and 0 into False.
        bInMoney = CBool(ParameterValue(0))
        sStrike = ParameterValue(1)
        ' CInt rounds to the nearest whole number with halves going to even, so 2.5 becomes 2 and
        ' 3.5 becomes 4.
        sExp = CInt(ParameterValue(2))
        iRoll = CInt(ParameterValue(3))

        For pIndex = 0 To iMax

            ' The contract is looked up again on every bar using that bar's close and date, so the
            ' chosen contract can change as price and time move.
            oContract = oDP.OptionData.GetContractsByInTheMoney(sStrike, bInMoney, IOptionable.enuMoneyOffset.enuStrike, iRoll, sExp, False, oDP.Close(pIndex), oDP.Date(pIndex), oDP.Symbol, False, False, False)

            If Not oContract Is Nothing Then

                ' Reads the contract's historical close at this bar. Bars with no matching
                ' contract keep the 0 set by ReDim.
                afLongIndicator(pIndex) = oContract.HistClose(oDP, pIndex)

            End If

        Next pIndex

        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function


End Class
