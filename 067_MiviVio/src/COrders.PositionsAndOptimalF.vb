' Computes position figures for orders built from multi-leg trade plans: running closable
' quantities per leg and step, profit as a fraction of per-unit margin, the highest and lowest
' combined values over a position's bars, ratios derived from those extremes, whole-position entry
' and exit values, and an optimal-F search over the geometric mean of per-trade returns.
' Trade-plan arrays are grouped through sorted lists keyed by leg ID. Step numbers index the
' per-step arrays directly. WDD, Efficiency and UnrealizedGain take highest-high and lowest-low
' values as inputs, the kind HighestHigh and LowestLow compute. The instance methods read orders
' through FilterOrderData when maoOrderData is loaded and pass a flat buffer of fractional returns
' to the geometric-mean routine.
Option Strict Off
Option Explicit On


Imports System.Data.SqlClient
Imports System.Math
Imports System.Runtime.InteropServices
Imports CoreUtilityLibrary
Imports EldeLin
Imports OSDAO
Imports OSDataStoreAPI.DataStore
Imports OSUtility
Imports OSUtility.CDBConnection

Partial Public Class COrders


#Region "private variables"

#End Region

#Region "calculations for drawing equity curve from the orders"

    ''' <summary>
    ''' returns for each position and leg what is the quantity that can be closed.
    ''' </summary>
    ''' <param name="aoOrderTradePlan"></param>
    ''' <param name="anQuantity"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetClosableQuantityForEachLegPerStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByRef anQuantity()() As Single)
        ' Builds a step-by-leg table of running quantities, where row nStep holds each leg's
        ' summed fQuantity up to that step. Rows are created only when a step has an entry, so a
        ' step with no entries stays Nothing. Legs with no entry at a step stay 0 in that row and
        ' do not carry the earlier total.
        Dim nStep As Integer, nLegID As Integer
        Dim sErrorDescription As String = String.Empty
        Dim i As Integer

        Try
            ' The output is cleared first, so a null plan leaves the caller with Nothing.
            anQuantity = Nothing
            If aoOrderTradePlan Is Nothing Then Exit Sub

            Dim aoOTPGroupedByLeg As SortedList(Of Short, COrderTradePlan())
            ' Only the number of distinct leg IDs is used from this grouping, and it sets the
            ' width of each row. nLegID is used directly as the column index, so leg IDs are
            ' expected to run from 0 up to that count less one.
            aoOTPGroupedByLeg = COrders.GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

            Dim nTotalSteps As Integer
            ' There is one row per step from 0 to the highest nStep found. For example, steps 0, 1
            ' and 3 give four rows, and row 2 stays Nothing.
            nTotalSteps = GetTotalSteps(aoOrderTradePlan)

            ReDim anQuantity(0 To nTotalSteps - 1)

            For i = 0 To aoOrderTradePlan.Length - 1
                If Not aoOrderTradePlan(i) Is Nothing Then
                    nStep = aoOrderTradePlan(i).nStep
                    nLegID = aoOrderTradePlan(i).nLegID
                    If Not anQuantity(nStep) Is Nothing Then
                        ' The previous row is read as it stands at this point in the loop. The
                        ' carried total therefore covers only entries that came earlier in the
                        ' array, and only when row nStep-1 exists, so a gap in the steps stops the
                        ' carry.
                        If nStep > 0 AndAlso Not anQuantity(nStep - 1) Is Nothing Then

                            ' Example: leg 0 buys 2 at step 0 and sells 1 at step 1. Row 0 is then
                            ' 2, and row 1 is 2 + (-1) = 1, the quantity still open on that leg.
                            anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                        End If

                        anQuantity(nStep)(nLegID) += aoOrderTradePlan(i).fQuantity
                    Else
                        ' This is the first entry for this step, so the row is allocated with one
                        ' column per distinct leg before the same carry-and-add is applied.
                        ReDim anQuantity(nStep)(0 To aoOTPGroupedByLeg.Count - 1)
                        If nStep > 0 AndAlso Not anQuantity(nStep - 1) Is Nothing Then

                            anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                        End If
                        anQuantity(nStep)(nLegID) += aoOrderTradePlan(i).fQuantity
                    End If
                End If
            Next i


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            ' Only exceptions that the FilterNativeException filter accepts are caught. They are
            ' logged with the native description it filled in, and the output keeps whatever was
            ' built before the failure.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same running totals as the per-step version but ignores entries after nAtStep,
    ''' then returns only row nAtStep. afQuantity stays Nothing when that row was never created or
    ''' nAtStep lies beyond the last step.
    ''' </summary>
    Public Shared Sub GetClosableQuantityForEachLegAtStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal nAtStep As Integer, ByRef afQuantity() As Single)
        Dim nStep As Integer, nLegID As Integer
        Dim anQuantity()() As Single = Nothing
        Dim sErrorDescription As String = String.Empty
        Dim i As Integer

        Try
            afQuantity = Nothing

            If aoOrderTradePlan Is Nothing Then Exit Sub

            Dim aoOTPGroupedByLeg As SortedList(Of Short, COrderTradePlan())
            aoOTPGroupedByLeg = COrders.GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

            ReDim anQuantity(0 To COrders.GetTotalSteps(aoOrderTradePlan) - 1)

            For i = 0 To aoOrderTradePlan.Length - 1
                If Not aoOrderTradePlan(i) Is Nothing Then
                    nStep = aoOrderTradePlan(i).nStep
                    nLegID = aoOrderTradePlan(i).nLegID
                    ' Entries past nAtStep are skipped, so only rows for steps up to nAtStep can
                    ' feed the returned row.
                    If nStep <= nAtStep Then
                        If Not anQuantity(nStep) Is Nothing Then
                            If nStep > 0 Then

                                anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                            End If

                            anQuantity(nStep)(nLegID) += aoOrderTradePlan(i).fQuantity
                        Else
                            ReDim anQuantity(nStep)(0 To aoOTPGroupedByLeg.Count - 1)
                            If nStep > 0 Then

                                anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                            End If
                            anQuantity(nStep)(nLegID) += aoOrderTradePlan(i).fQuantity
                        End If
                    End If
                End If
            Next i
            If Not anQuantity Is Nothing Then
                ' The length test keeps nAtStep inside the table. With nAtStep = 5 and only four
                ' steps, nothing is returned.
                If anQuantity.Length >= nAtStep + 1 Then afQuantity = anQuantity(nAtStep)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the number of step rows needed: the largest nStep plus one. Null entries are
    ''' skipped, and since the maximum starts at 0, an array with no positive step yields 1.
    ''' </summary>
    Private Shared Function GetTotalSteps(ByVal aoOrderTradeplan() As COrderTradePlan) As Integer
        Dim nMaxStep As Integer = 0

        For i As Integer = 0 To aoOrderTradeplan.Length - 1
            If Not aoOrderTradeplan(i) Is Nothing AndAlso aoOrderTradeplan(i).nStep > nMaxStep Then
                nMaxStep = aoOrderTradeplan(i).nStep
            End If
        Next i

        Return nMaxStep + 1 ' zero based index array
    End Function


