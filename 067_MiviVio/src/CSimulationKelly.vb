Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Sizes each position by a Kelly fraction scaled by current equity over the largest loss, and
''' falls back to a fixed amount until enough trades have closed.
''' </summary>
Public Class CSimulationKelly : Inherits CSimulationMethodBase

    ' Parameters:
    '   param1: Average Equity
    '   param2: Number of Periods Average
    '   param3: Bet Adjustment Factor

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("Kelly", "Kelly", "A Kelly fraction of current equity over the largest loss, after enough closed trades.")
        InitializeParameters(3, New String() {"Average Equity", "Number of Periods Average", "Bet Adjustment Factor"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
            New Single() {10000, 10, 0.5!})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim dLoserPct As Double
        Dim dKelly As Double
        Dim dParamEquity As Double
        Dim nAvgPeriods As Integer
        Dim dBetAdj As Double
        Dim dMargincalc As Double
        Dim sNativeInfo As String = String.Empty

        Try
            ' Fetch Required Parameters
            dParamEquity = Me.ParameterValue(0)
            nAvgPeriods = Me.ParameterValue(1)
            dBetAdj = Me.ParameterValue(2)

            ' All three checks must pass. A zero average profit or loss would divide by zero in
            ' the reward-to-risk ratio. With fewer than nAvgPeriods closed trades, param1 is
            ' returned unchanged.
            If (oEquityRunDetails.nNumPositionsClosed >= nAvgPeriods) And (oEquityRunDetails.dAvgProfit <> 0) And (oEquityRunDetails.dAvgLoss <> 0) Then
                ' After we have closed out enough trades to calculate these KELLY for N periods average take the parameter equity
                ' as the average for the N closed trades
                ' Output optimal F = [W-(1-W)/(REWARD to RISK ratio)]
                ' = [W-L/(reward to risk ratio)]
                Dim dWinnerPct As Double
                dWinnerPct = CDbl(oEquityRunDetails.nNumWinners) / CDbl(oEquityRunDetails.nNumPositionsClosed) ' The probability of a winning trade.
                dLoserPct = CDbl(oEquityRunDetails.nNumLosers) / CDbl(oEquityRunDetails.nNumPositionsClosed)  ' The probability of a losing trade.

                ' Example: 6 winners and 4 losers out of 10, average profit 200, average loss
                ' -100, bet factor 0.5, equity 100000 and largest loss -5000 give (0.6 - 0.4 / 2)
                ' * 0.5 * 100000 / 5000 = 4.
                dKelly = (dWinnerPct - (dLoserPct / (oEquityRunDetails.dAvgProfit / Math.Abs(oEquityRunDetails.dAvgLoss)))) * dBetAdj * oEquityRunDetails.dCurrentEquity / Math.Abs(oEquityRunDetails.dMaximumLoss)
                ' From here on the size is never below dMargin in either allocation mode.
                If dKelly < dMargin Then
                    dKelly = dMargin
                End If

                If oParameters.nAllocationMode = enuAllocationMode.enuDefineSingleSymbolAllocation Then

                    ' A size exactly equal to dMargin skips both the max-percent scaling and the
                    ' invested-amount reduction.
                    If dKelly > dMargin Then ' Must be at least the margin
                        If oParameters.bMaxPercent Then
                            ' For example, fMaxPercent 50 halves the size.
                            dKelly = dKelly * (oParameters.fMaxPercent / 100)
                        End If
                        ' When dABSInvested is positive, the size drops by that amount because the
                        ' check below keeps the smaller value. This can take it back under
                        ' dMargin.
                        dMargincalc = dKelly - oEquityRunDetails.dABSInvested
                        ' CHANGES Ver1.23: PROPORTIONATE TO INVEST < REQUIRED MARGIN
                        If dKelly > dMargincalc Then dKelly = dMargincalc

                    End If

                    Return dKelly
                Else
                    Return dKelly
                End If

            Else
                ' Not enough data - so just use the starting parameter equity
                Return dParamEquity

            End If

        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' After logging, the function ends without a Return, so the caller receives 0.
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' With bWithDefaultParams the new instance keeps its own defaults. Otherwise each parameter's
    ''' min, max, increment, fixed value and optimized flag are copied across.
    ''' </summary>
    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNew As CSimulationMethodBase
            Dim i As Integer

            oNew = New CSimulationKelly

            If Not bWithDefaultParams Then
                For i = 0 To Me.NumParameters - 1
                    oNew.SetParameterMinValue(i, Me.ParameterMinValue(i))
                    oNew.SetParameterMaxValue(i, Me.ParameterMaxValue(i))
                    oNew.SetParameterIncrementValue(i, Me.ParameterIncrementValue(i))
                    oNew.SetParameterFixedValue(i, Me.ParameterFixedValue(i))
                    oNew.SetParameterOptimized(i, Me.ParameterOptimized(i))
                Next i
            End If

            Return oNew
        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides ReadOnly Property PositionUnit() As enuPositionUnit
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return enuPositionUnit.enuDollars
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

End Class
