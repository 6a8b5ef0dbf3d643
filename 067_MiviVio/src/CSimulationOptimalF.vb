' Sizes each trade in dollars as current equity times the run's optimal f times a single factor
' parameter. In single-symbol allocation mode the amount is cut to a max percent when that option
' is on. It is then capped by what remains of the position size after the amount already invested.
' Clone and PositionUnit follow the same pattern as the other sizing methods, reporting dollars.
Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CSimulationOptimalF : Inherits CSimulationMethodBase

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("Optimal F", "OptF", "Current equity times the run's optimal f times a factor.")
        InitializeParameters(1, New String() {"Optimal F Factor"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {1})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim dParamEquity As Double
        Dim dMargincalc As Double
        Dim dPosSize As Double
        Dim dRemainingEquity As Double
        Dim sNativeInfo As String = String.Empty

        Try
            ' Fetch Required Parameters
            dParamEquity = Me.ParameterValue(0)

            ' The factor is a plain multiplier, not divided by 100, so the default of 1 uses the
            ' full optimal f: equity 100000 with optimal f 0.2 gives 20000.
            dPosSize = oEquityRunDetails.dCurrentEquity * (oEquityRunDetails.dOptimalF * dParamEquity) ' dParamEquity %

            ' Other allocation modes return dPosSize unchanged, and dMargin is not consulted in
            ' any mode.
            If oParameters.nAllocationMode = enuAllocationMode.enuDefineSingleSymbolAllocation Then
                If oParameters.bMaxPercent Then
                    dMargincalc = CDbl(dPosSize * (oParameters.fMaxPercent / 100))
                Else
                    dMargincalc = dPosSize
                End If

                ' CHANGES Ver1.23: PROPORTIONATE TO INVEST < REQUIRED MARGIN
                dRemainingEquity = dPosSize - oEquityRunDetails.dABSInvested
                ' Caps the amount at the position size less what is already invested. With
                ' dPosSize 20000, a 25 percent max gives 5000; if 18000 is already invested, only
                ' 2000 remains, so 2000 is returned.
                If dMargincalc > dRemainingEquity Then dMargincalc = dRemainingEquity

                Return dMargincalc

            End If

            Return dPosSize

        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' If the filter accepts the exception, it is logged and the function returns 0.
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNew As CSimulationMethodBase
            Dim i As Integer

            oNew = New CSimulationOptimalF

            ' With bWithDefaultParams the new instance keeps the constructor's default of 1;
            ' otherwise the one parameter's optimizer settings are copied.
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
