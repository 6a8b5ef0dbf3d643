' Sizes each trade as a share count read off the straight line through two (ADV, order size)
' parameter points, using the ADV of the first order passed in. Clone rebuilds an instance with
' the same optimizer settings. PositionUnit reports shares, so the result is a count rather than a
' dollar amount.
Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CSimulationNNTradeSize : Inherits CSimulationMethodBase

    ' Parameters:
    '   param1: ADV when order size equals param 2
    '   param2: order size #1
    '   param3: ADV when order size equals param 4
    '   param4: order size #2

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("ADV Trade Size", "ADVSize", "An order size on the line through two (ADV, size) points.")
        InitializeParameters(4, New String() {"ADV #1", "Order Size #1", "ADV #2", "Order Size #2"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, _
            New Single() {100000, 100, 500000, 500})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim sNativeInfo As String = String.Empty

        Try

            ' Equal ADVs leave the line without slope and would make the division below divide by
            ' zero, so order size #2 is returned for every ADV.
            If Me.ParameterValue(2) = Me.ParameterValue(0) Then

                ' If ADV#1 is the same as ADV#2, then check that the relationship between ADV and trade size is not skewed
                Return Me.ParameterValue(3)

            Else

                ' Only the interpolated offset goes through CInt, which rounds half to even,
                ' before order size #1 is added. With the defaults (100000, 100) and (500000,
                ' 500), an ADV of 250000 gives 0.375 × 400 = 150, so 250 shares. An ADV above
                ' 500000 extrapolates beyond 500.
                Return Me.ParameterValue(1) + CInt(((aoEquityOrder(0).nADV - Me.ParameterValue(0)) / (Me.ParameterValue(2) - Me.ParameterValue(0))) * (Me.ParameterValue(3) - Me.ParameterValue(1)))

            End If

        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' If the filter accepts the exception, it is logged and the function returns 0, since
            ' no Return follows.
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Function Clone(ByVal bWithDefaultParams As Boolean) As CSimulationMethodBase

        Dim sNativeInfo As String = String.Empty

        Try
            Dim oNew As CSimulationMethodBase
            Dim i As Integer

            oNew = New CSimulationNNTradeSize

            ' Without default parameters, each parameter's minimum, maximum, increment, fixed
            ' value and optimize flag is copied onto the new instance.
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
                ' Declares that CalculateInvestment yields shares, not dollars.
                Return enuPositionUnit.enuShares
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

End Class
