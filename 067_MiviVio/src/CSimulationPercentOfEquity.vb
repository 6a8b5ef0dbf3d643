' Sizes every trade in dollars as a fixed percent of current equity. The amount does not depend on
' the order, the margin or the allocation mode. Clone copies the one parameter's optimizer
' settings into a new instance, and PositionUnit reports dollars.
Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CSimulationPercentOfEquity : Inherits CSimulationMethodBase

    ' Parameters:
    '   param1: % of equity to use for each trade

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("Percent of Equity", "PctEq", "A fixed percent of current equity for every trade.")
        InitializeParameters(1, New String() {"% of Equity"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {10})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim sNativeInfo As String = String.Empty

        Try
            ' The parameter is a percent, hence the division by 100: 80000 of equity at the
            ' default 10 gives 8000. The amount follows current equity on each call, so it grows
            ' after gains and shrinks after losses, and 0 equity gives 0.
            Return oEquityRunDetails.dCurrentEquity * (Me.ParameterValue(0) / 100)
        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' If the filter accepts the exception, it is logged and, with no Return after it, the
            ' function returns 0.
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNew As CSimulationMethodBase
            Dim i As Integer

            oNew = New CSimulationPercentOfEquity

            ' Without default parameters, minimum, maximum, increment, fixed value and optimize
            ' flag are copied onto the clone. With them, the clone keeps the constructor's default
            ' of 10.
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
                ' Declares that CalculateInvestment's result is a money amount rather than a share
                ' count.
                Return enuPositionUnit.enuDollars
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

End Class
