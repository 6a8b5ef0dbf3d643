' Sizes each trade in dollars as a percent of current equity. The percent is read off the straight
' line through two (ADV, percent) parameter points, using the ADV of the first order passed in.
' CalculateInvestment does the sizing, Clone copies the optimizer settings of all four parameters
' into a fresh instance, and PositionUnit reports the result as dollars.
Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CSimulationNNPercentOfEquity : Inherits CSimulationMethodBase

    ' Parameters:
    '   param1: ADV when percentage equals % param 2
    '   param2: Percentage of equity investment #1
    '   param3: ADV when percentage equals % param 4
    '   param4: Percentage of equity investment #2

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("ADV Percent of Equity", "ADVPct", "A percent of equity on the line through two (ADV, percent) points.")
        InitializeParameters(4, New String() {"ADV #1", "% of Equity #1", "ADV #2", "% of Equity #2"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {100000, 2, 500000, 6})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            ' With equal ADVs the line has no slope and the interpolation below would divide by
            ' zero, so the second point's percent is used for every ADV.
            If Me.ParameterValue(2) = Me.ParameterValue(0) Then

                ' check that the relationship between ADV and trade size is not skewed
                Return (oEquityRunDetails.dCurrentEquity / 100) * Me.ParameterValue(3)

            Else

                ' Linear interpolation that also extrapolates past either point. With the defaults
                ' (100000, 2) and (500000, 6), an ADV of 300000 gives 2 + 0.5 × 4 = 4 percent, so
                ' 50000 of equity yields 2000, and an ADV of 700000 gives 8 percent. Only
                ' aoEquityOrder(0) is read, so the array must hold at least one order.
                Return (oEquityRunDetails.dCurrentEquity / 100) * (Me.ParameterValue(1) + ((aoEquityOrder(0).nADV - Me.ParameterValue(0)) / (Me.ParameterValue(2) - Me.ParameterValue(0))) * (Me.ParameterValue(3) - Me.ParameterValue(1)))

            End If

        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' When the filter accepts the exception, it is logged and the function ends without a
            ' Return, so the caller gets 0.
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNew As CSimulationMethodBase
            Dim i As Integer

            oNew = New CSimulationNNPercentOfEquity

            ' Copies the ranges, fixed values and optimize flags parameter by parameter. With
            ' bWithDefaultParams the copy keeps the constructor's defaults instead.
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
