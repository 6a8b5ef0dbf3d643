''' <summary>
''' The order in which the portfolio simulator takes a day's equity orders.
''' </summary>
Public Class ComparerTests

    ''' <summary>
    ''' Builds an order dated day nDay of January 2025. nPlanIndex defaults to 0, so it matters only
    ''' where a test sets it to break a tie.
    ''' </summary>
    Private Shared Function Order(ByVal sName As String, ByVal nDay As Integer, ByVal bNew As Boolean, ByVal bExit As Boolean, ByVal nADV As Integer, Optional ByVal nPlanIndex As Integer = 0) As CEquityOrder
        Return New CEquityOrder With {.sSymbol = sName, .dDate = New Date(2025, 1, nDay), .bNewPosition = bNew, .bExit = bExit, .nADV = nADV, .nTradeplanOrderIndex = nPlanIndex}
    End Function

    ''' <summary>
    ''' Sorts the given array in place with a CEquityComparer built from the parameters, then joins
    ''' the symbols in their new order. Callers pass a copy made with ToArray, so one source array
    ''' can be sorted again under other parameters.
    ''' </summary>
    Private Shared Function Sorted(ByVal oParameters As CEquityParameters, ByVal ParamArray aoOrders() As CEquityOrder) As String
        Array.Sort(aoOrders, New CEquityComparer(oParameters))
        Return String.Join(" ", aoOrders.Select(Function(o) o.sSymbol))
    End Function

    <Fact>
    Public Sub ADaysOrdersGoByTheFlagsThenTheSortFields()
        ' There is one sort field: the advisor rating, descending. Among the new positions this
        ' puts HIGH (rating 5) before LOW (rating 1).
        Dim oParameters As New CEquityParameters With {.atSortOrder = {New typePortSimCompareField With {.nField = enuPortSimCompareField.enuAdvisor, .bAscending = False}}}
        Dim aoOrders() As CEquityOrder = {Order("LATE", 3, True, False, 9), Order("EXIT", 2, False, True, 9), Order("LOW", 2, True, False, 1),
                                          Order("HIGH", 2, True, False, 5), Order("HOLD", 2, False, False, 9)}
        ' Without reuse: new positions first (best advisor first), then held, then exits; later days after.
        Assert.Equal("HIGH LOW HOLD EXIT LATE", Sorted(oParameters, aoOrders.ToArray()))
        ' Reusing the day's money: existing positions before new ones.
        oParameters.bReuseIntradayMoney = True
        ' LATE is last under both settings because its date, day 3, comes after the other orders'
        ' day 2.
        Assert.Equal("HOLD EXIT HIGH LOW LATE", Sorted(oParameters, aoOrders.ToArray()))
    End Sub

    <Fact>
    Public Sub TiedOrdersGoByTheirTradePlanIndexDescending()
        ' With no sort fields, both orders are new entries on the same day with the same rating.
        ' Only the trade plan index separates them, so B (4) comes before A (1).
        Dim oParameters As New CEquityParameters With {.atSortOrder = {}}
        Assert.Equal("B A", Sorted(oParameters, Order("A", 2, True, False, 1, 1), Order("B", 2, True, False, 1, 4)))
    End Sub

    <Fact>
    Public Sub SortFieldNamesReadBackAsTheirFields()
        ' A field written out as a string reads back as the same field, while any unknown name
        ' gives enuNone.
        Assert.Equal(enuPortSimCompareField.enuBTHR, CEquityComparer.StringToPortSimCompareField(CEquityComparer.PortSimCompareFieldToString(enuPortSimCompareField.enuBTHR)))
        Assert.Equal(enuPortSimCompareField.enuNone, CEquityComparer.StringToPortSimCompareField("no such field"))
    End Sub

End Class
