' Orders equity orders for a portfolio simulation and maps sort-field codes to and from localized
' display names. The constructor keeps the reuse-intraday-money flag and the sort-field list from
' the parameters. Compare sorts by date, then by the new-position and exit flags, then by the
' configured fields through CompareOrders and CompareOrdersByType, and last by trade plan order
' index. The Shared pair PortSimCompareFieldToString and StringToPortSimCompareField turn a field
' code into its label and back. Option Compare Text makes the StrComp match case-insensitive, but
' the String.CompareTo calls on symbol, exchange and strategy are not affected by it.
Option Compare Text

Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modLocalize

Public Class CEquityComparer
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Decides whether same-date new-position orders sort after or before the other orders; see
    ''' Compare.
    ''' </summary>
    Dim mbReUseIntradayMoney As Boolean
    ''' <summary>
    ''' Sort fields are tried in array order, each with its own direction, until one separates two
    ''' orders.
    ''' </summary>
    Dim matSort As EldeLin.typePortSimCompareField()

    ''' <summary>
    ''' Orders are sorted as the simulation's parameters ask: intraday money reuse and the sort fields.
    ''' </summary>
    Public Sub New(ByVal oParameters As EldeLin.CEquityParameters)
        mbReUseIntradayMoney = oParameters.bReuseIntradayMoney
        matSort = oParameters.atSortOrder
    End Sub

    ''' <summary>
    ''' Returns 0 when either argument is not a CEquityOrder. It also returns 0 when an error is
    ''' caught and logged, because the return value is then never set.
    ''' </summary>
    Public Function Compare(ByVal oX As Object, ByVal oY As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            If TypeOf oX Is EldeLin.CEquityOrder Then

                If TypeOf oY Is EldeLin.CEquityOrder Then

                    Dim oOrderX As EldeLin.CEquityOrder
                    Dim oOrderY As EldeLin.CEquityOrder
                    Dim nRetVal As Integer

                    oOrderX = CType(oX, EldeLin.CEquityOrder)
                    oOrderY = CType(oY, EldeLin.CEquityOrder)

                    ' Date is the primary key, ascending; the flag and field rules below apply
                    ' only to orders on the same date.
                    nRetVal = oOrderX.dDate.CompareTo(oOrderY.dDate)

                    If nRetVal = 0 Then

                        ' Boolean.CompareTo puts False before True, so with reuse on, orders for
                        ' existing positions sort ahead of new-position orders. Example:
                        ' X.bNewPosition True and Y False gives 1, so X goes after Y.
                        If mbReUseIntradayMoney Then

                            nRetVal = oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)

                            If nRetVal <> 0 Then
                                Compare = nRetVal
                                Exit Function
                            End If

                            nRetVal = oOrderX.bExit.CompareTo(oOrderY.bExit)

                            If nRetVal <> 0 Then
                                Compare = nRetVal
                                Exit Function
                            End If

                        Else

                            ' Negated, so without reuse new-position orders come first: the same X
                            ' and Y give -1 and X goes before Y.
                            nRetVal = -1 * oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)

                            If nRetVal <> 0 Then
                                Compare = nRetVal
                                Exit Function
                            End If

                            ' In both branches, when the new-position flags tie, non-exit orders
                            ' precede exit orders.
                            nRetVal = oOrderX.bExit.CompareTo(oOrderY.bExit)

                            If nRetVal <> 0 Then
                                Compare = nRetVal
                                Exit Function
                            End If

                        End If
                        
                        ' Only when the date and both flags tie do the configured sort fields
                        ' decide.
                        nRetVal = CompareOrders(oOrderX, oOrderY)

                    End If

                    ' Any nonzero result so far, including a differing date, is final.
                    If nRetVal <> 0 Then
                        Compare = nRetVal
                        Exit Function
                    End If

                    'finally, we sort orders by Trade Plan Index to insure presentation stability
                    nRetVal = -1 * oOrderX.nTradeplanOrderIndex.CompareTo(oOrderY.nTradeplanOrderIndex)

                    ' The last key is descending: nTradeplanOrderIndex 5 against 2 gives -1, so
                    ' the order with index 5 comes first. Orders equal on every key return 0.
                    Compare = nRetVal
                End If

            End If

            Exit Function

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Function

    ''' <summary>
    ''' Walks matSort in order and returns the first nonzero field result, so earlier entries take
    ''' precedence. An empty sort list or a full tie returns 0. Example: sorting by Symbol then BT
    ''' APR, with equal symbols the APR comparison decides.
    ''' </summary>
    Public Function CompareOrders(ByVal oOrderX As EldeLin.CEquityOrder, _
                                  ByVal oOrderY As EldeLin.CEquityOrder) As Integer


        Dim nRetVal As Integer
        Dim nIdx As Integer

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            For nIdx = 0 To matSort.Length - 1

                nRetVal = CompareOrdersByType(oOrderX, oOrderY, matSort(nIdx).nField, matSort(nIdx).bAscending)

                If nRetVal <> 0 Then
                    CompareOrders = nRetVal
                    Exit Function
                End If

            Next nIdx


            CompareOrders = 0
            Exit Function

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Function

    ''' <summary>
    ''' Compares one field; a negative result means X comes before Y, and the sign is flipped when
    ''' bAscending is False. enuNone and any code not listed in the Select give 0, which
    ''' CompareOrders treats as a tie.
    ''' </summary>
    Public Function CompareOrdersByType(ByVal oOrderX As EldeLin.CEquityOrder, ByVal oOrderY As EldeLin.CEquityOrder, ByVal nCompareType As EldeLin.enuPortSimCompareField, ByVal bAscending As Boolean) As Integer


        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Dim nRetVal As Integer

        Try

            Select Case nCompareType

                Case enuPortSimCompareField.enuNone

                    nRetVal = 0

                Case enuPortSimCompareField.enuSymbol

                    nRetVal = oOrderX.sSymbol.CompareTo(oOrderY.sSymbol)

                Case enuPortSimCompareField.enuExchange

                    nRetVal = oOrderX.sExchange.CompareTo(oOrderY.sExchange)

                Case enuPortSimCompareField.enuStrategy

                    nRetVal = oOrderX.sStrategy.CompareTo(oOrderY.sStrategy)

                Case enuPortSimCompareField.enuLongShort

                    ' Negated so that, ascending, a long order (True) ranks before a short one; X
                    ' long and Y short gives -1.
                    nRetVal = -1 * oOrderX.bLong.CompareTo(oOrderY.bLong)

                Case enuPortSimCompareField.enuBTAPR

                    nRetVal = oOrderX.tBTStats.btapr.CompareTo((oOrderY.tBTStats.btapr))

                Case enuPortSimCompareField.enuBTHR

                    nRetVal = oOrderX.tBTStats.bthr.CompareTo(oOrderY.tBTStats.bthr)

                Case enuPortSimCompareField.enuAdvisor

                    nRetVal = oOrderX.nADV.CompareTo(oOrderY.nADV)

                Case enuPortSimCompareField.enuBTNetProfit

                    nRetVal = oOrderX.tBTStats.btnp.CompareTo((oOrderY.tBTStats.btnp))

                Case enuPortSimCompareField.enuBTAvgProfitPerTrade

                    nRetVal = oOrderX.tBTStats.fBTAvgPerTrade.CompareTo(oOrderY.tBTStats.fBTAvgPerTrade)

                Case enuPortSimCompareField.enuBTNumLongs

                    nRetVal = oOrderX.tBTStats.btnl.CompareTo((oOrderY.tBTStats.btnl))

                Case enuPortSimCompareField.enuBTNumShorts

                    nRetVal = oOrderX.tBTStats.btns.CompareTo((oOrderY.tBTStats.btns))

                Case enuPortSimCompareField.enuBTNumTrades

                    nRetVal = oOrderX.tBTStats.btnt.CompareTo((oOrderY.tBTStats.btnt))

                Case enuPortSimCompareField.enuBTNumProfitableLongs

                    nRetVal = oOrderX.tBTStats.btpl.CompareTo((oOrderY.tBTStats.btpl))

                Case enuPortSimCompareField.enuBTNumProfitableShorts

                    nRetVal = oOrderX.tBTStats.btps.CompareTo((oOrderY.tBTStats.btps))

                Case enuPortSimCompareField.enuBTNumProfitableTrades

                    nRetVal = oOrderX.tBTStats.btpt.CompareTo((oOrderY.tBTStats.btpt))

                Case enuPortSimCompareField.enuBTNumDaysInTrade

                    nRetVal = oOrderX.tBTStats.bttdays.CompareTo((oOrderY.tBTStats.bttdays))

            End Select

            ' Example: BT APR 10 for X and 20 for Y gives -1 ascending; descending it becomes 1,
            ' so the higher APR comes first.
            If bAscending = False Then

                nRetVal = -1 * nRetVal

            End If

            CompareOrdersByType = nRetVal


        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Function

    ''' <summary>
    ''' Returns the localized label for a field code; enuNone gives an empty string and an unlisted
    ''' code gives '?'. StringToPortSimCompareField matches against these labels, so changing a
    ''' label changes which text it parses.
    ''' </summary>
    Public Shared Function PortSimCompareFieldToString(ByVal nField As EldeLin.enuPortSimCompareField) As String

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            Select Case nField
                Case enuPortSimCompareField.enuNone
                    PortSimCompareFieldToString = ""
                Case enuPortSimCompareField.enuAdvisor
                    PortSimCompareFieldToString = TL("Advisor")
                Case enuPortSimCompareField.enuBTAPR
                    PortSimCompareFieldToString = TL("BT APR")
                Case enuPortSimCompareField.enuBTAvgProfitPerTrade
                    PortSimCompareFieldToString = TL("BT Avg Profit/Trade")
                Case enuPortSimCompareField.enuBTHR
                    PortSimCompareFieldToString = TL("BT Hitrate")
                Case enuPortSimCompareField.enuBTNetProfit
                    PortSimCompareFieldToString = TL("BT Net Profit")
                Case enuPortSimCompareField.enuBTNumLongs
                    PortSimCompareFieldToString = TL("BT Num Longs")
                Case enuPortSimCompareField.enuBTNumProfitableLongs
                    PortSimCompareFieldToString = TL("BT Num Profitable Longs")
                Case enuPortSimCompareField.enuBTNumProfitableShorts
                    PortSimCompareFieldToString = TL("BT Num Profitable Shorts")
                Case enuPortSimCompareField.enuBTNumProfitableTrades
                    PortSimCompareFieldToString = TL("BT Num Profitable Trades")
                Case enuPortSimCompareField.enuBTNumShorts
                    PortSimCompareFieldToString = TL("BT Num Shorts")
                Case enuPortSimCompareField.enuBTNumTrades
                    PortSimCompareFieldToString = TL("BT Num Trades")
                Case enuPortSimCompareField.enuBTNumDaysInTrade
                    PortSimCompareFieldToString = TL("BT Total Days in Trade")
                Case enuPortSimCompareField.enuExchange
                    PortSimCompareFieldToString = TL("Exchange")
                Case enuPortSimCompareField.enuLongShort
                    PortSimCompareFieldToString = TL("Signal Direction")
                Case enuPortSimCompareField.enuStrategy
                    PortSimCompareFieldToString = TL("Strategy")
                Case enuPortSimCompareField.enuSymbol
                    PortSimCompareFieldToString = TL("Symbol")
                Case Else
                    PortSimCompareFieldToString = "?"

            End Select

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Function

    Public Shared Function StringToPortSimCompareField(ByVal sField As String) As EldeLin.enuPortSimCompareField

        Dim nField As EldeLin.enuPortSimCompareField
        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            ' Tries every enum value from enuNone through enuStrategy in numeric order and returns
            ' the first whose label matches sField case-insensitively. An empty sField matches the
            ' empty label of enuNone.
            For nField = EldeLin.enuPortSimCompareField.enuNone To EldeLin.enuPortSimCompareField.enuStrategy

                If StrComp(sField, PortSimCompareFieldToString(nField)) = 0 Then
                    StringToPortSimCompareField = nField
                    Exit Function
                End If

            Next nField

            ' No label matched, so the text falls back to enuNone, which CompareOrdersByType
            ' treats as no comparison.
            StringToPortSimCompareField = EldeLin.enuPortSimCompareField.enuNone
            Exit Function

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try


    End Function

End Class
