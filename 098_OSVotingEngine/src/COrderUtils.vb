' Shared helpers for orders: predicates that sort order types and order events into groups,
' enum-to-text labels, conversion between a price level and an offset in ATR, percent, point or
' PIP units, a tick-based replace test, and bar-by-bar fill simulation. The type predicates drive
' the rest, because SetOrderLevel, GetOrderLevels, ReplaceOrder and the virtual-level checks
' branch on them. CalculateOffset and GetPriceFromOffset work in opposite directions around a
' basis price that the offset direction chooses. GetOrderLevels fills a CTypePlaceOrderDetails
' whose fields ReplaceOrder compares with the submitted prices. Nothing is kept between calls, and
' each member logs filtered exceptions, after which a function returns its type's default.
Option Explicit On

Imports EldeLin
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices

''' <summary>
''' Utility methods for working with IOrder object
''' </summary>
''' <remarks></remarks>
Public Class COrderUtils

    ''' <summary>
    ''' All members are Shared, so the constructor is Private to keep callers from creating
    ''' instances of the class.
    ''' </summary>
    Private Sub New()
        'Hide Constructor
    End Sub

    'methods for determining the characteristics of a specified order type

    ''' <summary>
    ''' true if the specified order type is market type
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsMarketOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' True for the six market-style types below, enuBarOpen among them. GetOrderLevels relies
        ' on this set to treat a positive StopOffset as an absolute stop price.
        Const cstrProcName As String = "IsMarketOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            'order types without price offset
            Return (nOrderType = IOrder.enuOrderType.enuMarket OrElse nOrderType = IOrder.enuOrderType.enuMarketClose OrElse _
                    nOrderType = IOrder.enuOrderType.enuMarketOpen OrElse nOrderType = IOrder.enuOrderType.enuMarketTrail OrElse _
                    nOrderType = IOrder.enuOrderType.enuMarketTTO OrElse nOrderType = IOrder.enuOrderType.enuBarOpen)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The When filter runs FilterNativeException before the stack unwinds and hands it
            ' sNativeInfo, whose text is then appended to the logged stack trace. Exceptions the
            ' filter does not accept are not caught and propagate to the caller. After logging,
            ' control leaves the Try and the function returns the Boolean default False; every
            ' member below repeats this pattern with its own return type's default.
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type is limit type
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Limit-style set: six explicit types plus everything IsDiscretionaryOrder and
        ' IsReserveOrder accept, so enuDiscretionary, enuReserve, enuReserveDisc and enuReserveTTO
        ' are all limit orders here, while enuReservePEG is not. enuStopLimit is in this set and
        ' also in IsStopOrder's, which is why SetOrderLevel tests for it before calling either
        ' predicate, and why the virtual-level checks look at both of its offset units.
        Const cstrProcName As String = "IsLimitOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuLimit OrElse nOrderType = IOrder.enuOrderType.enuLimitClose OrElse _
                    nOrderType = IOrder.enuOrderType.enuLimitOpen OrElse nOrderType = IOrder.enuOrderType.enuLimitTrail OrElse _
                    nOrderType = IOrder.enuOrderType.enuLimitTTO OrElse nOrderType = IOrder.enuOrderType.enuStopLimit OrElse _
                    IsDiscretionaryOrder(nOrderType) OrElse IsReserveOrder(nOrderType))

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type support tto
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsTTOOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Five TTO variants. enuLimitTTO, enuMarketTTO and enuStopTTO also belong to the limit,
        ' market and stop sets, and enuReserveTTO to the reserve and limit sets, so only
        ' enuTTOOrder answers True here and to none of those other predicates.
        Const cstrProcName As String = "IsTTOOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuTTOOrder OrElse nOrderType = IOrder.enuOrderType.enuLimitTTO OrElse _
                    nOrderType = IOrder.enuOrderType.enuMarketTTO OrElse nOrderType = IOrder.enuOrderType.enuStopTTO OrElse _
                    nOrderType = IOrder.enuOrderType.enuReserveTTO)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Function

    ''' <summary>
    ''' true if the specified order type is stop type
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Only enuStopLimit, enuStopMarket and enuStopTTO count. enuStopTrail and enuTrailingStop
        ' return False; pricing code reaches enuTrailingStop through IsTrailingOrder instead.
        Const cstrProcName As String = "IsStopOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuStopLimit OrElse nOrderType = IOrder.enuOrderType.enuStopMarket OrElse _
                    nOrderType = IOrder.enuOrderType.enuStopTTO) 'careful in the future as stop trailing was added

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type is DS
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsDiscretionaryOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' enuReserveDisc is both discretionary and reserve, so IsLimitOrder reaches it through
        ' either helper.
        Const cstrProcName As String = "IsDiscretionaryOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuDiscretionary OrElse nOrderType = IOrder.enuOrderType.enuReserveDisc)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type is Reserve
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsReserveOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' enuReservePEG is not matched here, so under these predicates it is neither a reserve
        ' order nor a limit order.
        Const cstrProcName As String = "IsReserveOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuReserve OrElse _
                    nOrderType = IOrder.enuOrderType.enuReserveDisc OrElse _
                    nOrderType = IOrder.enuOrderType.enuReserveTTO)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type is trailing stop
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsTrailingOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Matches enuTrailingStop alone; enuStopTrail, enuLimitTrail and enuMarketTrail all return
        ' False.
        Const cstrProcName As String = "IsTrailingOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuTrailingStop)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type can have time triggers
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SupportsTimeTrigger(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Only the plain enuLimit and enuMarket types qualify; their on-open, on-close, trailing
        ' and TTO variants return False.
        Const cstrProcName As String = "SupportsTimeTrigger"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuLimit OrElse nOrderType = IOrder.enuOrderType.enuMarket)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order can be adjusted by the TWS
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsAdjustable(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Gates ReplaceOrder: only these five types get a price-difference check there, and each
        ' of them has a matching Case in ReplaceOrder's Select, so the replace decision never
        ' reaches a type it has no price comparison for.
        Const cstrProcName As String = "IsAdjustable"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nOrderType

                Case IOrder.enuOrderType.enuLimit, IOrder.enuOrderType.enuLimitOpen, IOrder.enuOrderType.enuStopMarket, IOrder.enuOrderType.enuTrailingStop, IOrder.enuOrderType.enuStopLimit

                    Return True

                Case Else

                    Return False

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' true if the specified order type support virtual dependent orders
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsVirtualDependentAllowed(ByVal nOrderType As IOrder.enuOrderType) As Boolean

        ' Narrower than the virtual-level checks below: only enuLimit and enuStopMarket are
        ' allowed to depend on a virtual level, whereas HasVirtualDependent and IsVirtualDependent
        ' inspect any stop-type or limit-type order.
        Const cstrProcName As String = "IsVirtualDependentAllowed"
        Dim sNativeInfo As String = String.Empty

        Try

            Return (nOrderType = IOrder.enuOrderType.enuLimit OrElse nOrderType = IOrder.enuOrderType.enuStopMarket)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Return true if there are any dependent orders operating from a virtual level
    ''' </summary>
    ''' <param name="oCondition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition) As Boolean

        ' Scans the condition's orders and returns True on the first one whose offset unit for its
        ' own side is enuOffsetVirtualLevel: StopOffsetUnit for stop types, LimitOffsetUnit for
        ' limit types. There is no explicit Return False after the loop, so a scan without a
        ' match, or a condition of any other type, ends the function with the Boolean default
        ' False.
        Const cstrProcName As String = "HasVirtualDependent"
        Dim sNativeInfo As String = String.Empty

        Try

            ' Only conditions of type enuBoth are scanned; every other condition type skips the
            ' loop entirely.
            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then

                For Each oTPOrder As ITradePlanOrder In oCondition.Orders

                    If COrderUtils.IsStopOrder(oTPOrder.OrderType) Then

                        If oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then
                            Return True
                        End If

                    End If

                    ' A separate If rather than ElseIf, so an enuStopLimit order whose stop side
                    ' is not virtual is checked again on its limit side.
                    If COrderUtils.IsLimitOrder(oTPOrder.OrderType) Then

                        If oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then
                            Return True
                        End If

                    End If

                Next

            End If


        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Return true if there are any dependent orders operating from a virtual level for the specified leg
    ''' </summary>
    ''' <param name="oCondition"></param>
    ''' <param name="nLegID"></param>
    ''' <param name="bStopLoss"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition, ByVal nLegID As Integer, ByVal bStopLoss As Boolean) As Boolean

        ' Same scan limited to orders whose LegID equals nLegID, with bStopLoss choosing the side:
        ' True accepts only a stop-type order priced from a virtual level, False only a limit-type
        ' one. Example: if the leg's only virtual order is an enuLimit, the call returns False
        ' when bStopLoss is True, because the stop branch never matches and the limit branch is
        ' blocked by the flag.
        Const cstrProcName As String = "HasVirtualDependent"
        Dim sNativeInfo As String = String.Empty

        Try

            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then

                For Each oTPOrder As ITradePlanOrder In oCondition.Orders

                    If oTPOrder.LegID = nLegID Then

                        If COrderUtils.IsStopOrder(oTPOrder.OrderType) Then

                            If oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then

                                ' A match on the other side does not end the loop; later orders of
                                ' the same leg are still examined.
                                If bStopLoss Then Return True

                            End If

                        End If

                        If COrderUtils.IsLimitOrder(oTPOrder.OrderType) Then

                            If oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel Then

                                If Not bStopLoss Then Return True

                            End If

                        End If

                    End If

                Next

            End If

            ' Reached when no order matched or the condition is not enuBoth.
            Return False

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Checks to see if an order is dependent on a virtual level
    ''' </summary>
    ''' <param name="oTPOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsVirtualDependent(ByVal oTPOrder As ITradePlanOrder) As Boolean

        ' Stop types are tested first, so an enuStopLimit is judged by StopOffsetUnit alone and
        ' its LimitOffsetUnit is never read. Orders that are neither stop nor limit type, such as
        ' market or trailing orders, match neither branch and get the default False.
        Const cstrProcName As String = "IsVirtualDependent"
        Dim sNativeInfo As String = String.Empty

        Try

            If COrderUtils.IsStopOrder(oTPOrder.OrderType) Then

                Return (oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel)

            ElseIf COrderUtils.IsLimitOrder(oTPOrder.OrderType) Then

                Return (oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel)

            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderClass property
    ''' </summary>
    ''' <param name="nOrderClass"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderClassToString(ByVal nOrderClass As IOrder.enuOrderClass) As String

        ' Unlike most labels in this class these are fixed text, not passed through TL, and any
        ' class not listed, including an unset value, maps to "UNK".
        Const cstrProcName As String = "OrderClassToString"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nOrderClass

                Case IOrder.enuOrderClass.enuStockFuture : Return "SYM"
                Case IOrder.enuOrderClass.enuCall : Return "CALL"
                Case IOrder.enuOrderClass.enuPut : Return "PUT"
                Case IOrder.enuOrderClass.enuSpread : Return "SPREAD"
                Case IOrder.enuOrderClass.enuSpreadA : Return "SPREAD A"
                Case IOrder.enuOrderClass.enuSpreadB : Return "SPREAD B"
                Case Else : Return "UNK"

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderAction property
    ''' </summary>
    ''' <param name="nOrderAction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderActionToString(ByVal nOrderAction As IOrder.enuOrderAction) As String

        Const cstrProcName As String = "OrderActionToString"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nOrderAction

                ' Each label goes through TL, and MultiLegOrderDescription builds its leg text
                ' from these results. enuNoAction gives TL of a dash, while an action not listed
                ' gives an empty string without calling TL.
                Case IOrder.enuOrderAction.enuBuy : Return TL("Buy")
                Case IOrder.enuOrderAction.enuCover : Return TL("Cover")
                Case IOrder.enuOrderAction.enuSell : Return TL("Sell")
                Case IOrder.enuOrderAction.enuSellShort : Return TL("Short")
                Case IOrder.enuOrderAction.enuNoAction : Return TL("-")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderType property
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String

        Const cstrProcName As String = "OrderTypeToString"
        Dim sNativeInfo As String = String.Empty

        Try

            ' One label per order type, each passed through TL. enuNoOrder has its own label, so
            ' an empty result means the value matched none of these cases.
            Select Case nOrderType

                Case IOrder.enuOrderType.enuAON : Return TL("All or Nothing")
                Case IOrder.enuOrderType.enuBarOpen : Return TL("Bar on Open")
                Case IOrder.enuOrderType.enuCondOrdLimit : Return TL("Conditional Limit")
                Case IOrder.enuOrderType.enuCondOrdMarket : Return TL("Conditional Market")
                Case IOrder.enuOrderType.enuDiscretionary : Return TL("Descretionary")
                Case IOrder.enuOrderType.enuHidden : Return TL("Hidden")
                Case IOrder.enuOrderType.enuLimit : Return TL("Limit")
                Case IOrder.enuOrderType.enuLimitClose : Return TL("Limit on Close")
                Case IOrder.enuOrderType.enuLimitOpen : Return TL("Limit on Open")
                Case IOrder.enuOrderType.enuLimitTrail : Return TL("Limit Trail")
                Case IOrder.enuOrderType.enuLimitTTO : Return TL("Limit TTO")
                Case IOrder.enuOrderType.enuMarket : Return TL("Market")
                Case IOrder.enuOrderType.enuMarketClose : Return TL("Market on Close")
                Case IOrder.enuOrderType.enuMarketOpen : Return TL("Market on Open")
                Case IOrder.enuOrderType.enuMarketTrail : Return TL("Market Trail")
                Case IOrder.enuOrderType.enuMarketTTO : Return TL("Market TTO")
                Case IOrder.enuOrderType.enuNoOrder : Return TL("No Order")
                Case IOrder.enuOrderType.enuNormal : Return TL("Normal")
                Case IOrder.enuOrderType.enuNOW : Return TL("NOW")
                Case IOrder.enuOrderType.enuPartial : Return TL("Partial")
                Case IOrder.enuOrderType.enuPNP : Return TL("PNP")
                Case IOrder.enuOrderType.enuReserve : Return TL("Reserve")
                Case IOrder.enuOrderType.enuReserveDisc : Return TL("Disc. Reserve")
                Case IOrder.enuOrderType.enuReservePEG : Return TL("Reserve PEG")
                Case IOrder.enuOrderType.enuReserveTTO : Return TL("Reserve TTO")
                Case IOrder.enuOrderType.enuStopLimit : Return TL("Stop Limit")
                Case IOrder.enuOrderType.enuStopMarket : Return TL("Stop Market")
                Case IOrder.enuOrderType.enuStopTrail : Return TL("Stop Trailing")
                Case IOrder.enuOrderType.enuStopTTO : Return TL("Stop TTO")
                Case IOrder.enuOrderType.enuThru : Return TL("Thru")
                Case IOrder.enuOrderType.enuTrailingStop : Return TL("Trailing Stop")
                Case IOrder.enuOrderType.enuTTOOrder : Return TL("TTO")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderTIF property
    ''' </summary>
    ''' <param name="nOrderTIF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String

        Const cstrProcName As String = "OrderTIFToString"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nOrderTIF
                Case IOrder.enuTimeInForce.enuDay : Return TL("Day")
                Case IOrder.enuTimeInForce.enuDayNB : Return TL("Day NB")
                Case IOrder.enuTimeInForce.enuDayPlus : Return TL("Day+")
                Case IOrder.enuTimeInForce.enuGTC : Return TL("GTC")
                Case IOrder.enuTimeInForce.enuIOC : Return TL("IOC")
                Case IOrder.enuTimeInForce.enuOPG : Return TL("OPG")
                Case IOrder.enuTimeInForce.enuNone : Return TL("None")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderType property
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderAbbreviation(ByVal nOrderType As IOrder.enuOrderType) As String

        Const cstrProcName As String = "OrderAbbreviation"
        Dim sNativeInfo As String = String.Empty

        Try

            ' Short codes, each passed through TL. enuNoOrder yields TL of an empty string, and
            ' types not listed return an empty string directly.
            Select Case nOrderType

                Case IOrder.enuOrderType.enuAON : Return TL("AN")
                Case IOrder.enuOrderType.enuBarOpen : Return TL("BO")
                Case IOrder.enuOrderType.enuCondOrdLimit : Return TL("CL")
                Case IOrder.enuOrderType.enuCondOrdMarket : Return TL("CM")
                Case IOrder.enuOrderType.enuDiscretionary : Return TL("DS")
                Case IOrder.enuOrderType.enuHidden : Return TL("HD")
                Case IOrder.enuOrderType.enuLimit : Return TL("LI")
                Case IOrder.enuOrderType.enuLimitClose : Return TL("LC")
                Case IOrder.enuOrderType.enuLimitOpen : Return TL("LO")
                Case IOrder.enuOrderType.enuLimitTrail : Return TL("LR")
                Case IOrder.enuOrderType.enuLimitTTO : Return TL("LT")
                Case IOrder.enuOrderType.enuMarket : Return TL("MA")
                Case IOrder.enuOrderType.enuMarketClose : Return TL("MC")
                Case IOrder.enuOrderType.enuMarketOpen : Return TL("MO")
                Case IOrder.enuOrderType.enuMarketTrail : Return TL("MR")
                Case IOrder.enuOrderType.enuMarketTTO : Return TL("MT")
                Case IOrder.enuOrderType.enuNormal : Return TL("NM")
                Case IOrder.enuOrderType.enuNOW : Return TL("NW")
                Case IOrder.enuOrderType.enuPartial : Return TL("PT")
                Case IOrder.enuOrderType.enuPNP : Return TL("PN")
                Case IOrder.enuOrderType.enuReserve : Return TL("RV")
                Case IOrder.enuOrderType.enuReserveDisc : Return TL("RD")
                Case IOrder.enuOrderType.enuReservePEG : Return TL("RP")
                Case IOrder.enuOrderType.enuReserveTTO : Return TL("RT")
                Case IOrder.enuOrderType.enuStopLimit : Return TL("LI")
                Case IOrder.enuOrderType.enuStopMarket : Return TL("SM")
                Case IOrder.enuOrderType.enuStopTrail : Return TL("SR")
                Case IOrder.enuOrderType.enuStopTTO : Return TL("ST")
                Case IOrder.enuOrderType.enuThru : Return TL("TH")
                Case IOrder.enuOrderType.enuTrailingStop : Return TL("TS")
                Case IOrder.enuOrderType.enuTTOOrder : Return TL("TT")
                Case IOrder.enuOrderType.enuNoOrder : Return TL("")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OrderEvent property
    ''' </summary>
    ''' <param name="nOrderEvent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OrderEventToString(ByVal nOrderEvent As IOrder.enuOrderEvent) As String

        Const cstrProcName As String = "OrderEventToString"
        Dim sNativeInfo As String = String.Empty

        Try

            ' Fixed English labels, not passed through TL; events not listed return an empty
            ' string.
            Select Case nOrderEvent

                Case IOrder.enuOrderEvent.enuOrderAcknowleged : Return "Acknowledged"
                Case IOrder.enuOrderEvent.enuOrderCanceled : Return "Canceled"
                Case IOrder.enuOrderEvent.enuOrderCancelRejected : Return "Cancel Rejected"
                Case IOrder.enuOrderEvent.enuOrderEnter : Return "Enter"
                Case IOrder.enuOrderEvent.enuOrderExecuted : Return "Executed"
                Case IOrder.enuOrderEvent.enuOrderExecuting : Return "Executing"
                Case IOrder.enuOrderEvent.enuOrderLive : Return "Live"
                Case IOrder.enuOrderEvent.enuOrderNotSubmitted : Return "Not Submitted"
                Case IOrder.enuOrderEvent.enuOrderPendingCancel : Return "Pending Cancel"
                Case IOrder.enuOrderEvent.enuOrderPriceUpdate : Return "Price Update"
                Case IOrder.enuOrderEvent.enuOrderRejected : Return "Rejected"
                Case IOrder.enuOrderEvent.enuOrderRemoved : Return "Removed"
                Case IOrder.enuOrderEvent.enuOrderReplacePlaced : Return "Replace Placed"
                Case IOrder.enuOrderEvent.enuOrderReplaceRejected : Return "Replace Rejected"
                Case IOrder.enuOrderEvent.enuOrderStopped : Return "Stopped"
                Case IOrder.enuOrderEvent.enuOrderSubmitted : Return "Submitted"
                Case IOrder.enuOrderEvent.enuOrderExpired : Return "Expired"
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OffsetDirection
    ''' </summary>
    ''' <param name="nDirection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OffsetDirectionToString(ByVal nDirection As IOrder.enuOffsetDirection) As String

        Const cstrProcName As String = "OffsetDirectionToString"
        Dim sNativeInfo As String = String.Empty

        Try

            ' Directions based on the current close are labelled as Last, the Prior directions
            ' refer to the prior bar, and values not listed return an empty string.
            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuAboveClose : Return TL("Above Last")
                Case IOrder.enuOffsetDirection.enuAboveHigh : Return TL("Above High")
                Case IOrder.enuOffsetDirection.enuBelowClose : Return TL("Below Last")
                Case IOrder.enuOffsetDirection.enuBelowLow : Return TL("Below Low")
                Case IOrder.enuOffsetDirection.enuAbovePriorFill : Return TL("Above Prior Fill")
                Case IOrder.enuOffsetDirection.enuBelowPriorFill : Return TL("Below Prior Fill")
                Case IOrder.enuOffsetDirection.enuAboveClosePrior : Return TL("Above Close Prior Bar")
                Case IOrder.enuOffsetDirection.enuAboveHighPrior : Return TL("Above High Prior Bar")
                Case IOrder.enuOffsetDirection.enuBelowClosePrior : Return TL("Below Close Prior Bar")
                Case IOrder.enuOffsetDirection.enuBelowLowPrior : Return TL("Below Low Prior Bar")
                Case IOrder.enuOffsetDirection.enuBelowOpen : Return TL("Below Open")
                Case IOrder.enuOffsetDirection.enuAboveOpen : Return TL("Above Open")
                Case IOrder.enuOffsetDirection.enuBidAskSpread : Return TL("Bid-Ask Spread")
                Case IOrder.enuOffsetDirection.enuAboveFairValue : Return TL("Above Fair Value")
                Case IOrder.enuOffsetDirection.enuBelowFairValue : Return TL("Below Fair Value")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' String representation of OffsetUnit
    ''' </summary>
    ''' <param name="nUnit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OffsetUnitToString(ByVal nUnit As IOrder.enuOffsetUnit) As String

        Const cstrProcName As String = "OffsetUnitToString"
        Dim sNativeInfo As String = String.Empty

        Try

            ' enuOffsetUnitNone is shown as an actual value because GetPriceFromOffset uses an
            ' offset in that unit as the price itself rather than as a distance.
            Select Case nUnit

                Case IOrder.enuOffsetUnit.enuOffsetUnitNone : Return TL("Actual Value")
                Case IOrder.enuOffsetUnit.enuOffsetUnitATR : Return TL("ATRs")
                Case IOrder.enuOffsetUnit.enuOffsetUnitPercent : Return TL("Percent")
                Case IOrder.enuOffsetUnit.enuOffsetUnitPoints : Return TL("Points")
                Case IOrder.enuOffsetUnit.enuOffsetUnitPip : Return TL("PIPs")
                Case IOrder.enuOffsetUnit.enuOffsetVirtualLevel : Return TL("Virtual Level")
                Case IOrder.enuOffsetUnit.enuOffsetUnitUnderlierATRs : Return TL("uATRs")
                Case Else : Return ""

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    ''' <summary>
    ''' default for Quantity: 100
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DefaultQuantity() As Single
        Get

            ' Fixed quantity of 100 returned as Single; the Try only follows the error pattern of
            ' every other member.
            Const cstrProcName As String = "DefaultQuantity"
            Dim sNativeInfo As String = String.Empty

            Try

                Return 100

            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Default number of ATR periods to use for ATR calculations
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DefaultATRPeriods() As Integer
        Get

            ' Fallback ATR length: SetOrderLevel, GetOrderLevels and the GetPriceFromOffset
            ' overloads that take nATRPeriods substitute 14 whenever the value given is zero or
            ' negative.
            Const cstrProcName As String = "DefaultATRPeriods"
            Dim sNativeInfo As String = String.Empty

            Try

                Return 14

            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' default for QuantityPercent: 100%
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DefaultQuantityPercent() As Single
        Get

            ' Expressed in percent units, so the default is 100 rather than 1.
            Const cstrProcName As String = "DefaultQuantityPercent"
            Dim sNativeInfo As String = String.Empty

            Try

                Return 100

            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' default for Route: "Default"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DefaultRoute() As String
        Get

            ' The route is the literal text "Default".
            Const cstrProcName As String = "DefaultRoute"
            Dim sNativeInfo As String = String.Empty

            Try

                Return "Default"

            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' true if we Replace this live or submitted order
    ''' </summary>
    ''' <param name="oTradePlanOrder"></param>
    ''' <param name="oOrderDetails"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceOrder(ByVal oTradePlanOrder As ITradePlanOrder, _
                                   ByVal oOrderDetails As CTypePlaceOrderDetails, ByVal dTickSize As Double, _
                                   ByVal dCurrentClose As Double) As Boolean

        ' Decides whether a working order's price has moved at least one tick from what was
        ' submitted. The guards reject orders with a replace already placed, orders not submitted
        ' or already filled, orders lacking either OrderNumber or OrderToken, and types
        ' IsAdjustable rejects. The rest compare the tick-rounded absolute difference between the
        ' submitted price and the new price held in oOrderDetails, the structure GetOrderLevels
        ' fills, against dTickSize.
        Const cstrProcName As String = "ReplaceOrder"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim dNewPrice As Double = 0

            ' A replace is already placed for this order, so no second one is requested.
            If oTradePlanOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderReplacePlaced Then Return False

            ' Not binds only to OrderSubmitted, so this reads (not submitted) Or filled, and
            ' either condition on its own stops the replace.
            If Not oTradePlanOrder.OrderSubmitted Or oTradePlanOrder.OrderFilled Then Return False

            ' Both identifiers must be present and non-empty; the OrElse inside each pair keeps
            ' Length from being read on Nothing, while the outer Or evaluates both pairs.
            If (oTradePlanOrder.OrderNumber Is Nothing OrElse oTradePlanOrder.OrderNumber.Length = 0) Or _
                (oTradePlanOrder.OrderToken Is Nothing OrElse oTradePlanOrder.OrderToken.Length = 0) Then Return False

            If Not IsAdjustable(oTradePlanOrder.OrderType) Then Return False

            ' With a tick of zero every difference would pass the final test, so a non-positive
            ' tick is replaced by 0.01 for both the rounding and the threshold.
            If dTickSize <= 0 Then dTickSize = 0.01

            Select Case oTradePlanOrder.OrderType

                Case IOrder.enuOrderType.enuStopMarket

                    ' Stop market orders compare the submitted price with the new stop price.
                    ' Example: submitted 25.10, new stop 25.14 and tick 0.01 give a difference of
                    ' 0.04, at least one tick, so the function returns True.
                    dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dStopPrice), dTickSize)

                Case IOrder.enuOrderType.enuLimit

                    ' Limit and limit-on-open orders compare the submitted price with the new
                    ' limit price.
                    dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)

                Case IOrder.enuOrderType.enuLimitOpen

                    dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)

                Case IOrder.enuOrderType.enuStopLimit

                    ' A stop limit is judged on its limit price first; only when that moved less
                    ' than a tick is the stop price compared, so a move of one tick or more in
                    ' either price leads to a replace.
                    dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)

                    If CompareDoubles(dNewPrice, dTickSize, 0.00001) < 0 Then

                        dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedStopPrice - oOrderDetails.dStopPrice), dTickSize)

                    End If

                Case IOrder.enuOrderType.enuTrailingStop

                    ' Trailing stops compare SubmittedStopPrice with oOrderDetails.dTrailOffset,
                    ' which GetOrderLevels sets to the rounded distance between the bar close and
                    ' the trailing level.
                    dNewPrice = RoundPrice(Math.Abs(oTradePlanOrder.SubmittedStopPrice - oOrderDetails.dTrailOffset), dTickSize)

            End Select

            ' The test is greater than or equal, so a change of exactly one tick is enough to
            ' replace.
            Return (CompareDoubles(dNewPrice, dTickSize, 0.00001) >= 0)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Use for displaying on GUI, not necessarily calculations. Ignore num dec points and set offset based on settings.
    ''' </summary>
    ''' <param name="oTPOrder"></param>
    ''' <param name="oDP"></param>
    ''' <param name="dRecentOrderLevel"></param>
    ''' <param name="nRec"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="bRoundToTick"></param>
    ''' <param name="bStopPrice"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetOrderLevel(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal dRecentOrderLevel As Double, ByVal nRec As Integer, ByVal dLevel As Double, ByVal bRoundToTick As Boolean, ByVal bStopPrice As Boolean, ByVal oContract As IOptionContract)

        ' Writes into oTPOrder the offset that would place it at the price dLevel, computed by
        ' CalculateOffset with the order's own direction, unit and ATR length, storing it in
        ' StopOffset or LimitOffset according to the type. The order is changed in place,
        ' including ATRPeriods when that is not positive, and market and other types matched by no
        ' Case are left untouched.
        Const cstrProcName As String = "SetOrderLevel"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim bLong As Boolean

            ' Nothing is computed without an order or without any records.
            If oTPOrder Is Nothing Then Exit Sub

            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub

            ' A negative nRec selects the latest record, so callers can pass -1 to use the last
            ' bar; with 250 records it becomes 249.
            If nRec < 0 Then nRec = oDP.NumRec - 1

            With oTPOrder
                ' Buy and Cover count as long. The flag only affects fair-value directions, where
                ' CalculateOffset passes it to the option fair-value lookup.
                bLong = .OrderAction = IOrder.enuOrderAction.enuBuy OrElse .OrderAction = IOrder.enuOrderAction.enuCover


                ' Written back to the order, so the default of 14 stays on it after this call.
                If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

                ' Select Case True runs the first Case whose expression is True, so the explicit
                ' enuStopLimit test must stay ahead of IsLimitOrder and IsStopOrder, both of which
                ' also accept that type.
                Select Case True


                    Case .OrderType = IOrder.enuOrderType.enuStopLimit

                        ' A stop limit carries two prices; bStopPrice says whether dLevel is the
                        ' stop price or the limit price being set.
                        If bStopPrice Then

                            .StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, _
                                        .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, _
                                        bLong)

                        Else

                            .LimitOffset = COrderUtils.CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, _
                                            .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, _
                                            bLong)

                        End If

                    Case COrderUtils.IsLimitOrder(.OrderType)

                        .LimitOffset = COrderUtils.CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, _
                                 .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, _
                                 bLong)

                    Case COrderUtils.IsStopOrder(.OrderType)

                        .StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, _
                                    .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, _
                                    bLong)

                    ' Trailing stops keep their distance in StopOffset as well, using the stop
                    ' direction and unit.
                    Case COrderUtils.IsTrailingOrder(.OrderType)

                        .StopOffset = COrderUtils.CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, _
                                    .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, _
                                    bLong)

                End Select

            End With

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Calculate the offset/x distance between two levels
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="nRec"></param>
    ''' <param name="nDirection"></param>
    ''' <param name="nUnit"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <param name="dEntry"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="dTickSize"></param>
    ''' <param name="bRoundToTick"></param>
    ''' <param name="bLong"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateOffset(ByVal oDP As CNSDPBase, ByVal nRec As Integer, _
                                           ByVal nDirection As IOrder.enuOffsetDirection, _
                                           ByVal nUnit As IOrder.enuOffsetUnit, ByVal nATRPeriods As Integer, _
                                           ByVal dEntry As Double, ByVal dLevel As Double, _
                                           ByVal dTickSize As Double, ByVal bRoundToTick As Boolean, _
                                           ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double


        ' Picks a basis price for the direction, optionally rounds basis and level to the tick,
        ' then expresses the distance from basis to dLevel in the unit, signed so that a level on
        ' the direction's side is positive. Example with enuBelowClose, a bar close of 50 and
        ' dLevel 48: Points gives 2, Percent gives 4, and ATR with a prior-bar ATR of 1.6 gives
        ' 1.25. For the None and virtual level units the level itself is returned.
        Const cstrProcName As String = "CalculateOffset"
        Dim sNativeInfo As String = String.Empty

        Dim dExpectedDirectionalVariance As Double
        Dim dOffsetPrice As Double

        Try

            ' Prior directions read record nRec - 1, so nRec must be at least 1 for them; all
            ' other bar directions read nRec itself.
            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuBelowClosePrior, IOrder.enuOffsetDirection.enuAboveClosePrior

                    dOffsetPrice = oDP.Close(nRec - 1)

                Case IOrder.enuOffsetDirection.enuAboveHighPrior

                    dOffsetPrice = oDP.High(nRec - 1)

                Case IOrder.enuOffsetDirection.enuBelowLowPrior

                    dOffsetPrice = oDP.Low(nRec - 1)

                Case IOrder.enuOffsetDirection.enuAboveOpen, IOrder.enuOffsetDirection.enuBelowOpen

                    dOffsetPrice = oDP.Open(nRec)

                Case IOrder.enuOffsetDirection.enuAboveClose, IOrder.enuOffsetDirection.enuBelowClose

                    dOffsetPrice = oDP.Close(nRec)

                Case IOrder.enuOffsetDirection.enuAboveHigh

                    dOffsetPrice = oDP.High(nRec)

                Case IOrder.enuOffsetDirection.enuBelowLow

                    dOffsetPrice = oDP.Low(nRec)

                ' Fair-value directions take their basis from the option contract through
                ' FairOptionValue, with bLong passed on to the lookup.
                Case IOrder.enuOffsetDirection.enuAboveFairValue, IOrder.enuOffsetDirection.enuBelowFairValue

                    dOffsetPrice = FairOptionValue(oDP, bLong, oContract)

                ' Prior-fill directions measure from dEntry, the recent order level the caller
                ' supplies.
                Case IOrder.enuOffsetDirection.enuAbovePriorFill, IOrder.enuOffsetDirection.enuBelowPriorFill

                    dOffsetPrice = dEntry

            End Select

            ' enuBidAskSpread has no Case above, so its basis stays 0. Rounding basis and level
            ' before subtracting keeps a Points distance close to a whole number of ticks.
            If bRoundToTick Then

                dOffsetPrice = RoundPrice(dOffsetPrice, dTickSize)
                dLevel = RoundPrice(dLevel, dTickSize)

            End If

            'calculate the expected directional variance
            Select Case nUnit

                Case IOrder.enuOffsetUnit.enuOffsetUnitATR

                    ' The ATR is taken from the bar before nRec with nATRPeriods as its length,
                    ' the same bar GetPriceFromOffset uses when turning ATR offsets back into
                    ' prices.
                    dExpectedDirectionalVariance = CalculateATROffset(nDirection, oDP.ATREx(nRec - 1, nATRPeriods), dLevel, dOffsetPrice)

                Case IOrder.enuOffsetUnit.enuOffsetUnitPercent

                    dExpectedDirectionalVariance = CalculatePercentOffset(nDirection, dLevel, dOffsetPrice)

                Case IOrder.enuOffsetUnit.enuOffsetUnitPoints

                    dExpectedDirectionalVariance = CalculatePointsOffset(nDirection, dLevel, dOffsetPrice)

                Case IOrder.enuOffsetUnit.enuOffsetUnitPip

                    ' The PIP size comes from oDP.ProfitData.
                    dExpectedDirectionalVariance = CalculatePIPOffset(nDirection, oDP.ProfitData.Pip, dLevel, dOffsetPrice)

                Case IOrder.enuOffsetUnit.enuOffsetUnitNone, IOrder.enuOffsetUnit.enuOffsetVirtualLevel

                    ' These units store an absolute price, so the level itself is the stored
                    ' value.
                    dExpectedDirectionalVariance = dLevel

            End Select

            ' This rounding applies to the result in its own unit, so an ATR or percent figure is
            ' also snapped to a multiple of the tick size.
            If bRoundToTick Then dExpectedDirectionalVariance = RoundPrice(dExpectedDirectionalVariance, dTickSize)

            Return dExpectedDirectionalVariance

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Calculates the expected directional variance between the levels based on the given paramenters; ATR distance format
    ''' </summary>
    ''' <param name="nDirection"></param>
    ''' <param name="dATR"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="dBasis"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateATROffset(ByVal nDirection As IOrder.enuOffsetDirection, _
                                             ByVal dATR As Single, _
                                             ByVal dLevel As Double, _
                                             ByVal dBasis As Double) As Double

        ' Above directions return level minus basis over the ATR and below directions return basis
        ' minus level over the ATR, so a level on the expected side is positive. Example:
        ' enuAboveHigh with basis 20, level 21.5 and ATR 3 gives 0.5. A zero ATR makes this
        ' floating-point division give infinity or NaN rather than raise. Directions without a
        ' Case, such as enuBidAskSpread, return 0.
        Const cstrProcName As String = "CalculateATROffset"
        Dim sNativeInfo As String = String.Empty


        Try

            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuAboveClose, _
                     IOrder.enuOffsetDirection.enuAboveClosePrior, _
                     IOrder.enuOffsetDirection.enuAboveHighPrior, _
                     IOrder.enuOffsetDirection.enuAboveHigh

                    Return (dLevel - dBasis) / dATR

                Case IOrder.enuOffsetDirection.enuBelowClose, _
                     IOrder.enuOffsetDirection.enuBelowClosePrior, _
                     IOrder.enuOffsetDirection.enuBelowLowPrior, _
                     IOrder.enuOffsetDirection.enuBelowLow

                    Return (dBasis - dLevel) / dATR

                Case IOrder.enuOffsetDirection.enuAbovePriorFill

                    Return (dLevel - dBasis) / dATR

                Case IOrder.enuOffsetDirection.enuBelowPriorFill

                    Return (dBasis - dLevel) / dATR

                Case IOrder.enuOffsetDirection.enuBelowOpen

                    Return (dBasis - dLevel) / dATR

                Case IOrder.enuOffsetDirection.enuAboveOpen

                    Return (dLevel - dBasis) / dATR

                Case IOrder.enuOffsetDirection.enuBelowFairValue

                    Return (dBasis - dLevel) / dATR

                Case IOrder.enuOffsetDirection.enuAboveFairValue

                    Return (dLevel - dBasis) / dATR

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Calculates the expected directional variance between the levels based on the given paramenters; Percent distance format
    ''' </summary>
    ''' <param name="nDirection"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="dBasis"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculatePercentOffset(ByVal nDirection As IOrder.enuOffsetDirection, _
                                             ByVal dLevel As Double, _
                                             ByVal dBasis As Double) As Double

        ' Same sign convention as CalculateATROffset, scaled by the basis and times 100. Example:
        ' enuAboveClose with basis 80 and level 82 gives 2.5, and enuBelowClose with basis 80 and
        ' level 76 gives 5. A zero basis makes the floating-point division give infinity or NaN.
        ' enuBidAskSpread has no Case and returns 0.
        Const cstrProcName As String = "CalculatePercentOffset"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuAboveClose, _
                     IOrder.enuOffsetDirection.enuAboveClosePrior, _
                     IOrder.enuOffsetDirection.enuAboveHighPrior, _
                     IOrder.enuOffsetDirection.enuAboveHigh

                    Return (dLevel - dBasis) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuBelowClose, _
                     IOrder.enuOffsetDirection.enuBelowClosePrior, _
                     IOrder.enuOffsetDirection.enuBelowLowPrior, _
                     IOrder.enuOffsetDirection.enuBelowLow

                    Return (dBasis - dLevel) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuAbovePriorFill

                    Return (dLevel - dBasis) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuBelowPriorFill

                    Return (dBasis - dLevel) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuBelowOpen

                    Return (dBasis - dLevel) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuAboveOpen

                    Return (dLevel - dBasis) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuAboveFairValue

                    Return (dLevel - dBasis) / dBasis * 100

                Case IOrder.enuOffsetDirection.enuBelowFairValue

                    Return (dBasis - dLevel) / dBasis * 100
            End Select


        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Calculates the expected directional variance between the levels based on the given paramenters; Point/Dollar distance format
    ''' </summary>
    ''' <param name="nDirection"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="dBasis"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculatePointsOffset(ByVal nDirection As IOrder.enuOffsetDirection, _
                                             ByVal dLevel As Double, _
                                             ByVal dBasis As Double) As Double

        ' Plain signed price distance. Example: enuBelowLowPrior with basis 12.40 and level 12.10
        ' gives 0.30, up to floating-point error; the same pair under enuAboveHighPrior would give
        ' -0.30.
        Const cstrProcName As String = "CalculatePointsOffset"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuAboveClose, _
                     IOrder.enuOffsetDirection.enuAboveClosePrior, _
                     IOrder.enuOffsetDirection.enuAboveHighPrior, _
                     IOrder.enuOffsetDirection.enuAboveHigh

                    Return dLevel - dBasis

                Case IOrder.enuOffsetDirection.enuBelowClose, _
                     IOrder.enuOffsetDirection.enuBelowClosePrior, _
                     IOrder.enuOffsetDirection.enuBelowLowPrior, _
                     IOrder.enuOffsetDirection.enuBelowLow

                    Return dBasis - dLevel

                Case IOrder.enuOffsetDirection.enuAbovePriorFill

                    Return dLevel - dBasis

                Case IOrder.enuOffsetDirection.enuBelowPriorFill

                    Return dBasis - dLevel

                Case IOrder.enuOffsetDirection.enuBelowOpen

                    Return dBasis - dLevel

                Case IOrder.enuOffsetDirection.enuAboveOpen

                    Return dLevel - dBasis

                Case IOrder.enuOffsetDirection.enuAboveFairValue

                    Return dLevel - dBasis

                Case IOrder.enuOffsetDirection.enuBelowFairValue

                    Return dBasis - dLevel

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Calculates the expected directional variance between the levels based on the given paramenters; PIP distance format
    ''' </summary>
    ''' <param name="nDirection"></param>
    ''' <param name="dPIP"></param>
    ''' <param name="dLevel"></param>
    ''' <param name="dBasis"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculatePIPOffset(ByVal nDirection As IOrder.enuOffsetDirection, _
                                                ByVal dPIP As Double, _
                                                ByVal dLevel As Double, _
                                                ByVal dBasis As Double) As Double

        ' Signed distance divided by the PIP size. Example: enuAboveClose with basis 1.2500, level
        ' 1.2530 and a PIP of 0.0001 gives 30.
        Const cstrProcName As String = "CalculatePIPOffset"
        Dim sNativeInfo As String = String.Empty


        Try

            Select Case nDirection

                Case IOrder.enuOffsetDirection.enuAboveClose, _
                     IOrder.enuOffsetDirection.enuAboveClosePrior, _
                     IOrder.enuOffsetDirection.enuAboveHighPrior, _
                     IOrder.enuOffsetDirection.enuAboveHigh

                    Return (dLevel - dBasis) / dPIP

                Case IOrder.enuOffsetDirection.enuBelowClose, _
                     IOrder.enuOffsetDirection.enuBelowClosePrior, _
                     IOrder.enuOffsetDirection.enuBelowLowPrior, _
                     IOrder.enuOffsetDirection.enuBelowLow

                    Return (dBasis - dLevel) / dPIP

                Case IOrder.enuOffsetDirection.enuAbovePriorFill

                    Return (dLevel - dBasis) / dPIP

                Case IOrder.enuOffsetDirection.enuBelowPriorFill

                    Return (dBasis - dLevel) / dPIP

                Case IOrder.enuOffsetDirection.enuBelowOpen

                    Return (dBasis - dLevel) / dPIP

                Case IOrder.enuOffsetDirection.enuAboveOpen

                    Return (dLevel - dBasis) / dPIP

                Case IOrder.enuOffsetDirection.enuBelowFairValue

                    Return (dBasis - dLevel) / dPIP

                Case IOrder.enuOffsetDirection.enuAboveFairValue

                    Return (dLevel - dBasis) / dPIP

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Fills open, high, low and close for an option, first from a tick data object found under
    ''' sSymbol, then under a symbol built from the contract's call flag, underlier, expiry and
    ''' strike, and finally from oOptionData's own fields. The close is the ask for buys and covers
    ''' and the bid otherwise, and any of open, high or low still zero takes the close.
    ''' </summary>
    Public Shared Sub GetOptionPrice(ByVal bBuyOrCover As Boolean, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                     ByVal nSymbolType As enuSymbolType, ByVal oOptionData As IOptionContract, ByRef dOpenPrice As Double, _
                                     ByRef dHighPrice As Double, ByRef dLowPrice As Double, ByRef dClosePrice As Double, ByVal oTelvoDexager As ITelvoDexager)

        Const cstrProcName As String = "GetOptionPrice"
        Dim sNativeInfo As String = String.Empty

        Dim oTickData As EldeLin.IOTRTData = Nothing
        Dim sNirvOptSym As String

        Try

            ' Outputs are cleared first so a failed lookup cannot leave a caller's earlier values
            ' in place.
            dOpenPrice = 0
            dHighPrice = 0
            dLowPrice = 0
            dClosePrice = 0

            'Gets the prices from the real time data item 
            If oTelvoDexager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
                oTickData = oTelvoDexager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
            Else
                ' When sSymbol is unknown to oTelvoDexager, a second lookup uses the symbol
                ' BuildOptionSymbolDalriza produces from the contract details, with the same
                ' country, exchange and symbol type.
                sNirvOptSym = OSUtility.modOptionsUtils.BuildOptionSymbolDalriza(oOptionData.Contract.Call, oOptionData.Contract.UnderlyingSymbol, oOptionData.Contract.ExpirationDate, oOptionData.Contract.StrikePrice)

                If oTelvoDexager.ContainsDataObject(sNirvOptSym, sCountry, sExchange, nSymbolType) Then
                    oTickData = oTelvoDexager.GetDataObject(sNirvOptSym, sCountry, sExchange, nSymbolType)
                End If
            End If

            If oTickData IsNot Nothing Then

                dOpenPrice = oTickData.GetRTFieldDouble(EldeLin.enuField.enuFieldOpen)
                dHighPrice = oTickData.GetRTFieldDouble(EldeLin.enuField.enuFieldHigh)
                dLowPrice = oTickData.GetRTFieldDouble(EldeLin.enuField.enuFieldLow)

                ' Buy or cover takes the ask; every other case takes the bid.
                If bBuyOrCover Then dClosePrice = oTickData.GetRTFieldDouble(EldeLin.enuField.enuFieldAsk) _
                Else dClosePrice = oTickData.GetRTFieldDouble(EldeLin.enuField.enuFieldBid)
            End If

            'If no price, get the option last price
            If dClosePrice = 0 Then
                ' A zero close, whether from a missing tick object or a zero quote, also discards
                ' the tick-data open, high and low, and all four then come from oOptionData.
                dOpenPrice = oOptionData.Open
                dHighPrice = oOptionData.High
                dLowPrice = oOptionData.Low
                If bBuyOrCover Then dClosePrice = oOptionData.Ask Else dClosePrice = oOptionData.Bid

                ' Example: an ask of 2.15 with no open, high or low on the contract gives 2.15 for
                ' all four outputs, a flat bar at the quote.
                If dOpenPrice = 0 Then dOpenPrice = dClosePrice
                If dHighPrice = 0 Then dHighPrice = dClosePrice
                If dLowPrice = 0 Then dLowPrice = dClosePrice
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' This method sets the CTypePlaceOrderDetails object that is passed in
    ''' </summary>
    ''' <param name="oTPOrder"></param>
    ''' <param name="oDP"></param>
    ''' <param name="nCalcRec"></param>
    ''' <param name="dRecentOrderLevel"></param>
    ''' <param name="dCurrentClose"></param>
    ''' <param name="oOrderDetails"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetOrderLevels(ByVal oTPOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, _
                              ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByRef oOrderDetails As CTypePlaceOrderDetails)

        ' Computes the prices to send for oTPOrder at record nCalcRec and writes them into
        ' oOrderDetails, creating it when Nothing since the parameter is ByRef. Limit types set
        ' dLimitPrice and stop types dStopPrice, so a stop limit sets both; trailing stops set
        ' dTrailOffset, and a market order with a positive StopOffset uses that value as its stop
        ' price. ReplaceOrder later compares these fields with what was submitted.
        Const cstrProcName As String = "GetOrderLevels"
        Dim sNativeInfo As String = String.Empty

        Dim dTrailingLimitOffset As Double


        Try

            ' Early exits leave oOrderDetails as it was, possibly still Nothing.
            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub

            ' Records 0 and 1 are skipped; the pricing below reads record nCalcRec - 1 for
            ' prior-bar bases and ATR.
            If nCalcRec <= 1 Then Exit Sub

            ' A submitted order whose limit is priced from fair value keeps its price once
            ' SubmittedPrice is nonzero, so it is not repriced as the fair value moves; while
            ' SubmittedPrice is still 0 it is priced again.
            If oTPOrder.OrderSubmitted Then
                If oTPOrder.LimitOffsetDirection = IOrder.enuOffsetDirection.enuAboveFairValue OrElse oTPOrder.LimitOffsetDirection = IOrder.enuOffsetDirection.enuBelowFairValue Then
                    If Not oTPOrder.SubmittedPrice = 0 Then Exit Sub
                End If
            End If

            If oOrderDetails Is Nothing Then oOrderDetails = New CTypePlaceOrderDetails

            Dim oPlanOrder As ITradePlanOrder = Nothing
            Dim bLong As Boolean

            ' oPlanOrder refers to the same object as oTPOrder, so the ATRPeriods default written
            ' inside the With block changes the caller's order.
            oPlanOrder = oTPOrder
            bLong = oTPOrder.OrderAction = IOrder.enuOrderAction.enuBuy OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.enuCover

            With oPlanOrder


                If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

                ' Each call asks the order for its option at nCalcRec and passes it to the
                ' option-aware GetPriceFromOffset, which uses the underlier's bars when that
                ' option is Nothing; results are rounded to the tick.
                If IsLimitOrder(.OrderType) Then oOrderDetails.dLimitPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .LimitOffset, .LimitOffsetDirection, .LimitOffsetUnit, dRecentOrderLevel, bLong, True)
                If IsStopOrder(.OrderType) Then oOrderDetails.dStopPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, bLong, True)
                ' Here StopOffset is used as the stop price itself, rounded to the tick. And
                ' evaluates both sides, so IsMarketOrder runs even when StopOffset is 0.
                If IsMarketOrder(.OrderType) And .StopOffset > 0 Then oOrderDetails.dStopPrice = RoundPrice(.StopOffset, oDP.TickSize)
                If IsTrailingOrder(.OrderType) Then
                    dTrailingLimitOffset = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, bLong, True)
                    ' The trailing level becomes a distance from the bar close. Example: a close
                    ' of 40.00 and a computed level of 38.75 give a trail offset of 1.25.
                    oOrderDetails.dTrailOffset = RoundPrice(Math.Abs(oDP.Close(nCalcRec) - dTrailingLimitOffset), oDP.TickSize)
                End If

            End With

            ' Set only on the full path; an early exit leaves dLastPrice unchanged.
            oOrderDetails.dLastPrice = dCurrentClose

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' This method calculates and returns an offset based on the orders parameters and the given record
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="nCalcRec"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <param name="dOffset"></param>
    ''' <param name="nDirection"></param>
    ''' <param name="nUnit"></param>
    ''' <param name="dEntry"></param>
    ''' <param name="bRound"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bRound As Boolean) As Double

        ' Turns a stored offset into a price at record nCalcRec in two steps: the offset becomes a
        ' currency amount in its unit, then it is added to or subtracted from the basis the
        ' direction names. Example: 2 percent with a prior close of 50 gives 1.00, and
        ' enuBelowClose with a close of 52 gives 51.00. For the None and virtual level units the
        ' offset already is the price and the direction is ignored.
        Const cstrProcName As String = "GetPriceFromOffset"
        Dim sNativeInfo As String = String.Empty
        Dim dPriceFromOffset As Double
        ' Held as Single, so the currency offset is narrowed to single precision before it is
        ' combined with the Double basis.
        Dim fOffsetPrice As Single


        Try

            If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

            'calculate an offset in currency terms
            Select Case nUnit

                Case IOrder.enuOffsetUnit.enuOffsetUnitATR

                    ' The ATR comes from the bar before nCalcRec, as in CalculateOffset.
                    fOffsetPrice = dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods)

                Case IOrder.enuOffsetUnit.enuOffsetUnitPercent

                    ' Percent is always taken of the prior close whatever the direction, so 2
                    ' percent under enuAboveHigh is still 2 percent of Close(nCalcRec - 1).
                    fOffsetPrice = dOffset / 100.0# * oDP.Close(nCalcRec - 1)

                Case IOrder.enuOffsetUnit.enuOffsetUnitPoints

                    fOffsetPrice = dOffset

                Case IOrder.enuOffsetUnit.enuOffsetUnitPip

                    fOffsetPrice = dOffset * oDP.ProfitData.Pip

                Case IOrder.enuOffsetUnit.enuOffsetUnitNone, IOrder.enuOffsetUnit.enuOffsetVirtualLevel

                    dPriceFromOffset = dOffset

            End Select

            'calculate price
            If Not nUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel And Not nUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone Then

                Select Case nDirection

                    Case IOrder.enuOffsetDirection.enuAboveClose
                        dPriceFromOffset = oDP.Close(nCalcRec) + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveHigh
                        dPriceFromOffset = oDP.High(nCalcRec) + fOffsetPrice


                    Case IOrder.enuOffsetDirection.enuBelowClose
                        dPriceFromOffset = oDP.Close(nCalcRec) - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowLow
                        dPriceFromOffset = oDP.Low(nCalcRec) - fOffsetPrice

                    ' Prior-fill and fair-value directions both add to or subtract from dEntry in
                    ' this overload; only the option-aware overload looks up a fair value.
                    Case IOrder.enuOffsetDirection.enuAbovePriorFill
                        dPriceFromOffset = dEntry + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowPriorFill
                        dPriceFromOffset = dEntry - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveClosePrior
                        dPriceFromOffset = oDP.Close(nCalcRec - 1) + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveHighPrior
                        dPriceFromOffset = oDP.High(nCalcRec - 1) + fOffsetPrice


                    Case IOrder.enuOffsetDirection.enuBelowClosePrior
                        dPriceFromOffset = oDP.Close(nCalcRec - 1) - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowLowPrior
                        dPriceFromOffset = oDP.Low(nCalcRec - 1) - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowOpen
                        dPriceFromOffset = oDP.Open(nCalcRec) - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveOpen
                        dPriceFromOffset = oDP.Open(nCalcRec) + fOffsetPrice

                    ' enuBidAskSpread returns the current close without applying the offset.
                    Case IOrder.enuOffsetDirection.enuBidAskSpread
                        dPriceFromOffset = oDP.Close(nCalcRec)

                    Case IOrder.enuOffsetDirection.enuAboveFairValue
                        dPriceFromOffset = dEntry + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowFairValue
                        dPriceFromOffset = dEntry - fOffsetPrice

                End Select

            End If

            ' Rounding uses oDP.TickSize.
            If bRound Then
                Return RoundPrice(dPriceFromOffset, oDP.TickSize)

            Else
                Return dPriceFromOffset

            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Multi-leg form: bar values arrive as arguments (fClose, fOpen, fClosePrior) instead of being
    ''' read from a record. For enuOffsetUnitUnderlierATRs the underlier is moved from fPrice by
    ''' dOffset times fATR, CTradeStats.PositionValue values colPositions at that underlier price on
    ''' dDate, and the result is divided by 100. Example: fPrice 400, dOffset -1.5 and fATR 6 value
    ''' the position at an underlier price of 391.
    ''' </summary>
    Public Shared Function GetPriceFromOffsetMultileg(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal fPrice As Single, ByVal dDate As Date, ByVal fClose As Single, ByVal fOpen As Single, ByVal fClosePrior As Single, ByVal dOffset As Double, ByVal fATR As Single, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bRound As Boolean) As Double

        Const cstrProcName As String = "GetPriceFromOffset"
        Dim sNativeInfo As String = String.Empty
        Dim dPriceFromOffset As Double
        Dim fOffsetPrice As Single

        Try


            'calculate an offset in currency terms
            Select Case nUnit

                ' Percent is taken of fClosePrior. enuOffsetUnitATR has no Case here, so its
                ' currency offset stays 0 and the direction step returns the bare basis.
                Case IOrder.enuOffsetUnit.enuOffsetUnitPercent

                    fOffsetPrice = dOffset / 100.0# * fClosePrior

                Case IOrder.enuOffsetUnit.enuOffsetUnitPoints

                    fOffsetPrice = dOffset

                Case IOrder.enuOffsetUnit.enuOffsetUnitPip

                    fOffsetPrice = dOffset * oDP.ProfitData.Pip

                Case IOrder.enuOffsetUnit.enuOffsetUnitNone

                    dPriceFromOffset = dOffset

                Case IOrder.enuOffsetUnit.enuOffsetUnitUnderlierATRs

                    dPriceFromOffset = OSUtility.CTradeStats.PositionValue(colPositions, oDP, dDate, dDate, fPrice + (dOffset * fATR)) / 100.0#

            End Select

            'calculate price
            Select Case nUnit

                ' These two units already produced a final price above and skip the direction
                ' step.
                Case IOrder.enuOffsetUnit.enuOffsetUnitNone, IOrder.enuOffsetUnit.enuOffsetUnitUnderlierATRs

                    'nothing

                Case Else

                    ' Only close, prior close, open, bid-ask and fair-value directions have a
                    ' Case; high, low and prior-fill directions and their prior-bar forms leave
                    ' the price at 0.
                    Select Case nDirection

                        Case IOrder.enuOffsetDirection.enuAboveClose
                            dPriceFromOffset = fClose + fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuBelowClose
                            dPriceFromOffset = fClose - fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuAboveClosePrior
                            dPriceFromOffset = fClosePrior + fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuBelowClosePrior
                            dPriceFromOffset = fClosePrior - fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuBelowOpen
                            dPriceFromOffset = fOpen - fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuAboveOpen
                            dPriceFromOffset = fOpen + fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuBidAskSpread
                            dPriceFromOffset = fClose

                        Case IOrder.enuOffsetDirection.enuAboveFairValue
                            dPriceFromOffset = dEntry + fOffsetPrice

                        Case IOrder.enuOffsetDirection.enuBelowFairValue
                            dPriceFromOffset = dEntry - fOffsetPrice

                    End Select

            End Select

            If bRound Then
                Return RoundPrice(dPriceFromOffset, oDP.TickSize)
            Else
                Return dPriceFromOffset
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method calculates and returns an offset based on the orders parameters and the given record
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oOption"></param>
    ''' <param name="nCalcRec"></param>
    ''' <param name="nATRPeriods"></param>
    ''' <param name="dOffset"></param>
    ''' <param name="nDirection"></param>
    ''' <param name="nUnit"></param>
    ''' <param name="dEntry"></param>
    ''' <param name="bRound"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal oOption As IOption, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bLong As Boolean, ByVal bRound As Boolean) As Double

        ' Option-aware form used by GetOrderLevels. With oOption given, bar values come from that
        ' option's contract instead of the underlier: live open, high, low, last, bid and ask when
        ' a real-chain contract is dated on the record's day, otherwise its historical values at
        ' nCalcRec and the record before. Offsets then pass through the same unit and direction
        ' steps as the plain overload, except that enuBidAskSpread prices inside the bid-ask
        ' spread and fair-value directions measure from GetFairValue instead of dEntry.
        Const cstrProcName As String = "GetPriceFromOffset"
        Dim sNativeInfo As String = String.Empty

        Dim dPriceFromOffset As Double
        Dim fOffsetPrice As Single
        Dim fOpen As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim fClosePrior As Single
        Dim fLowPrior As Single
        Dim fHighPrior As Single
        Dim fBid As Double
        Dim fAsk As Double
        Dim dFairValue As Double

        Try

            If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

            If oOption IsNot Nothing Then

                ' The current chain is tried first, then historical contracts; with neither, Exit
                ' Function returns 0.
                Dim oOptionContract As EldeLin.IOptionContract = oDP.OptionData.GetOptionContract(oOption.Symbol)

                If oOptionContract Is Nothing Then oOptionContract = oDP.OptionData.GetHistOptionContract(oOption.Symbol)
                If oOptionContract Is Nothing Then Exit Function


                ' Live quotes are used only when the contract belongs to a real chain and its date
                ' equals the record's date; GoTo SkipHistValue then jumps past the historical
                ' reads.
                If oOptionContract.Contract.IsFromRealChain Then
                    If oOptionContract.Date.Date = oDP.Date(nCalcRec) Then
                        fOpen = oOptionContract.Open
                        fHigh = oOptionContract.High
                        fLow = oOptionContract.Low
                        fClose = oOptionContract.Last
                        fLowPrior = oOptionContract.HistLow(oDP, nCalcRec - 1)
                        fHighPrior = oOptionContract.HistHigh(oDP, nCalcRec - 1)
                        ' The prior close is the contract's PrevClose, while the prior high and
                        ' low still come from its history at nCalcRec - 1.
                        fClosePrior = oOptionContract.PrevClose
                        fAsk = oOptionContract.Ask
                        fBid = oOptionContract.Bid

                        GoTo SkipHistValue
                    End If
                End If

                fOpen = oOptionContract.HistOpen(oDP, nCalcRec)
                fHigh = oOptionContract.HistHigh(oDP, nCalcRec)
                fLow = oOptionContract.HistLow(oDP, nCalcRec)
                fClose = oOptionContract.HistClose(oDP, nCalcRec)
                fLowPrior = oOptionContract.HistLow(oDP, nCalcRec - 1)
                fHighPrior = oOptionContract.HistHigh(oDP, nCalcRec - 1)
                fClosePrior = oOptionContract.HistClose(oDP, nCalcRec - 1)
                ' Without live quotes bid and ask both equal the close, so a percent-of-spread
                ' offset becomes 0 and a bid-ask direction prices at the close.
                fAsk = fClose
                fBid = fClose

