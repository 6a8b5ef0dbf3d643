' Computes summary statistics for COrders over the order groups that match a symbol, a test period
' and a trade type. Each public function first checks the class's maoOrderData array and returns
' zero when it is Nothing or empty. Most functions then get the matching COrderData groups from
' FilterOrderData and walk each group's aoOrders, adding or comparing per-trade values such as
' BarsInTrade, APR, PctNetProfit or NetProfit. Several results are built from others: EPR and
' EPROptimal use AverageExposure, LPR and LPROptimal use AverageTradeLength,
' AverageAPROffProfitPct uses TotalTradeLength, and ShortestTrade and LowestProfit seed their
' search with LongestTrade and HighestProfit. Exceptions are logged only when
' FilterNativeException accepts them; any other exception reaches the caller.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports EldeLin
Imports EldeLin.modGlobalFunctions
Imports EldeLin.modOTError
Imports OSUtility.modDates
Imports OSUtility.modMathUtils


Partial Public Class COrders

    '********************************************************************************
    'Call this function to get the average trade length
    'NOTE: BARS PER YEAR DOES NOT AFFECT TRADE LENGTH
    '********************************************************************************
    Public Function AverageTradeLength(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                                    , ByVal nOrderType As enuTradeTypes) As Single
        ' Returns the plain mean of BarsInTrade over every order in every filtered group, so each
        ' trade counts once whatever group it is in. For example, trades of 2, 3 and 5 bars give
        ' 10 / 3, about 3.33. The result is zero when there is no data, when the filter returns
        ' Nothing, or when no group holds orders.
        Dim aoFilteredData() As COrderData
        Dim nRtrn As Single
        Dim nSubTotal As Integer
        Dim nNumTrades As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Exit Function here returns the Single default of zero, and LPR and LPROptimal take
            ' that zero as the signal to stop before dividing by the trade length.
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            ' The last two arguments are False and 0, the same as in every FilterOrderData call in
            ' this file; a Nothing result means no group matched, and the function returns zero.
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                ' A group whose aoOrders is Nothing adds neither bars nor a trade to the count, so
                ' it does not pull the mean down.
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nSubTotal = nSubTotal + oOrder.BarsInTrade
                        nNumTrades = nNumTrades + 1
                    Next
                End If
            Next oOrderData

            ' The "/" operator divides as floating point even though both operands are Integer, so
            ' the fractional part survives into the Single result; the guard keeps an empty set
            ' from dividing by a zero count.
            If nNumTrades > 0 Then nRtrn = nSubTotal / nNumTrades
            Return nRtrn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The Catch runs only when FilterNativeException returns True for the current
            ' exception pointers, and the sNativeInfo it receives is appended to the logged stack
            ' trace. Because Return was not reached, the function then yields the default zero.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average apr for the entire order group
    '********************************************************************************
    Public Function AverageAPR(ByVal sSymbol As String _
                             , ByVal nTestPeriod As enuTestPeriod _
                             , ByVal nOrderType As enuTradeTypes) As Single
        ' Returns a bar-weighted average APR: each trade's APR is multiplied by its BarsInTrade,
        ' and the sum is divided by the total bars. For example, APR 10 over 5 bars and APR 20
        ' over 15 bars give (50 + 300) / 20 = 17.5, where a plain mean would give 15.
        Dim aoFilteredData() As COrderData
        Dim nSubTotal As Single
        Dim nNumDays As Integer
        Dim nRtrn As Single
        Dim nTradeLength As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function


            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nTradeLength = oOrder.BarsInTrade
                        ' APR takes its bars-per-year, symbol, country, exchange, symbol type and
                        ' price factor from the owning group rather than from the order, so groups
                        ' with different settings are annualised separately before being pooled.
                        nSubTotal = nSubTotal + oOrder.APR(oOrderData.nNumBarsPerYear, oOrderData.sSymbol _
                                , oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType _
                                , oOrderData.dPriceFactor) * nTradeLength
                        nNumDays = nNumDays + nTradeLength
                    Next
                End If
            Next oOrderData

            ' nNumDays stays zero when there are no orders or every trade has zero bars, and the
            ' function then returns zero instead of dividing.
            If nNumDays <> 0 Then nRtrn = nSubTotal / nNumDays
            Return nRtrn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average exposure adjusted for the order grp
    '********************************************************************************
    Public Function EPR(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                      , ByVal nOrderType As enuTradeTypes) As Single
        ' Scales the geometry mean by raising it to BarsPerYear(nOrderType) divided by
        ' AverageExposure for the same filter, then passes the result through MakePercent. A zero
        ' average exposure stops the calculation with a zero result before the exponent is formed.
        Dim nGeoMean As Single
        Dim nAvgExposure As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then EPR = 0 : Exit Function
            If maoOrderData.Length <= 0 Then EPR = 0 : Exit Function

            nAvgExposure = AverageExposure(sSymbol, nTestPeriod, nOrderType)
            ' Testing for zero here keeps the exponent below from dividing by zero.
            If nAvgExposure = 0 Then EPR = 0 : Exit Function

            nGeoMean = GeometryMean(sSymbol, nTestPeriod, nOrderType)
            ' Worked example: with BarsPerYear 252 and average exposure 12 the exponent is 21, so
            ' a geometry mean of 1.01 becomes 1.01 ^ 21, about 1.232, before MakePercent is
            ' applied.
            EPR = MakePercent((nGeoMean ^ (BarsPerYear(nOrderType) / nAvgExposure)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' EPR is assigned only on the early exits and on the final line, so an exception
            ' caught while computing it leaves the result at zero.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average trade length adjusted return for the order grp
    '********************************************************************************
    Public Function LPR(ByVal sSymbol As String, ByVal nTestPeriod As EldeLin.enuTestPeriod _
                      , ByVal nOrderType As EldeLin.enuTradeTypes) As Single
        ' Works like EPR but uses AverageTradeLength as the divisor of BarsPerYear, so the
        ' exponent grows as the average trade gets shorter.
        Dim nGeoMean As Single
        Dim nAvgTradeLength As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then LPR = 0 : Exit Function
            If maoOrderData.Length <= 0 Then LPR = 0 : Exit Function

            nAvgTradeLength = AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
            ' AverageTradeLength returns zero when nothing matches or when it caught an exception,
            ' and this test stops LPR before the exponent would divide by that zero.
            If nAvgTradeLength = 0 Then LPR = 0 : Exit Function

            nGeoMean = GeometryMean(sSymbol, nTestPeriod, nOrderType)
            ' For example, an average trade length of 4.2 bars with BarsPerYear 252 gives an
            ' exponent of 60, so the geometry mean is raised to the 60th power.
            LPR = MakePercent((nGeoMean ^ (BarsPerYear(nOrderType) / nAvgTradeLength)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the optimal exposure adjusted for the order grp
    '********************************************************************************
    Public Function EPROptimal(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        ' Same formula as EPR, with the base taken from GeometryMeanF instead of GeometryMean; the
        ' exposure divisor and the zero checks are unchanged.
        Dim nGeoMean As Single
        Dim nAvgExposure As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then EPROptimal = 0 : Exit Function
            If maoOrderData.Length <= 0 Then EPROptimal = 0 : Exit Function

            nAvgExposure = AverageExposure(sSymbol, nTestPeriod, nOrderType)
            If nAvgExposure = 0 Then EPROptimal = 0 : Exit Function

            ' Only the source of the base differs from EPR, so the two results can be compared for
            ' the same filter.
            nGeoMean = GeometryMeanF(sSymbol, nTestPeriod, nOrderType)
            EPROptimal = MakePercent((nGeoMean ^ (BarsPerYear(nOrderType) / nAvgExposure)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the optimal trade length adjusted return for the order grp
    '********************************************************************************
    Public Function LPROptimal(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        ' Same formula as LPR, with the base taken from GeometryMeanF; it relies on
        ' AverageTradeLength returning zero for an empty set.
        Dim nGeoMean As Single
        Dim nAvgTradeLength As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then LPROptimal = 0 : Exit Function
            If maoOrderData.Length <= 0 Then LPROptimal = 0 : Exit Function

            nAvgTradeLength = AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
            If nAvgTradeLength = 0 Then LPROptimal = 0 : Exit Function

            ' Raises the GeometryMeanF value to BarsPerYear over the average trade length before
            ' MakePercent.
            nGeoMean = GeometryMeanF(sSymbol, nTestPeriod, nOrderType)
            LPROptimal = MakePercent((nGeoMean ^ (BarsPerYear(nOrderType) / nAvgTradeLength)))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    
    '********************************************************************************
    'Call this function to get the optimal alpha levels 
    '********************************************************************************
    Public Function OptimalAlpha(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        ' Returns the value left in nHoldAlpha after GeometryMeanF runs with it as an extra
        ' argument; GeometryMeanF's own return value is discarded.
        Dim nHoldAlpha As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then OptimalAlpha = 0 : Exit Function
            If maoOrderData.Length <= 0 Then OptimalAlpha = 0 : Exit Function

            ' The result depends entirely on GeometryMeanF writing into nHoldAlpha; if it does
            ' not, the function returns the initial zero.
            Call GeometryMeanF(sSymbol, nTestPeriod, nOrderType, nHoldAlpha)
            OptimalAlpha = nHoldAlpha

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    
    '********************************************************************************
    'Call this function to get the optimal alpha levels 
    '********************************************************************************
    Public Function OptimalAlpha(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, ByVal nOrderType As enuTradeTypes) As Single
        ' Overload that selects trades by a date range instead of a test period and forwards
        ' dMinDate and dMaxDate to the matching GeometryMeanF overload; the range is not checked
        ' here.
        Dim nHoldAlpha As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then OptimalAlpha = 0 : Exit Function
            If maoOrderData.Length <= 0 Then OptimalAlpha = 0 : Exit Function

            ' Same pattern as the test-period overload: call for the side effect on nHoldAlpha and
            ' discard the return value.
            Call GeometryMeanF(sSymbol, dMinDate, dMaxDate, nOrderType, nHoldAlpha)
            OptimalAlpha = nHoldAlpha

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average apr off of the simple profit percents
    '********************************************************************************
    Public Function AverageAPROffProfitPct(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                                         , ByVal nOrderType As enuTradeTypes) As Single
        ' Annualises simple profit percents: it adds PctNetProfitSimple for every filtered trade,
        ' multiplies the sum by BarsPerYear(nOrderType), and divides by the total bars in trade
        ' from TotalTradeLength.
        Dim aoFilteredData() As COrderData
        Dim nSubTotal As Single
        Dim nNumDays As Integer
        Dim nRtrn As Single
        Dim nNumBarsPerYear As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            ' One bars-per-year value chosen by order type is used for every group, unlike
            ' AverageAPR, which takes nNumBarsPerYear from each group; the same value is also
            ' passed to PctNetProfitSimple.
            nNumBarsPerYear = BarsPerYear(nOrderType)
            ' TotalTradeLength applies the same filter, so the numerator and the denominator cover
            ' the same trades; when it returns zero the sum is skipped and the result is zero.
            nNumDays = TotalTradeLength(sSymbol, nTestPeriod, nOrderType)
            If nNumDays > 0 Then
                aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
                If aoFilteredData Is Nothing Then Exit Function

                Dim oOrderData As COrderData
                For Each oOrderData In aoFilteredData
                    If Not oOrderData.aoOrders Is Nothing Then
                        Dim oOrder As COrderRecord
                        For Each oOrder In oOrderData.aoOrders
                            nSubTotal = nSubTotal + oOrder.PctNetProfitSimple(oOrderData, nNumBarsPerYear)
                        Next
                    End If
                Next oOrderData

                ' Worked example: simple profits of 2 and 3 percent, 252 bars per year and 30 bars
                ' in trade give (5 * 252) / 30 = 42.
                nRtrn = (nSubTotal * nNumBarsPerYear) / nNumDays
            End If

            Return nRtrn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' If an exception is caught after nRtrn was computed, the Return has not run, so the
            ' caller still gets zero.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the Longest trade in days                    (Long/Short)
    '********************************************************************************
    Public Function LongestTrade(ByVal sSymbol As String _
                               , ByVal nTestPeriod As enuTestPeriod _
                               , ByVal nOrderType As enuTradeTypes) As Integer
        ' Returns the largest BarsInTrade among the filtered trades. The running maximum starts at
        ' zero, so an empty set, or one with only zero-bar trades, returns zero.
        Dim aoFilteredData() As COrderData
        Dim nLongest As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        ' Strict less-than means ties keep the earlier value, which makes no
                        ' difference to the returned length.
                        If nLongest < oOrder.BarsInTrade Then nLongest = oOrder.BarsInTrade
                    Next
                End If
            Next oOrderData

            Return nLongest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' An exception after some groups were scanned is logged, and the function returns zero
            ' rather than the partial maximum.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    '********************************************************************************
    'Call this function to get the Shortest trade in days                         (Long/Short)
    '********************************************************************************
    Public Function ShortestTrade(ByVal sSymbol As String _
                                , ByVal nTestPeriod As enuTestPeriod _
                                , ByVal nOrderType As enuTradeTypes) As Integer
        ' Returns the smallest BarsInTrade among the filtered trades, seeded with LongestTrade for
        ' the same filter. For example, trades of 4, 9 and 2 bars start the search at 9 and end at
        ' 2. With no trades the seed is zero and stays zero.
        Dim aoFilteredData() As COrderData
        Dim nShortest As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            ' Seeding with the real maximum avoids a sentinel value, and because the longest trade
            ' is itself in the set, the minimum can only go down from there.
            nShortest = LongestTrade(sSymbol, nTestPeriod, nOrderType)

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            ' If the filter finds nothing, the seed is returned; it is already zero in that case,
            ' because LongestTrade applies the same filter.
            If aoFilteredData Is Nothing Then Return nShortest

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        If nShortest > oOrder.BarsInTrade Then nShortest = oOrder.BarsInTrade
                    Next
                End If
            Next oOrderData

            Return nShortest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    '********************************************************************************
    'Call this function to get the total length of the trade period
    '********************************************************************************
    Public Function TotalPeriodLength(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                                    , ByVal nOrderType As enuTradeTypes) As Integer
        ' Adds up group-level period lengths rather than trade lengths, so it does not read
        ' aoOrders, and a matching group with no orders still adds its length.
        Dim aoFilteredData() As COrderData
        Dim nTotalTradeLength As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                ' A backtest adds nBTLength and a forward test adds nFTLength; any other
                ' nTestPeriod value adds both, so a group with 500 backtest bars and 100 forward
                ' bars adds 600.
                If nTestPeriod = enuTestPeriod.enuBackTest Then
                    nTotalTradeLength = nTotalTradeLength + oOrderData.nBTLength
                ElseIf nTestPeriod = enuTestPeriod.enuForwardTest Then
                    nTotalTradeLength = nTotalTradeLength + oOrderData.nFTLength
                Else
                    nTotalTradeLength = nTotalTradeLength + (oOrderData.nFTLength + oOrderData.nBTLength)
                End If
            Next oOrderData

            Return nTotalTradeLength

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    '********************************************************************************
    'Call this function to get the total length of the trades
    '********************************************************************************
    Public Function TotalTradeLength(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod _
                                   , ByVal nOrderType As enuTradeTypes) As Integer
        ' Sums BarsInTrade over every filtered trade; AverageAPROffProfitPct uses this total as
        ' the number of bars to annualise over, and treats zero as nothing to average.
        Dim aoFilteredData() As COrderData
        Dim nTotalTradeLength As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        ' Groups without orders add nothing, in contrast with TotalPeriodLength,
                        ' which counts every matching group.
                        nTotalTradeLength = nTotalTradeLength + oOrder.BarsInTrade
                    Next
                End If
            Next oOrderData

            Return nTotalTradeLength

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average profit that is is not a loss 
    '********************************************************************************
    Public Function AverageProfitNotLoss(ByVal sSymbol As String _
                                       , ByVal nTestPeriod As enuTestPeriod _
                                       , ByVal nOrderType As enuTradeTypes) As Single
        ' Averages PctNetProfit over trades whose value is strictly positive; losses and
        ' break-even trades are left out of both the sum and the count. For example, 4, -2, 0 and
        ' 6 give (4 + 6) / 2 = 5. With no profitable trade the result is zero.
        Dim aoFilteredData() As COrderData
        Dim nSubTotal As Single '(cumulative)
        Dim nNumProfits As Integer
        Dim nRtrn As Single '(our answer)
        Dim nProfit As Single '(temp)
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        ' The symbol, country, exchange, symbol type and price factor all come
                        ' from the owning group, so every order in a group is priced with the same
                        ' settings.
                        nProfit = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        If nProfit > 0 Then
                            nSubTotal = nSubTotal + nProfit
                            nNumProfits = nNumProfits + 1
                        End If
                    Next
                End If
            Next oOrderData

            ' The count covers profitable trades only, so the average is not diluted by losses.
            If nNumProfits > 0 Then nRtrn = nSubTotal / nNumProfits
            Return nRtrn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the highest profit 
    '********************************************************************************
    Public Function HighestProfit(ByVal sSymbol As String _
                                , ByVal nTestPeriod As enuTestPeriod _
                                , ByVal nOrderType As enuTradeTypes) As Single
        ' Returns the largest positive PctNetProfit. The maximum starts at zero, so the result is
        ' zero when no trade is profitable; since it never drops below zero, the inner positive
        ' test filters out the same trades that the comparison would.
        Dim aoFilteredData() As COrderData
        Dim nHighest As Single
        Dim nProfit As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nProfit = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        If nProfit > 0 Then
                            ' For example, profits of 4, -2 and 6 raise the maximum to 4 and then
                            ' to 6, and the loss is skipped.
                            If nHighest < nProfit Then nHighest = nProfit
                        End If
                    Next
                End If
            Next oOrderData

            Return nHighest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the lowest profit 
    '********************************************************************************
    Public Function LowestProfit(ByVal sSymbol As String _
                               , ByVal nTestPeriod As enuTestPeriod _
                               , ByVal nOrderType As enuTradeTypes) As Single
        ' Returns the smallest strictly positive PctNetProfit, seeded with HighestProfit for the
        ' same filter. For example, 4, -2, 6 and 1.5 start at 6 and end at 1.5; losses never take
        ' part.
        Dim aoFilteredData() As COrderData
        Dim nLowest As Single
        Dim nProfit As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            ' When no trade is profitable, HighestProfit is zero, no positive value can be below
            ' it, and the function returns zero.
            nLowest = HighestProfit(sSymbol, nTestPeriod, nOrderType)
            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Return nLowest
            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nProfit = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        If nProfit > 0 Then
                            ' Only positive values reach this comparison, so the result is the
                            ' weakest win rather than the worst trade overall.
                            If nProfit < nLowest Then nLowest = nProfit
                        End If
                    Next
                End If
            Next oOrderData

            Return nLowest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the consecutive wins 
    '********************************************************************************
    Public Function ConsecutiveWins(ByVal sSymbol As String _
                                  , ByVal nTestPeriod As enuTestPeriod _
                                  , ByVal nOrderType As enuTradeTypes) As Integer
        ' Returns the longest run of consecutive trades with NetProfit above zero, in the order
        ' the groups and their orders are stored. For example, win, win, loss, win, win, win gives
        ' 3. A trade with zero net profit ends a run just as a loss does.
        Dim aoFilteredData() As COrderData
        Dim nRtrn As Integer
        Dim nHighest As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        ' This test uses NetProfit with the group's symbol type and price factor,
                        ' not the percentage PctNetProfit used by the other profit and loss
                        ' functions here.
                        If oOrder.NetProfit(oOrderData.nSymbolType, oOrderData.dPriceFactor) > 0 Then
                            nRtrn = nRtrn + 1
                            If (nRtrn > nHighest) Then nHighest = nRtrn
                        Else
                            ' The run counter is reset only by a non-winning trade, never between
                            ' groups, so a streak can carry over from the last orders of one group
                            ' into the first orders of the next.
                            nRtrn = 0
                        End If
                    Next
                End If
            Next oOrderData

            Return nHighest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the average loss
    '********************************************************************************
    Public Function AverageLoss(ByVal sSymbol As String _
                              , ByVal nTestPeriod As enuTestPeriod _
                              , ByVal nOrderType As enuTradeTypes) As Single
        ' Averages PctNetProfit over trades whose value is strictly negative, so the result is
        ' negative or zero. For example, -2, -4 and 3 give (-2 + -4) / 2 = -3. Break-even trades
        ' are excluded.
        Dim aoFilteredData() As COrderData
        Dim nSubTotal As Single '(cumulative)
        Dim nNumLosings As Integer
        Dim nRtrn As Single '(our answer)
        Dim nLoss As Single '(temp)
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nLoss = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        ' Only negative values are added and counted, so profitable trades cannot
                        ' offset the losses in this average.
                        If nLoss < 0 Then
                            nSubTotal = nSubTotal + nLoss
                            nNumLosings = nNumLosings + 1
                        End If
                    Next
                End If
            Next oOrderData

            If nNumLosings > 0 Then nRtrn = nSubTotal / nNumLosings
            Return nRtrn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    'Call this function to get the highest loss 
    '********************************************************************************
    Public Function HighestLoss(ByVal sSymbol As String _
                              , ByVal nTestPeriod As enuTestPeriod _
                              , ByVal nOrderType As enuTradeTypes) As Single
        ' Returns the most negative PctNetProfit, so "highest" means the largest loss in size. The
        ' value starts at zero and only goes down; for example, -2, -7 and 5 give -7, and with no
        ' losing trade the result is zero.
        Dim aoFilteredData() As COrderData
        Dim nHighest As Single
        Dim nLoss As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If maoOrderData Is Nothing Then Exit Function
            If maoOrderData.Length <= 0 Then Exit Function

            aoFilteredData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)
            If aoFilteredData Is Nothing Then Exit Function

            Dim oOrderData As COrderData
            For Each oOrderData In aoFilteredData
                If Not oOrderData.aoOrders Is Nothing Then
                    Dim oOrder As COrderRecord
                    For Each oOrder In oOrderData.aoOrders
                        nLoss = oOrder.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange _
                                , oOrderData.nSymbolType, oOrderData.dPriceFactor)
                        If nLoss < 0 Then
                            ' Keeping the smaller of two negative values tracks the deepest loss,
                            ' the mirror image of HighestProfit's maximum.
                            If nLoss < nHighest Then nHighest = nLoss
                        End If
                    Next
                End If
            Next oOrderData

            Return nHighest

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' As elsewhere, an exception reaches this log only if FilterNativeException accepts
            ' it, and the caller then receives zero instead of the partial result.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description _
                                        , ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
