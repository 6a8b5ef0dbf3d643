' Sizes each trade as a share count that starts at a base number of units. It moves by a fixed
' number of units for every whole equity step that current equity lies above or below the starting
' balance. Until the run has a positive equity value recorded at the last order, the base units
' are used alone. GetIncrementThreshold and GetPositionIncrement expose the step and
' units-per-step values directly from the base class's value array.
Imports EldeLin
Imports System.Runtime.InteropServices

Public Class CSimulationSizeToEquity : Inherits CSimulationMethodBase

    ''' <summary>
    ''' The parameters the simulator shows and optimizes, with their defaults.
    ''' </summary>
    Public Sub New()
        InitializeDescription("Size to Equity", "SizeEq", "Base units moved by a number of units for each step equity moved from the start.")
        InitializeParameters(3, New String() {"Base Units", "Equity Step", "Units per Step"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, _
            New Single() {100, 10000, 50})
    End Sub

    Public Overrides Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

        Dim dBaseEquity As Double
        Dim nIncrement As Double
        Dim dMultiplierIncr As Double
        Dim dMultiplier As Double
        Dim sNativeInfo As String = String.Empty

        Try
            ' Fetch Required Parameters
            dBaseEquity = Me.ParameterValue(0)
            nIncrement = Me.ParameterValue(1)
            dMultiplierIncr = Me.ParameterValue(2)

            ' Only a positive dEquityAtLastOrder enables scaling; zero or below returns the base
            ' units.
            If oEquityRunDetails.dEquityAtLastOrder > 0 Then ' After we have tested on the second trade
                ' A step of zero leaves dMultiplier at 0, so the base units are returned instead
                ' of dividing by zero.
                If nIncrement <> 0 Then
                    ' Fix truncates toward zero, so only whole steps count in either direction.
                    ' With the defaults and a starting balance of 100000, equity of 125000 gives
                    ' Fix(2.5) = 2, so 100 + 2 × 50 = 200 shares. Equity of 85000 gives Fix(-1.5)
                    ' = -1, so 50 shares.
                    dMultiplier = Fix((oEquityRunDetails.dCurrentEquity - oParameters.dblStartingBalance) / nIncrement) ' Get the current increment level to compare against next sequence
                End If
                Return (dMultiplier * dMultiplierIncr) + dBaseEquity ' Return the Incremented Multiplier Value
            Else
                Return dBaseEquity
            End If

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

            oNew = New CSimulationSizeToEquity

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
                ' Declares that CalculateInvestment yields a unit count, not dollars.
                Return enuPositionUnit.enuShares
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Reads mafParamValue at index 1, the slot the constructor names Equity Step, rather than
    ''' going through ParameterValue.
    ''' </summary>
    Public Overrides ReadOnly Property GetIncrementThreshold() As Single

        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mafParamValue(1)
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Reads index 2 of the same array, the slot the constructor names Units per Step.
    ''' </summary>
    Public Overrides ReadOnly Property GetPositionIncrement() As Single

        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mafParamValue(2)
            Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

End Class