SkipHistValue:
                If nDirection = IOrder.enuOffsetDirection.enuAboveFairValue OrElse nDirection = IOrder.enuOffsetDirection.enuBelowFairValue Then

                    ' A fair value of zero or below is replaced by the close. This lookup runs
                    ' only when oOption is present; without it dFairValue stays 0.
                    dFairValue = oDP.OptionData.GetFairValue(oOptionContract, bLong)

                    If dFairValue <= 0 Then dFairValue = fClose

                End If

            Else
                ' Without an option, the underlier's bars at nCalcRec and nCalcRec - 1 supply
                ' every value.
                fOpen = oDP.Open(nCalcRec)
                fHigh = oDP.High(nCalcRec)
                fLow = oDP.Low(nCalcRec)
                fClose = oDP.Close(nCalcRec)
                fLowPrior = oDP.Low(nCalcRec - 1)
                fHighPrior = oDP.High(nCalcRec - 1)
                fClosePrior = oDP.Close(nCalcRec - 1)
                fAsk = fClose
                fBid = fClose

            End If

            'calculate an offset in currency terms
            If nDirection = IOrder.enuOffsetDirection.enuBidAskSpread Then

                ' For bid-ask directions a percent offset is a share of the spread width; the ATR
                ' and PIP units have no Case here, so they leave the offset at 0.
                Select Case nUnit

                    Case IOrder.enuOffsetUnit.enuOffsetUnitPercent

                        ' Example: bid 1.00, ask 1.20 and a 50 percent offset give 0.10.
                        fOffsetPrice = dOffset / 100.0# * Math.Abs(fBid - fAsk)

                    Case IOrder.enuOffsetUnit.enuOffsetUnitPoints

                        fOffsetPrice = dOffset

                    Case IOrder.enuOffsetUnit.enuOffsetUnitNone, IOrder.enuOffsetUnit.enuOffsetVirtualLevel

                        dPriceFromOffset = dOffset

                End Select

            Else

                Select Case nUnit

                    Case IOrder.enuOffsetUnit.enuOffsetUnitATR

                        ' Outside the bid-ask case, ATR and percent both come from the prior bar,
                        ' the percent from the option's or underlier's prior close chosen above.
                        fOffsetPrice = dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods)

                    Case IOrder.enuOffsetUnit.enuOffsetUnitPercent

                        fOffsetPrice = dOffset / 100.0# * fClosePrior

                    Case IOrder.enuOffsetUnit.enuOffsetUnitPoints

                        fOffsetPrice = dOffset

                    Case IOrder.enuOffsetUnit.enuOffsetUnitPip

                        fOffsetPrice = dOffset * oDP.ProfitData.Pip

                    Case IOrder.enuOffsetUnit.enuOffsetUnitNone, IOrder.enuOffsetUnit.enuOffsetVirtualLevel

                        dPriceFromOffset = dOffset

                End Select

            End If

            'calculate price
            If Not nUnit = IOrder.enuOffsetUnit.enuOffsetVirtualLevel And Not nUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone Then

                Select Case nDirection

                    Case IOrder.enuOffsetDirection.enuAboveClose
                        dPriceFromOffset = fClose + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveHigh
                        dPriceFromOffset = fHigh + fOffsetPrice


                    Case IOrder.enuOffsetDirection.enuBelowClose
                        dPriceFromOffset = fClose - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowLow
                        dPriceFromOffset = fLow - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAbovePriorFill
                        dPriceFromOffset = dEntry + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowPriorFill
                        dPriceFromOffset = dEntry - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveClosePrior
                        dPriceFromOffset = fClosePrior + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveHighPrior
                        dPriceFromOffset = fHighPrior + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowClosePrior
                        dPriceFromOffset = fClosePrior - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowLowPrior
                        dPriceFromOffset = fLowPrior - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowOpen
                        dPriceFromOffset = fOpen - fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveOpen
                        dPriceFromOffset = fOpen + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBidAskSpread
                        ' Long orders start at the ask and move down by the offset, short orders
                        ' start at the bid and move up, so both step into the spread. With bid
                        ' 1.00, ask 1.20 and an offset of 0.10 both sides price at 1.10. IIf
                        ' returns Object, hence the CDbl conversions.
                        dPriceFromOffset = CDbl(IIf(bLong, fAsk, fBid)) + CDbl(IIf(bLong, -1, 1)) * fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuAboveFairValue
                        dPriceFromOffset = dFairValue + fOffsetPrice

                    Case IOrder.enuOffsetDirection.enuBelowFairValue
                        dPriceFromOffset = dFairValue - fOffsetPrice

                End Select

            End If

            If bRound Then
                Return RoundPrice(dPriceFromOffset, oDP.TickSize)
            Else
                Return dPriceFromOffset
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    ''' <summary>
    ''' round a price to absolute value based on tick size
    ''' </summary>
    ''' <param name="dLevel"></param>
    ''' <param name="dTickSize"></param>
    ''' <remarks></remarks>
    Public Shared Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double

        ' Wrapper so every price in this class is rounded by EldeLin.modBrokerSDK.RoundPrice.
        Const cstrProcName As String = "RoundPrice"
        Dim sNativeInfo As String = String.Empty

        Try

            Return EldeLin.modBrokerSDK.RoundPrice(dLevel, dTickSize)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method returns -1 if the date given was not found in the specifified data provider
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="dDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindRecordByDate(ByVal oDP As CNSDPBase, ByVal dDate As Date) As Integer

        ' Returns -1 when there are no records, otherwise the record oDP finds for dDate. A failed
        ' lookup for a date after the start of 1970 that is on or before the first record's date
        ' is mapped to record 0, so early dates resolve to the first bar; any other failed lookup
        ' returns oDP's negative result unchanged.
        Const cstrProcName As String = "FindRecordByDate"
        Dim sNativeInfo As String = String.Empty

        Dim nRec As Integer

        Try

            If oDP.NumRec <= 0 Then Return -1

            nRec = oDP.FindRecordByDate(dDate)
            ' And evaluates all three tests, so oDP.Date(0) is read even when the lookup
            ' succeeded; the NumRec check above keeps that read in range.
            If nRec < 0 And dDate > #1/1/1970# And oDP.Date(0) >= dDate Then nRec = 0     'for date values before record 0
            Return nRec

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method returns the fair value of an option from the specified provider
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="bLong"></param>
    ''' <param name="oContract"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FairOptionValue(ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal oContract As EldeLin.IOptionContract) As Double

        ' Passes straight through to oDP.OptionData.GetFairValue, and CalculateOffset calls it for
        ' fair-value directions. Any result, including 0, is returned unchanged, whereas the
        ' option-aware GetPriceFromOffset substitutes the close for a fair value of zero or below.
        Const cstrProcName As String = "FairOptionValue"
        Dim sNativeInfo As String = String.Empty

        Try

            Return oDP.OptionData.GetFairValue(oContract, bLong)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns a string describing an order (including all legs). Example: "Buy 5 SPY | Short 3 SPY Jun 100 P | Buy 4 SPY Jun 102 C" 
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function MultiLegOrderDescription(ByVal oOrder As EldeLin.IOrder) As String

        ' Single-leg orders return only their symbol. Multi-leg orders list each leg as action,
        ' quantity and symbol separated by " | ", with nItems used only to put the separator
        ' before every leg after the first. An order flagged multi-leg with no legs returns an
        ' empty string.
        Const cstrProcName As String = "MultiLegOrderDescription"
        Dim sNativeInfo As String = String.Empty

        Dim oMultiLeg As EldeLin.IMultiLeg
        Dim strZEROLenStr As String = ""
        Dim nItems As Integer

        Try

            If oOrder.MultiLeg = False Then Return oOrder.Symbol
            For Each oMultiLeg In oOrder.MultiLegs
                If nItems > 0 Then strZEROLenStr = strZEROLenStr & " | "
                strZEROLenStr = strZEROLenStr & COrderUtils.OrderActionToString(oMultiLeg.OrderAction) & " " _
                                  & oMultiLeg.Quantity.ToString & " " _
                                  & oMultiLeg.Symbol
                nItems += 1
            Next

            Return strZEROLenStr

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Shared Function GetBaseOrderSupport() As EldeLin.IOrderSupport

        Const cstrProcName As String = "GetBaseOrderSupport"
        Dim sNativeInfo As String = String.Empty

        Dim oSupport As EldeLin.IOrderSupport

        Try

            Return oSupport

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method returns an order's fill price given the orders parameters and the specified records values
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="nRec"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="nOrderAction"></param>
    ''' <param name="bProfitStop"></param>
    ''' <param name="dStopPrice"></param>
    ''' <param name="dLimitPrice"></param>
    ''' <param name="fCloseableQuantity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nOrderType As IOrder.enuOrderType, _
                    ByVal nOrderAction As IOrder.enuOrderAction, _
                    ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, _
                    ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, _
                    ByVal bStrategy As Boolean) As Double

        ' Bar-based overload: reads open, high, low and close of record nRec and passes them to
        ' the price-level overload. A record past the last one exits with the default 0.
        Const cstrProcName As String = "GetFillPrice"
        Dim sNativeInfo As String = String.Empty

        Try


            If nRec > oDP.NumRec - 1 Then Exit Function

            Return GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, _
            oDP.Open(nRec), oDP.High(nRec), oDP.Low(nRec), oDP.Close(nRec), bStrategy)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method returns an order's fill price given the orders parameters and the specified records values
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="oOption"> </param>
    ''' <param name="nRec"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="nOrderAction"></param>
    ''' <param name="bProfitStop"></param>
    ''' <param name="dStopPrice"></param>
    ''' <param name="dLimitPrice"></param>
    ''' <param name="fCloseableQuantity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, ByVal oOption As IOption, ByVal nRec As Integer, ByVal nOrderType As IOrder.enuOrderType, _
                    ByVal nOrderAction As IOrder.enuOrderAction, _
                    ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, _
                    ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, _
                    ByVal bStrategy As Boolean) As Double

        ' Option form: each of the underlier's four bar prices at nRec becomes an option price
        ' through OptionData.OptionPrice with the record's date and the option's call flag, strike
        ' and expiry, and those four values are then simulated as the bar. A record past the last
        ' one returns 0.
        Const cstrProcName As String = "GetFillPrice"
        Dim sNativeInfo As String = String.Empty


        Dim dOpen As Double
        Dim dHigh As Double
        Dim dLow As Double
        Dim dClose As Double

        Try

            If nRec > oDP.NumRec - 1 Then Exit Function

            dOpen = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Open(nRec))
            dHigh = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.High(nRec))
            dLow = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Low(nRec))
            dClose = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Close(nRec))

            Return GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, _
            dOpen, dHigh, dLow, dClose, bStrategy)


        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' This method returns the fill price of the specified price levels
    ''' </summary>
    ''' <param name="nOrderType"></param>
    ''' <param name="nOrderAction"></param>
    ''' <param name="bProfitStop"></param>
    ''' <param name="dStopPrice"></param>
    ''' <param name="dLimitPrice"></param>
    ''' <param name="fCloseableQuantity"></param>
    ''' <param name="dOpenPrice"></param>
    ''' <param name="dHighPrice"></param>
    ''' <param name="dLowPrice"></param>
    ''' <param name="dClosePrice"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFillPrice(ByVal nOrderType As IOrder.enuOrderType, _
                    ByVal nOrderAction As IOrder.enuOrderAction, _
                    ByVal bProfitStop As Boolean, ByVal dStopPrice As Double, _
                    ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, _
                    ByVal dOpenPrice As Double, ByVal dHighPrice As Double, _
                    ByVal dLowPrice As Double, ByVal dClosePrice As Double, _
                    ByVal bStrategy As Boolean) As Double

        ' Simulates where an order fills on one bar described by its open, high, low and close.
        ' Types without a Case here, including enuStopLimit, return 0, as do the empty cases at
        ' the end and a limit order with a stop whose limit is on the wrong side of it.
        Const cstrProcName As String = "GetFillPrice"
        Dim sNativeInfo As String = String.Empty

        Dim dFillPrice As Double

        Try


            Select Case nOrderType

                Case IOrder.enuOrderType.enuMarket

                    ' A plain market order fills at the open for strategies and at the close
                    ' otherwise.
                    If dStopPrice = 0 Then

                        If bStrategy Then 'use open for strategies 
                            dFillPrice = dOpenPrice
                        Else
                            dFillPrice = dClosePrice
                        End If

                    Else

                        ' With a position, the sign of fCloseableQuantity gives the side: positive
                        ' is long, negative short.
                        If fCloseableQuantity <> 0 Then

                            Dim bLong As Boolean

                            bLong = (fCloseableQuantity > 0)

                            ' Ordinary stop: a short position fills at the stop when the bar opens
                            ' at or below it and the high reaches it, a long position when the bar
                            ' opens at or above it and the low reaches it; any other case, a gap
                            ' through the stop included, fills at the open. Example: long with
                            ' stop 95, open 100 and low 94 fills at 95; with an open of 93 it
                            ' fills at 93.
                            If Not bProfitStop Then 'profit-stop exits above opposite opens

                                If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bLong Then

                                    dFillPrice = dStopPrice

                                ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong Then

                                    dFillPrice = dStopPrice

                                Else

                                    dFillPrice = dOpenPrice

                                End If

                            Else

                                ' Profit stops swap the sides: a long position fills at the stop
                                ' when the bar rises from the open through it, a short one when it
                                ' falls. Example: long with stop 110, open 105 and high 111 fills
                                ' at 110.
                                If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong Then

                                    dFillPrice = dStopPrice

                                ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bLong Then

                                    dFillPrice = dStopPrice

                                Else

                                    dFillPrice = dOpenPrice

                                End If

                            End If

                        Else

                            ' No position: start from the stop and move to the open when the bar
                            ' opened already past it. Example: a sell with stop 20 and open 19.50
                            ' fills at 19.50; a buy with stop 20 and open 20.40 fills at 20.40.
                            dFillPrice = dStopPrice

                            ' Verify fill price selection
                            If nOrderAction = IOrder.enuOrderAction.enuSell Or _
                                nOrderAction = IOrder.enuOrderAction.enuSellShort Then

                                ' Check to see if open was lower than the fillprice.
                                If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice

                            Else

                                If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice

                            End If

                        End If

                    End If

                ' On-open and bar-open orders take the open; on-close orders take the close.
                Case IOrder.enuOrderType.enuMarketOpen

                    dFillPrice = dOpenPrice

                Case IOrder.enuOrderType.enuBarOpen

                    dFillPrice = dOpenPrice

                Case IOrder.enuOrderType.enuMarketClose

                    dFillPrice = dClosePrice

                Case IOrder.enuOrderType.enuStopMarket

                    ' Same gap handling as the no-position market stop: sells and shorts take the
                    ' open when it is at or below the stop, all other actions when it is at or
                    ' above.
                    dFillPrice = dStopPrice

                    ' Verify fill price selection
                    If nOrderAction = IOrder.enuOrderAction.enuSell Or _
                        nOrderAction = IOrder.enuOrderAction.enuSellShort Then

                        ' Check to see if open was lower than the fillprice.
                        If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice

                    Else

                        If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice

                    End If

                Case IOrder.enuOrderType.enuLimit

                    ' Without a stop, buys and covers fill at the open when it is at or below the
                    ' limit, sells and shorts when it is at or above, and otherwise at the limit.
                    ' Example: a buy limit of 50 fills at 49 when the bar opens at 49 and at 50
                    ' when it opens at 51.
                    If dStopPrice <= 0 Then

                        If (nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                            dFillPrice = dOpenPrice
                        ElseIf (nOrderAction = IOrder.enuOrderAction.enuSell Or nOrderAction = IOrder.enuOrderAction.enuSellShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                            dFillPrice = dOpenPrice

                        Else

                            dFillPrice = dLimitPrice

                        End If

                    Else

                        ' With a positive stop the fill is the stop, but only when the limit lies
                        ' on the permitted side: at or above the stop for buys and covers, at or
                        ' below for every other action. Example: a buy with limit 30 and stop
                        ' 29.80 fills at 29.80; with limit 29.50 the price stays 0.
                        If nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover Then

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        Else

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        End If

                    End If

                Case IOrder.enuOrderType.enuLimitOpen

                    ' Same rules as enuLimit; here the stop test uses CompareDoubles against 0
                    ' rather than a plain comparison.
                    If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then

                        If (nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                            dFillPrice = dOpenPrice
                        ElseIf (nOrderAction = IOrder.enuOrderAction.enuSell Or nOrderAction = IOrder.enuOrderAction.enuSellShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                            dFillPrice = dOpenPrice

                        Else

                            dFillPrice = dLimitPrice

                        End If

                    Else

                        If nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover Then

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        Else

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        End If

                    End If

                ' These three types have no fill rule in this overload and return 0.
                Case IOrder.enuOrderType.enuLimitClose

                Case IOrder.enuOrderType.enuLimitTrail

                Case IOrder.enuOrderType.enuLimitTTO

            End Select

            Return dFillPrice

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Extended form taking the order class and explicit stop flags. Market stops with a position
    ''' choose between the ordinary and the swapped crossing rule from bPositionStop, bDirection,
    ''' bLossStop and the class; without bPositionStop, calls and puts fill straight at the stop and
    ''' other classes choose by bLossStop. This overload also simulates enuStopLimit, which the
    ''' simpler one leaves at 0.
    ''' </summary>
    Public Shared Function GetFillPrice(ByVal nOrderClass As IOrder.enuOrderClass, _
                        ByVal nOrderType As IOrder.enuOrderType, _
                        ByVal nOrderAction As IOrder.enuOrderAction, _
                        ByVal bLossStop As Boolean, ByVal bPositionStop As Boolean, _
                        ByVal bDirection As Boolean, ByVal dStopPrice As Double, _
                        ByVal dLimitPrice As Double, ByVal fCloseableQuantity As Single, _
                        ByVal dOpenPrice As Double, ByVal dHighPrice As Double, _
                        ByVal dLowPrice As Double, ByVal dClosePrice As Double, ByVal bStrategy As Boolean) _
                        As Double

        Const cstrProcName As String = "GetFillPrice"
        Dim sNativeInfo As String = String.Empty

        Dim dFillPrice As Double

        Try

            Select Case nOrderType

                Case IOrder.enuOrderType.enuMarket

                    If dStopPrice = 0 Then

                        If bStrategy Then 'use open for strategies 
                            dFillPrice = dOpenPrice
                        Else
                            dFillPrice = dClosePrice
                        End If

                    Else 'need Tick data provider to emulate this order properly

                        If fCloseableQuantity <> 0 Then

                            Dim bLong As Boolean
                            Dim bOption As Boolean

                            bLong = (fCloseableQuantity > 0)
                            ' bOption is True for enuStockFuture and enuCall only; enuPut and the
                            ' spread classes give False.
                            bOption = (nOrderClass = IOrder.enuOrderClass.enuStockFuture OrElse nOrderClass = IOrder.enuOrderClass.enuCall)

                            ' The eight listed combinations are exactly those where an even number
                            ' of bLong, bDirection, bLossStop and bOption are True. They use the
                            ' ordinary rule, shorts filling on a rise through the stop and longs
                            ' on a fall; the other eight combinations use the swapped rule.
                            ' Example: long, bDirection True, a loss stop and class enuCall make
                            ' four True values, so the ordinary rule applies.
                            If bPositionStop Then

                                'this should be based on direction
                                If (bLong AndAlso bDirection AndAlso bLossStop AndAlso bOption) OrElse _
                                    (bLong AndAlso bDirection AndAlso Not bLossStop AndAlso Not bOption) OrElse _
                                    (bLong AndAlso Not bDirection AndAlso bLossStop AndAlso Not bOption) OrElse _
                                    (bLong AndAlso Not bDirection AndAlso Not bLossStop AndAlso bOption) OrElse _
                                    (Not bLong AndAlso bDirection AndAlso bLossStop AndAlso Not bOption) OrElse _
                                    (Not bLong AndAlso bDirection AndAlso Not bLossStop AndAlso bOption) OrElse _
                                    (Not bLong AndAlso Not bDirection AndAlso bLossStop AndAlso bOption) OrElse _
                                    (Not bLong AndAlso Not bDirection AndAlso Not bLossStop AndAlso Not bOption) Then


                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bLong Then

                                        dFillPrice = dStopPrice

                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong Then

                                        dFillPrice = dStopPrice

                                    Else

                                        dFillPrice = dOpenPrice
                                    End If

                                Else

                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong Then

                                        dFillPrice = dStopPrice

                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bLong Then

                                        dFillPrice = dStopPrice

                                    Else

                                        dFillPrice = dOpenPrice
                                    End If
                                End If

                            Else

                                ' Outside position stops, calls and puts fill at the stop price as
                                ' given, with no check against the bar.
                                If nOrderClass = IOrder.enuOrderClass.enuCall OrElse nOrderClass = IOrder.enuOrderClass.enuPut Then

                                    dFillPrice = dStopPrice

                                ElseIf bLossStop Then

                                    ' Loss stops use the ordinary rule and other stops the swapped
                                    ' one, matching the simpler overload's bProfitStop switch.
                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And Not bLong Then

                                        dFillPrice = dStopPrice

                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong Then

                                        dFillPrice = dStopPrice

                                    Else

                                        dFillPrice = dOpenPrice

                                    End If
                                Else

                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong Then

                                        dFillPrice = dStopPrice

                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And Not bLong Then

                                        dFillPrice = dStopPrice

                                    Else

                                        dFillPrice = dOpenPrice

                                    End If

                                End If
                            End If

                        Else

                            ' No position: the same stop-then-open adjustment as in the simpler
                            ' overload.
                            dFillPrice = dStopPrice

                            ' Verify fill price selection
                            If nOrderAction = IOrder.enuOrderAction.enuSell Or _
                                nOrderAction = IOrder.enuOrderAction.enuSellShort Then

                                ' Check to see if open was lower than the fillprice.
                                If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice

                            Else

                                If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice

                            End If

                        End If

                    End If

                Case IOrder.enuOrderType.enuMarketOpen

                    dFillPrice = dOpenPrice

                Case IOrder.enuOrderType.enuBarOpen

                    dFillPrice = dOpenPrice

                Case IOrder.enuOrderType.enuMarketClose

                    dFillPrice = dClosePrice

                Case IOrder.enuOrderType.enuStopMarket

                    dFillPrice = dStopPrice

                    ' Verify fill price selection
                    If nOrderAction = IOrder.enuOrderAction.enuSell Or _
                        nOrderAction = IOrder.enuOrderAction.enuSellShort Then

                        ' Check to see if open was lower than the fillprice.
                        If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) <= 0 Then dFillPrice = dOpenPrice

                    Else

                        If CompareDoubles(dOpenPrice, dFillPrice, 0.00001) >= 0 Then dFillPrice = dOpenPrice

                    End If

                Case IOrder.enuOrderType.enuLimit

                    If dStopPrice <= 0 Then

                        If (nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                            dFillPrice = dOpenPrice
                        ElseIf (nOrderAction = IOrder.enuOrderAction.enuSell Or nOrderAction = IOrder.enuOrderAction.enuSellShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                            dFillPrice = dOpenPrice

                        Else

                            dFillPrice = dLimitPrice

                        End If

                    Else

                        If nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover Then

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        Else

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        End If

                    End If

                Case IOrder.enuOrderType.enuLimitOpen

                    If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then

                        If (nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                            dFillPrice = dOpenPrice
                        ElseIf (nOrderAction = IOrder.enuOrderAction.enuSell Or nOrderAction = IOrder.enuOrderAction.enuSellShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                            dFillPrice = dOpenPrice

                        Else

                            dFillPrice = dLimitPrice

                        End If

                    Else

                        If nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover Then

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        Else

                            If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                                dFillPrice = dStopPrice
                            End If

                        End If

                    End If

                ' Buys and covers fill at the open when it is above the stop, at the stop when the
                ' bar's range contains it, and otherwise at the limit; sells and shorts mirror
                ' this with an open below the stop. Example: a buy with stop 10 and limit 10.50
                ' fills at 10.20 on an open of 10.20, and at 10 on a bar opening at 9.80 with low
                ' 9.70 and high 10.05.
                Case IOrder.enuOrderType.enuStopLimit

                    If nOrderAction = IOrder.enuOrderAction.enuBuy Or nOrderAction = IOrder.enuOrderAction.enuCover Then

                        If dOpenPrice > dStopPrice Then
                            dFillPrice = dOpenPrice
                        ElseIf dStopPrice >= dLowPrice AndAlso dStopPrice <= dHighPrice Then
                            dFillPrice = dStopPrice
                        Else
                            dFillPrice = dLimitPrice
                        End If

                    ElseIf nOrderAction = IOrder.enuOrderAction.enuSell Or nOrderAction = IOrder.enuOrderAction.enuSellShort Then

                        If dOpenPrice < dStopPrice Then
                            dFillPrice = dOpenPrice
                        ElseIf dStopPrice >= dLowPrice AndAlso dStopPrice <= dHighPrice Then
                            dFillPrice = dStopPrice
                        Else
                            dFillPrice = dLimitPrice
                        End If

                    Else
                        ' Any other action, such as enuNoAction, fills at the limit.
                        dFillPrice = dLimitPrice

                    End If

            End Select

            Return dFillPrice

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    ''' <summary>
    ''' return true if the order should still be considered pending
    ''' </summary>
    ''' <param name="nOrderEvent"></param>
    ''' <returns></returns>
    ''' <remarks>NOTE: True shows live, submitted, modifying, cancelling</remarks>
    Public Shared Function IsOrderLive(ByVal nOrderEvent As EldeLin.IOrder.enuOrderEvent) As Boolean

        ' The seven listed events return False; every other value, including submitted, entered,
        ' acknowledged, live, executing, pending cancel, expired, removed and stopped, returns
        ' True.
        Const cstrProcName As String = "IsOrderLive"
        Dim sNativeInfo As String = String.Empty


        Try

            Select Case nOrderEvent
                Case EldeLin.IOrder.enuOrderEvent.enuOrderNotSubmitted, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderExecuted, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderCanceled, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderCancelRejected, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderReplacePlaced, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderReplaceRejected, _
                    EldeLin.IOrder.enuOrderEvent.enuOrderRejected

                    Return False

                Case Else

                    Return True

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' return true if we allow the order to be re-sent to TWS
    ''' </summary>
    ''' <param name="nOrderEvent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsOrderReplaceable(ByVal nOrderEvent As EldeLin.IOrder.enuOrderEvent) As Boolean

        ' Same False set as IsOrderLive plus enuOrderSubmitted and enuOrderEnter, so an order that
        ' is only entered or submitted is not resent; any event not listed, such as
        ' enuOrderAcknowleged or enuOrderLive, returns True.
        Const cstrProcName As String = "IsOrderReplaceable"
        Dim sNativeInfo As String = String.Empty

        Try

            Select Case nOrderEvent

                Case EldeLin.IOrder.enuOrderEvent.enuOrderNotSubmitted, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderExecuted, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderCanceled, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderCancelRejected, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderReplacePlaced, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderReplaceRejected, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderRejected, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderSubmitted, _
                     EldeLin.IOrder.enuOrderEvent.enuOrderEnter
                    Return False
                Case Else
                    Return True

            End Select

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' calculate directional variance between two dates and two prices, at a specified time
    ''' </summary>
    ''' <param name="oDP"></param>
    ''' <param name="dDate1"></param>
    ''' <param name="dDate2"></param>
    ''' <param name="fPrice1"></param>
    ''' <param name="fPrice2"></param>
    ''' <param name="dCalcDate"></param>
    ''' <param name="fFulcrumLevel"></param>
    ''' <returns></returns>
    ''' <remarks>Emulate NOW-MarketOnOpen from some point in time from Trigger(-1) or Trigger(1), using two dates and prices</remarks>
    Public Shared Function CalculateFulcrumLevel(ByVal oDP As CNSDPBase, _
                                                 ByVal dDate1 As Date, ByVal dDate2 As Date, _
                                                 ByVal fPrice1 As Single, ByVal fPrice2 As Single, _
                                                 ByVal dCalcDate As Date, _
                                                 ByRef fFulcrumLevel As Single) As Boolean


        ' Draws a straight line through (dDate1, fPrice1) and (dDate2, fPrice2) on the TBO scale
        ' of the trade period matching oDP's periodicity and compression, and returns its value at
        ' dCalcDate in fFulcrumLevel, so the slope is per TBO unit rather than per calendar day.
        ' Example: TBO values 100 and 110 with prices 20 and 25 give a slope of 0.5, and a
        ' calculation point at 114 gives 27, beyond the second point. False means fFulcrumLevel
        ' was not set.
        Const cstrProcName As String = "CalculateFulcrumLevel"
        Dim sNativeInfo As String = String.Empty
        Dim oPeriod As EldeLin.INSTradePeriodPC

        Dim tDate1 As Long
        Dim tDate2 As Long

        Dim tCalcDate As Long

        Dim fROC As Single
        Dim nDeltaX As Long

        Try

            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return False

            oPeriod = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
            If oPeriod Is Nothing Then Return False

            tDate1 = oPeriod.ConvertDateToTBO(dDate1)
            tDate2 = oPeriod.ConvertDateToTBO(dDate2)
            tCalcDate = oPeriod.ConvertDateToTBO(dCalcDate)

            nDeltaX = tDate2 - tDate1
            ' A zero span would divide by zero, and any converted value of zero or below is
            ' rejected as well; Or evaluates all four tests.
            If nDeltaX = 0 Or tDate1 <= 0 Or tDate2 <= 0 Or tCalcDate <= 0 Then Return False

            ' fROC is the price change per TBO unit, applied from the first point.
            fROC = (fPrice2 - fPrice1) / (nDeltaX)
            fFulcrumLevel = fROC * (tCalcDate - tDate1) + fPrice1

            Return True

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