#End Region

#Region "others"
    ''' <summary>
    ''' Calculates the profit percent of the order
    ''' </summary>
    ''' <param name="oOrder">the order for which to calculate the profit percent</param>
    ''' <param name="bNet">net or gross profit</param>
    ''' <returns>the profit percent</returns>
    Public Shared Function CalculateProfitPercent(ByVal oOrder As COrderStrategy, _
                                    ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                    ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) _
                                    As Single
        Dim sErrorDescription As String = String.Empty

        Try

            ' Without a trade plan, the order's stored percentages are used and divided by 100 to
            ' give a fraction, so 12.5 becomes 0.125. With a plan, the fraction is recomputed from
            ' the plan.
            If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
                If bNet Then
                    CalculateProfitPercent = (oOrder.fProfitPctNet / 100)
                Else
                    CalculateProfitPercent = (oOrder.fProfitPctGross / 100)
                End If
            Else
                CalculateProfitPercent = CalculateProfitPercent( _
                                    oOrder.aoOrderTradePlan, sSymbol, sCountry, sExchange, _
                                    nSymbolType, dPriceFactor, dMargin, bNet)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            ' A caught exception leaves the function returning its default value of 0.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the profit percent of the order
    ''' </summary>
    ''' <param name="aoOrderTradePlan">order-trading plan array</param>
    ''' <param name="bNet">net or gross profit</param>
    ''' <returns>the profit percent</returns>
    Public Shared Function CalculateProfitPercent(ByVal aoOrderTradePlan() As COrderTradePlan, _
                                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) _
                                As Single
        Dim fMargin As Single
        Dim sErrorDescription As String = String.Empty

        Try
            ' An empty plan yields 0 here. Only the order overload falls back to stored
            ' percentages.
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then Return 0

            ' Profit is measured against margin per unit. CTradeStats.Margin is called for the
            ' plan with 1 as its second argument, and the result is then divided by the first
            ' entry's absolute quantity.
            fMargin = CTradeStats.Margin(aoOrderTradePlan, _
                                1, _
                                sSymbol, sCountry, sExchange)

            ' A zero margin or a zero first quantity would lead to division by zero, so both
            ' return 0.
            If fMargin = 0 Then Return 0
            If aoOrderTradePlan(0).fQuantity = 0 Then Return 0

            ' Example: a margin of 5000 with a first quantity of -2 gives 2500 per unit. A profit
            ' of 500 from CalculateProfit then yields 0.2.
            fMargin /= Abs(aoOrderTradePlan(0).fQuantity)

            ' The final True argument is the only difference from
            ' CalculateProfitPercentUnWeighted, which passes False.
            CalculateProfitPercent = (CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, True) / fMargin)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the profit percent of the order. It doesn't weight the result according to the spread
    ''' between the long to shirt trded futures
    ''' </summary>
    ''' <param name="bNet">net or gross profit</param>
    ''' <returns>the profit percent</returns>
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal oOrder As COrderStrategy, _
                                        ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                        ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) _
                                        As Single
        Dim sErrorDescription As String = String.Empty

        Try
            ' Mirrors the order overload of CalculateProfitPercent, including the
            ' stored-percentage fallback, but delegates to the unweighted plan overload.
            If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
                If bNet Then
                    CalculateProfitPercentUnWeighted = (oOrder.fProfitPctNet / 100)
                Else
                    CalculateProfitPercentUnWeighted = (oOrder.fProfitPctGross / 100)
                End If
            Else
                CalculateProfitPercentUnWeighted = CalculateProfitPercentUnWeighted(oOrder.aoOrderTradePlan, _
                                        sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, bNet)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the profit percent of the order. It doesn't weight the result according to the spread
    ''' between the long to shirt trded futures
    ''' </summary>
    ''' <param name="aoOrderTradePlan">order-trading plan array</param>
    ''' <param name="bNet">net or gross profit</param>
    ''' <returns>the profit percent</returns>
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal aoOrderTradePlan() As COrderTradePlan, _
                                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bNet As Boolean) _
                                As Single

        Dim fMargin As Single
        Dim sErrorDescription As String = String.Empty

        Try
            If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then Return 0

            ' Uses the same margin-per-unit division as CalculateProfitPercent, and zero margin or
            ' zero first quantity again returns 0.
            fMargin = CTradeStats.Margin(aoOrderTradePlan, 1, sSymbol, sCountry, sExchange)

            If fMargin = 0 Then Return 0
            If aoOrderTradePlan(0).fQuantity = 0 Then Return 0

            fMargin /= Abs(aoOrderTradePlan(0).fQuantity)

            CalculateProfitPercentUnWeighted = (CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, False) / fMargin)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

#End Region

#Region "position statistics"
    ''' <summary>
    ''' Highest high between begining of initial trade for the position to the last exit trade
    ''' </summary>
    ''' <returns>highest high for the position</returns>
    Public Shared Function HighestHigh(ByVal oOrder As COrderStrategy, ByVal oDP As CNSDPBase) As Single
        Dim sErrorDescription As String = String.Empty

        Try
            Dim nDPIndex As Integer
            Dim fHighValue As Single
            Dim oOptContract As IOptionContract = Nothing
            Dim aoSecurityByLegID As SortedList(Of Short, COrderTradePlan)
            ' With no trade plan, the underlying bar highs are scanned directly. With a plan, each
            ' bar's value is the quantity-weighted sum over one representative entry per leg, so
            ' the result is the highest combined position value.
            aoSecurityByLegID = GetSecurityByLegID(oOrder)

            If aoSecurityByLegID Is Nothing Then
                ' The scan is seeded from the entry bar and the loop starts one bar later. If
                ' nExitRec is before nEntryRec, the entry bar's high is returned alone.
                fHighValue = oDP.High(oOrder.nEntryRec)
                For nDPIndex = oOrder.nEntryRec + 1 To oOrder.nExitRec
                    If oDP.High(nDPIndex) > fHighValue Then
                        fHighValue = oDP.High(nDPIndex)
                    End If
                Next
                HighestHigh = fHighValue
            Else
                Dim fHighLow As Single
                ' Starts at Single.MinValue, which is returned unchanged when nExitRec is below
                ' nEntryRec.
                fHighValue = Single.MinValue
                ' On this path every bar from entry through exit is valued, the entry bar
                ' included.
                For nDPIndex = oOrder.nEntryRec To oOrder.nExitRec
                    fHighLow = 0
                    For i As Integer = 0 To aoSecurityByLegID.Count - 1
                        ' Main-symbol legs take the underlying bar high, and other legs use the
                        ' historical high of an option contract.
                        If aoSecurityByLegID.Values(i).bMainSymbol Then
                            fHighLow += oDP.High(nDPIndex) * aoSecurityByLegID.Values(i).fQuantity
                        Else
                            ' The contract is looked up once, from the first non-main leg met, and
                            ' is then reused for every later non-main leg and bar. If there is no
                            ' option data, those legs add nothing.
                            If oOptContract Is Nothing AndAlso Not oDP.OptionData Is Nothing Then
                                oOptContract = oDP.OptionData.GetHistOptionContract(aoSecurityByLegID.Values(i).oTradeOnSymbolX.sSymbol)
                            End If
                            If Not oOptContract Is Nothing Then
                                fHighLow += oOptContract.HistHigh(oDP, nDPIndex) * aoSecurityByLegID.Values(i).fQuantity
                            End If
                        End If
                    Next i
                    ' Example: a main leg of 100 with a high of 50 plus an option leg of -1 with a
                    ' HistHigh of 3 gives 100*50 + (-1)*3 = 4997 for that bar.
                    If fHighValue < fHighLow Then fHighValue = fHighLow
                Next nDPIndex
                HighestHigh = fHighValue
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the first plan entry met for each leg ID, keyed and sorted by leg ID, so later entries
    ''' for the same leg are ignored. Returns Nothing for a missing or empty plan, which HighestHigh
    ''' and LowestLow treat as a position with no legs.
    ''' </summary>
    Private Shared Function GetSecurityByLegID(ByVal oOrder As COrderStrategy) As SortedList(Of Short, COrderTradePlan)
        Dim aoSecurityByLegID As New SortedList(Of Short, COrderTradePlan)
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing

        For i As Integer = 0 To oOrder.aoOrderTradePlan.Length - 1

            With oOrder.aoOrderTradePlan(i)
                If Not aoSecurityByLegID.ContainsKey(.nLegID) Then
                    aoSecurityByLegID.Add(.nLegID, oOrder.aoOrderTradePlan(i))
                End If
            End With

        Next

        Return aoSecurityByLegID
    End Function

    ''' <summary>
    ''' Builds the same first-entry-per-leg mapping for COrderRecord orders.
    ''' </summary>
    Friend Shared Function GetSecurityByLegID(ByVal oOrder As COrderRecord) As SortedList(Of Short, COrderTradePlan)
        Dim aoSecurityByLegID As New SortedList(Of Short, COrderTradePlan)
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing

        For i As Integer = 0 To oOrder.aoOrderTradePlan.Length - 1

            With oOrder.aoOrderTradePlan(i)
                If Not aoSecurityByLegID.ContainsKey(.nLegID) Then
                    aoSecurityByLegID.Add(.nLegID, oOrder.aoOrderTradePlan(i))
                End If
            End With

        Next

        Return aoSecurityByLegID
    End Function

    ''' <summary>
    ''' Groups non-null plan entries into per-leg arrays, keyed and sorted by leg ID, with each
    ''' leg's entries kept in their original array order. Returns Nothing for a null or empty input,
    ''' and an input made only of Nothing entries gives an empty list.
    ''' </summary>
    Private Shared Function GetOrderTradplanGroupedByLegID(ByVal aoOrderTradeplan() As COrderTradePlan) As SortedList(Of Short, COrderTradePlan())
        Dim aoLegsOTP As SortedList(Of Short, ArrayList) = New SortedList(Of Short, ArrayList)()
        Dim aoOrderOTP As SortedList(Of Short, COrderTradePlan()) = New SortedList(Of Short, COrderTradePlan())()

        If aoOrderTradeplan Is Nothing OrElse aoOrderTradeplan.Length = 0 Then Return Nothing

        Dim i As Integer
        Dim oArrayOTP As ArrayList
        Dim aoArrOTP() As COrderTradePlan
        For i = 0 To aoOrderTradeplan.Length - 1
            If Not aoOrderTradeplan(i) Is Nothing Then
                If aoLegsOTP.ContainsKey(aoOrderTradeplan(i).nLegID) Then
                    oArrayOTP = aoLegsOTP.Item(aoOrderTradeplan(i).nLegID)
                    oArrayOTP.Add(aoOrderTradeplan(i))
                Else
                    oArrayOTP = New ArrayList
                    oArrayOTP.Add(aoOrderTradeplan(i))
                    aoLegsOTP.Add(aoOrderTradeplan(i).nLegID, oArrayOTP)
                End If
            End If
        Next i
        For i = 0 To aoLegsOTP.Count - 1
            ReDim aoArrOTP(0 To aoLegsOTP.Values(i).Count - 1)
            ' ToArray with the element type turns the ArrayList into a typed COrderTradePlan
            ' array.
            aoArrOTP = CType(aoLegsOTP.Values(i).ToArray(GetType(COrderTradePlan)), COrderTradePlan())
            aoOrderOTP.Add(aoLegsOTP.Keys(i), aoArrOTP)
        Next i
        Return aoOrderOTP
    End Function

    ''' <summary>
    ''' Lowest low between begining of initial trade for the position to the last exit trade
    ''' </summary>
    ''' <returns>lowest low for the position</returns>
    Public Shared Function LowestLow(ByVal oOrder As COrderStrategy, ByVal oDP As CNSDPBase) As Single
        Dim sErrorDescription As String = String.Empty

        Try
            Dim nDPIndex As Integer
            Dim fLowValue As Single
            Dim oOptContract As IOptionContract = Nothing

            Dim aoSecurityByLegID As SortedList(Of Short, COrderTradePlan)
            ' Mirrors HighestHigh using lows, minima and HistLow. The plain path starts from the
            ' entry bar's low. The leg path starts from Single.MaxValue, which is returned
            ' unchanged when nExitRec is before nEntryRec.
            aoSecurityByLegID = GetSecurityByLegID(oOrder)

            If aoSecurityByLegID Is Nothing Then
                fLowValue = oDP.Low(oOrder.nEntryRec)
                For nDPIndex = oOrder.nEntryRec + 1 To oOrder.nExitRec
                    If oDP.Low(nDPIndex) < fLowValue Then
                        fLowValue = oDP.Low(nDPIndex)
                    End If
                Next
                LowestLow = fLowValue
            Else
                Dim fLowLow As Single
                fLowValue = Single.MaxValue
                For nDPIndex = oOrder.nEntryRec To oOrder.nExitRec
                    fLowLow = 0
                    For i As Integer = 0 To aoSecurityByLegID.Count - 1
                        If aoSecurityByLegID.Values(i).bMainSymbol Then
                            fLowLow += oDP.Low(nDPIndex) * aoSecurityByLegID.Values(i).fQuantity
                        Else
                            ' As in HighestHigh, one option contract found from the first non-main
                            ' leg serves every non-main leg.
                            If oOptContract Is Nothing AndAlso Not oDP.OptionData Is Nothing Then
                                oOptContract = oDP.OptionData.GetHistOptionContract(aoSecurityByLegID.Values(i).oTradeOnSymbolX.sSymbol)
                            End If
                            If Not oOptContract Is Nothing Then
                                fLowLow += oOptContract.HistLow(oDP, nDPIndex) * aoSecurityByLegID.Values(i).fQuantity
                            End If
                        End If
                    Next i
                    If fLowValue > fLowLow Then fLowValue = fLowLow
                Next nDPIndex
                LowestLow = fLowValue
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Function

    ''' <summary>
    ''' the different between the initial entry price and the lowest low of the order
    ''' divied by the initial entry
    ''' </summary>
    ''' <returns>the calculated WDD</returns>
    Friend Shared Function WDD(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        ' Expresses the worst adverse move as a percentage of the entry value. A non-positive
        ' entry value returns 0 so it is never used as a divisor.
        If tOrder.EntryValue <= 0 Then Return 0
        Dim nWDD As Single = 0

        If tOrder.IsLong Then
            ' Long case, the drop to the lowest low: entry 100 and lowest 90 give 0.1, returned as
            ' 10. A lowest low at or above entry leaves 0.
            If tOrder.EntryValue - fLowestLow > 0 Then nWDD = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
        Else
            ' Short case, the rise to the highest high: entry 50 and highest 55 give 10.
            If fHighestHigh - tOrder.EntryValue > 0 Then nWDD = Abs((tOrder.EntryValue - fHighestHigh) / tOrder.EntryValue)
        End If

        Return nWDD * 100
    End Function

    ''' <summary>
    ''' the different between exit and entry price of the order divided
    ''' by the different between between highest high and lowest low of the order
    ''' </summary>
    ''' <returns>the calculated Efficiency</returns>
    Friend Shared Function Efficiency(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        ' A flat range would divide by zero, so it returns 0.
        If fHighestHigh = fLowestLow Then Return 0

        Dim nEfficiency As Single
        ' Both branches take the absolute value, so direction does not change the result: the
        ' captured move as a share of the full high-low range. Example: entry 100, exit 110, high
        ' 115 and low 95 give 10/20, returned as 50.
        If tOrder.IsLong Then
            nEfficiency = Abs((tOrder.ExitValue - tOrder.EntryValue) / (fHighestHigh - fLowestLow))
        Else
            nEfficiency = Abs((tOrder.EntryValue - tOrder.ExitValue) / (fHighestHigh - fLowestLow))
        End If
        Return nEfficiency * 100
    End Function


    ''' <summary>
    ''' calculations for the equity line
    ''' for every position - check all trading days for every position that have no exit signal and
    ''' work out if the profit of this trade is higher than the initial enter price divided by the initial enter price
    ''' </summary>
    ''' <returns>the calculated UnrealizedGain</returns>
    Friend Shared Function UnrealizedGain(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        ' A non-positive entry value returns 0.
        If tOrder.EntryValue <= 0 Then Return 0

        Dim nGain As Single
        If tOrder.IsLong Then
            ' Long case: when the highest high beat the realised exit, the result is that best
            ' move as a percentage of entry, otherwise 0. Example: entry 100, exit 105 and highest
            ' 112 give 12.
            If tOrder.ExitValue - tOrder.EntryValue < fHighestHigh - tOrder.EntryValue Then nGain = (fHighestHigh - tOrder.EntryValue) / tOrder.EntryValue

        Else
            ' Short case, the mirror using the lowest low: entry 100, exit 95 and lowest 90 give
            ' 10.
            If tOrder.EntryValue - tOrder.ExitValue < tOrder.EntryValue - fLowestLow Then nGain = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
        End If
        Return nGain * 100
    End Function

#End Region

#Region "historical position details report"
    ''' <summary>
    ''' Entry value is the sum over legs of the first plan entry's price times quantity, and exit
    ''' value uses each leg's last entry. Example: a leg entered at 10 for 100 and exited at 12 for
    ''' -100 adds 1000 and -1200, so signs follow the quantities.
    ''' </summary>
    Public Shared Sub CalcEntryExitPriceForWholePosition(ByVal oOrderStrategy As COrderStrategy, ByRef fEntryPrice As Single, ByRef fExitPrice As Single)
        Dim sErrorDescription As String = String.Empty

        Try
            Dim aoOTPGroupedByLeg As SortedList(Of Short, COrderTradePlan())
            aoOTPGroupedByLeg = COrders.GetOrderTradplanGroupedByLegID(oOrderStrategy.aoOrderTradePlan)

            fEntryPrice = 0
            fExitPrice = 0

            ' Both outputs are zeroed before this check, so an order without a usable plan reports
            ' 0 and 0.
            If aoOTPGroupedByLeg Is Nothing OrElse aoOTPGroupedByLeg.Count = 0 Then Exit Sub

            Dim aoOTP() As COrderTradePlan

            For i As Integer = 0 To aoOTPGroupedByLeg.Count - 1
                aoOTP = aoOTPGroupedByLeg.Values(i)
                fEntryPrice += aoOTP(0).fPrice * aoOTP(0).fQuantity
                fExitPrice += aoOTP(aoOTP.Length - 1).fPrice * aoOTP(aoOTP.Length - 1).fQuantity
            Next i
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, False)
        End Try
    End Sub

    ''' <summary>
    ''' Searches linearly for the first entry that matches both leg and step, and returns -1 when
    ''' none matches.
    ''' </summary>
    Private Shared Function GetOrderTradeplanIndexByStepAndLegId(ByVal aoOrderTradeplan() As COrderTradePlan, ByVal nStep As Integer, ByVal nLegID As Integer) As Integer
        For i As Integer = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(i).nLegID = nLegID AndAlso _
                aoOrderTradeplan(i).nStep = nStep Then Return i
        Next i
        Return -1
    End Function
#End Region

#Region "Optimal F"
    ''' <summary>
    ''' Calculates the geometry mean for the specified orders
    ''' </summary>
    ''' <param name="sSymbol">the symbol</param>
    ''' <param name="nTestPeriod">test period</param>
    ''' <param name="nOrderType">order type</param>
    ''' <returns>the calculated geometry mean</returns>
    Private Function GeometryMean(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
                                    ByVal nOrderType As enuTradeTypes) As Single
        ' Takes the geometric mean of every filtered order's net return at a fixed factor of 1,
        ' with no optimal-F search.
        Const fF As Single = 1.0!

        ' Without loaded order data, the function exits with its default of 0.
        If maoOrderData Is Nothing Then Exit Function

        Dim aoOrderData() As COrderData

        aoOrderData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim fValues() As Single
        Dim nCount As Integer = 0

        ReDim fValues(-1)

        If Not aoOrderData Is Nothing Then
            For Each oOrderData In aoOrderData
                If Not oOrderData.aoOrders Is Nothing Then
                    For Each oOrderRecord In oOrderData.aoOrders
                        ' The buffer grows by about 1000 slots at a time. nCount, not the array
                        ' length, marks how many values are filled, and it is passed on so unused
                        ' trailing slots are ignored.
                        If nCount >= fValues.Length Then
                            ReDim Preserve fValues(0 To nCount + 1000)
                        End If

                        ' PctNetProfit is divided by 100, so 5 percent becomes the 0.05 return the
                        ' geometric mean works with.
                        fValues(nCount) = oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor) / 100
                        nCount += 1
                    Next
                End If
            Next
        End If

        Return GeometryMean(fValues, nCount, fF)
    End Function

    ''' <summary>
    ''' Calculates the geometry mean for the specified orders
    ''' </summary>
    ''' <param name="sSymbol">the symbol</param>
    ''' <param name="nTestPeriod">test period</param>
    ''' <param name="nOrderType">order type</param>
    ''' <returns>the calculated geometry mean</returns>
    Private Function GeometryMeanF(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
                                    ByVal nOrderType As enuTradeTypes, Optional ByRef fBestAlpha As Single = 0) As Single
        Dim aoOrderData() As COrderData

        If maoOrderData Is Nothing Then Exit Function

        aoOrderData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

        ' fBestAlpha receives the factor that gave the largest mean in the search overload.
        Return GeometryMeanF(aoOrderData, fBestAlpha)
    End Function


    ''' <summary>
    ''' Calculates the geometry mean for the specified orders
    ''' </summary>
    ''' <param name="sSymbol">the symbol</param>
    ''' <param name="dMinDate">minimum date</param>
    ''' <param name="dMaxDate">maximum date</param>
    ''' <param name="nOrderType">order type</param>
    ''' <returns>the calculated geometry mean</returns>
    Private Function GeometryMeanF(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, _
                                    ByVal nOrderType As enuTradeTypes, ByRef fBestAlpha As Single) As Single
        Dim aoOrderData() As COrderData

        If maoOrderData Is Nothing Then Exit Function

        ' Uses the date-range form of the same filter, then runs the same search.
        aoOrderData = FilterOrderData(sSymbol, dMinDate, dMaxDate, nOrderType, False, 0, True)

        Return GeometryMeanF(aoOrderData, fBestAlpha)
    End Function


    ''' <summary>
    ''' Calculates the geometry mean for the specified orders
    ''' </summary>
    ''' <param name="aoOrderData">array of order data records</param>
    ''' <returns>the calculated geometry mean</returns>
    Private Function GeometryMeanF(ByVal aoOrderData() As COrderData, ByRef fBestAlpha As Single) As Single
        ' Collects each order's net return as a fraction, then looks for the factor F that
        ' maximises the geometric mean of (1 + F * return).
        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim fValues() As Single
        Dim nCount As Integer = 0
        Dim nCounter As Integer
        Dim fF As Single

        ReDim fValues(-1)

        If Not aoOrderData Is Nothing Then
            For Each oOrderData In aoOrderData
                If Not oOrderData.aoOrders Is Nothing Then
                    For Each oOrderRecord In oOrderData.aoOrders
                        If nCount >= fValues.Length Then
                            ReDim Preserve fValues(0 To nCount + 1000)
                        End If

                        fValues(nCount) = oOrderRecord.PctNetProfit(oOrderData.sSymbol, oOrderData.sCountry, oOrderData.sExchange, oOrderData.nSymbolType, oOrderData.dPriceFactor) / 100
                        nCount += 1
                    Next
                End If
            Next
        End If

        ' With no orders there is no search, and fBestAlpha keeps whatever the caller passed in.
        If nCount = 0 Then Return 0
        ' Trims the growth buffer to exactly the filled values.
        ReDim Preserve fValues(0 To nCount - 1)

        Dim fMaxGM As Single
        Dim fGM As Single

        ' try the geometry mean with different F
        ' where F is from 0 to 10 with 0.05 step
        For nCounter = 0 To 200
            fF = nCounter / 20.0!
            fGM = GeometryMean(fValues, nCount, fF)
            ' Strictly greater keeps the smallest F on ties. F = 0 always gives a mean of 1, so
            ' with any data fMaxGM ends at least 1 and fBestAlpha is always set.
            If fGM > fMaxGM Then
                fMaxGM = fGM
                fBestAlpha = fF
            End If
        Next

        Return fMaxGM
    End Function


    ''' <summary>
    ''' Multiplies the terms (1 + fFactor * r) across the first nNumValues returns and takes the
    ''' nNumValues-th root. Example: returns 0.1 and -0.05 with factor 1 give 1.1 * 0.95 = 1.045,
    ''' whose square root is about 1.022.
    ''' </summary>
    Private Function GeometryMean(ByVal afData() As Single, ByVal nNumValues As Integer, ByVal fFactor As Single) As Single
        Dim fGeoMean As Single
        ' Zero values return 0 rather than the empty product 1.
        If nNumValues = 0 Then Return 0

        fGeoMean = 1.0!
        For i As Integer = 0 To nNumValues - 1
            fGeoMean *= (1.0! + fFactor * afData(i))
            ' if the loss is too big it can produce negative values....
            If fGeoMean < 0 Then
                ' A negative running product is set to 0 and the loop stops, so the result is 0,
                ' which loses to any positive mean in the F search.
                fGeoMean = 0
                Exit For
            End If
        Next i

        Return fGeoMean ^ (1 / nNumValues)
    End Function


    ''' <summary>
    ''' Returns the arithmetic mean of Exposure over every filtered order, or 0 when there is no
    ''' data or no orders.
    ''' </summary>
    Private Function AverageExposure(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
                                        ByVal nOrderType As enuTradeTypes) As Single
        If maoOrderData Is Nothing Then Exit Function

        Dim aoOrderData() As COrderData

        aoOrderData = FilterOrderData(sSymbol, nTestPeriod, nOrderType, False, 0)

        Dim oOrderData As COrderData
        Dim oOrderRecord As COrderRecord
        Dim nExposure As Single = 0
        Dim nCount As Integer = 0

        If Not aoOrderData Is Nothing Then
            For Each oOrderData In aoOrderData
                If Not oOrderData.aoOrders Is Nothing Then
                    For Each oOrderRecord In oOrderData.aoOrders
                        nExposure += oOrderRecord.Exposure
                        nCount += 1
                    Next
                End If
            Next
        End If

        If nCount = 0 Then
            Return 0
        Else
            Return nExposure / nCount
        End If

    End Function

#End Region

End Class
