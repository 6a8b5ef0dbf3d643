' Plots the account equity produced by the strategy's orders, bar by bar, starting from an opening
' balance parameter. Plot asks the signal object for its orders at the data's periodicity and
' compression. indEquityCurve then replays those orders over the close prices, sizing each
' position from current equity and from the entry price plus commission and entry slippage. If
' there is no signal object or the replay returns False, Plot draws a flat line at the opening
' balance instead. The class supplies no entry filter data and reports no timeframe, market vision
' or heatmap support.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Indicator Name: Equity Curve
''' Short Name: EQ
''' Inputs: Opening Balance from Strategy Parameter
''' Outputs: Single Line
''' </summary>
Public NotInheritable Class CEquityCurve
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Equity Curve", "EQ", "Equity curve of the strategy orders")
        Call InitializeDisplaySettings(1, New String() {"Equity"}, New Color() {Color.Blue})
        ' Parameter indices used below are 0 Opening Balance, 1 Commission, 2 Exit Slippage and 3
        ' Entry Slippage; all are floats, with defaults 10000, 0, 0 and 0.
        Call InitializeParameters(4, New String() {"Opening Balance", "Commission", "Exit Slippage", "Entry Slippage"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, New Single() {10000, 0, 0, 0})
        Call InitializeParameterDisplaySettings(New Single() {1, 0, 0, 0}, New Single() {1000000, 100, 100, 100})
        Call InitializeOptimization(New Single() {1, 0, 0, 0}, New Single() {1000000, 100, 100, 100}, New Single() {50000, 5, 5, 5}, New Boolean() {False, False, False, False})
    End Sub
#Region "Constants"
    Public Const FLT_FLOOR As Single = -1.0E+38F
    Public Const FLT_CEILING As Single = 1.0E+38F
#End Region
#Region "Functions override"
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase _
        , ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSource As String = String.Empty

        Try
            ' Returns False on every call, so this indicator provides no entry filter data and
            ' leaves the output arrays untouched.
            GetEntryFilterData = False
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sSource As String = String.Empty

        Try
            Dim afIndicator() As Single
            Dim nStart, nEnd As Int32
            Dim i As Int32
            Dim nNumOrders As Int32
            Dim aoOrders() As EldeLin.COrderStrategy
            Dim bRet As Boolean

            ' Without a signal object bRet stays False and the flat fallback below is used.
            If Not (oSignals Is Nothing) Then
                nNumOrders = oSignals.GetOrders(oDP.Periodicity, oDP.Compression, aoOrders)
                bRet = indEquityCurve(oDP, mafParamValue(0), aoOrders, nNumOrders, afIndicator, nStart, nEnd)
            End If

            ' Fallback when there are no signals or the balance is zero: every bar gets the
            ' opening balance, e.g. 10000 across all NumRec bars, so a line is still drawn.
            If bRet = False Then
                ReDim afIndicator(oDP.NumRec - 1)
                For i = 0 To oDP.NumRec - 1
                    afIndicator(i) = mafParamValue(0)
                Next
                nStart = 0
                nEnd = oDP.NumRec - 1
            End If
            oPlot.PlotFullIndicator(nStart, nEnd, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSource As String = String.Empty

        Try

            ' Parameter 0 here is the opening balance; values below 1 are refused and the property
            ' keeps its default False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
            Else
                ValidParameters = True
            End If
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try
                ' This property and the two that follow return constant False.
                SupportsTimeframe = False
            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try

        End Get
    End Property
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try
                SupportsMarketVision = False

            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try

        End Get
    End Property
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sSource As String = String.Empty

            Try
                SupportsHeatmap = False

            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Replays orders in array order against each bar's close and fills afIndicator for bars 0 to
    ''' NumRec-1, returning that range through nStartRec and nEndRec. Only the order at nOrderCtr is
    ''' checked on each bar, so the orders must be sorted by entry bar. Orders with nEntryRec 0 are
    ''' passed over. The function returns False only when the opening balance is zero.
    ''' </summary>
    Private Function indEquityCurve(ByVal oDP As EldeLin.COTDPBase _
            , ByVal fOpeningBalance As Single _
            , ByVal aoOrders() As EldeLin.COrderStrategy, ByVal nNumOrders As Int32 _
            , ByRef afIndicator() As Single _
            , ByRef nStartRec As Int32, ByRef nEndRec As Int32) As Boolean
        Dim i, nOrderCtr As Int32
        Dim fEquity, fOpenPositionValue, fPositions As Single
        Dim bPositionOpen As Boolean
        Dim nMax As Int32

        If fOpeningBalance = 0 Then Return False

        fPositions = 0
        fEquity = fOpeningBalance
        'Start is always first bar
        nEndRec = oDP.NumRec - 1
        nStartRec = 0

        nOrderCtr = 0
        bPositionOpen = False
        ReDim afIndicator(nEndRec)

        'get first order
        While ((nOrderCtr + 1 < nNumOrders) _
                AndAlso ((aoOrders(nOrderCtr).nEntryRec = 0) OrElse aoOrders(nOrderCtr).nSigEntryRec < nStartRec))
            nOrderCtr += 1
        End While
        With oDP
            Dim afClose() As Single = .ArrClose
            For i = nStartRec To nEndRec
                'If a position is open add the change in positions to Equity
                If bPositionOpen Then
                    ' While a position is open, equity is marked to the close. A long of 50 units
                    ' at close 110 gives 0 + 1*50*110 = 5500. A short opened with 5000 equity at
                    ' 100 holds 10000 with -50 units, so a close of 90 gives 10000 - 50*90 = 5500.
                    fEquity = fOpenPositionValue + CInt(IIf(aoOrders(nOrderCtr).bLong, 1, -1)) * Math.Abs(fPositions) * afClose(i)
                End If
                'see if an order is opened
                If nOrderCtr < nNumOrders Then
                    If aoOrders(nOrderCtr).nEntryRec = i Then
                        If aoOrders(nOrderCtr).fEntryValue <> 0 Then
                            ' Size is current equity over entry price plus commission and entry
                            ' slippage, e.g. 10000 / (100 + 1 + 1) ≈ 98.04 units; an entry value
                            ' of 0 skips opening the position.
                            fPositions = fEquity / (aoOrders(nOrderCtr).fEntryValue + mafParamValue(1) + mafParamValue(3))
                            If aoOrders(nOrderCtr).bLong Then
                                fOpenPositionValue = 0
                            Else
                                'sell short so fOpenPosition equals the proceeds which stays in the bank plus, what the positions would be worth if we were longs
                                fOpenPositionValue = fEquity * 2
                                fPositions = fPositions * -1
                            End If
                            bPositionOpen = True
                        End If
                    End If 'entry record
                    'see if an order closes
                    'Check the current order
                    If nOrderCtr < aoOrders.Length Then
                        If aoOrders(nOrderCtr).nExitRec = i Then
                            'position is closed so we move the position value back to Equity. 
                            If bPositionOpen Then fEquity = fOpenPositionValue + CInt(IIf(aoOrders(nOrderCtr).bLong, 1, -1)) * Math.Abs(fPositions) * Math.Abs(aoOrders(nOrderCtr).fExitValue) - Math.Abs(fPositions) * mafParamValue(2)
                            fPositions = 0
                            fOpenPositionValue = 0
                            bPositionOpen = False
                            'increment order
                            Do
                                nOrderCtr += 1
                            Loop While (nOrderCtr < nNumOrders AndAlso (aoOrders(nOrderCtr).nEntryRec = 0))
                            'Do we need to duplicate the bar. The case just closed an order and opened another on the same bar
                            If (nOrderCtr < nNumOrders AndAlso aoOrders(nOrderCtr).nEntryRec = i) AndAlso i > 0 Then
                                ' Stepping i back makes the For loop's Next return to this same
                                ' bar, where the next order's entry is then taken and the bar's
                                ' value rewritten; this is skipped on bar 0.
                                i -= 1
                            End If
                        End If
                    End If
                End If
                ' Once equity turns negative the replay stops and returns True, leaving that bar
                ' and every later bar at their initial 0.
                If fEquity < 0 Then Return True
                'Add value to indicator
                afIndicator(i) = fEquity
            Next
        End With
        Return True
    End Function
#End Region
End Class
