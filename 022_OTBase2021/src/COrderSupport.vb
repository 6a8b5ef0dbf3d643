''' <summary>
''' Records what a broker connection supports and holds per-account balances, answering the support
''' queries the order code asks. Account figures live in five SortedLists keyed by account name and
''' kept in step with mlistAccounts, whose insertion order, not the sorted order, is what the
''' index-based getters use. Order capabilities sit in one COrderSupportInfo per symbol type,
''' created by the first AddOrderTypeSupport for that type and dropped when its last order type is
''' removed. Lookups for unknown accounts or types leave ByRef outputs untouched or return False, -1
''' or enuNoOrder, while most out-of-range indexes raise ArgumentOutOfRangeException from the lists.
''' </summary>
Public Class COrderSupport
    Implements IOrderSupport

    ''' <summary>
    ''' Capabilities of one symbol type. OrderTypes keeps registration order for index lookups, and
    ''' the four dictionaries use the same order types as keys; add and remove touch all five
    ''' together, so an order type is in every member or in none.
    ''' </summary>
    Private Class COrderSupportInfo
        Public OrderTypes As New List(Of IOrder.enuOrderType)
        Public OrderActions As New Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
        Public OrderRoutes As New Dictionary(Of IOrder.enuOrderType, String())
        Public OrderTIFs As New Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
        Public OrderTimeTrigger As New Dictionary(Of IOrder.enuOrderType, Boolean)
    End Class

    ''' <summary>
    ''' Stock symbols only. While this list is empty, IsEasyToBorrow treats every stock as easy to
    ''' borrow; duplicates are not filtered out.
    ''' </summary>
    Private mlistStocksEasyToBorrow As List(Of String)
    ''' <summary>
    ''' Its order, not the sorted order of the balance lists, defines account indexes.
    ''' </summary>
    Private mlistAccounts As List(Of String) 'List of supported accounts

    'margin, equity and buying power as populated from the broker
    Private mcolMargin As SortedList(Of String, Double)
    Private mcolEquity As SortedList(Of String, Double)
    Private mcolBuyingPower As SortedList(Of String, Double)
    Private mcolAllocation As SortedList(Of String, Double)
    Private mcolStartingBalance As SortedList(Of String, Double)

    ''' <summary>
    ''' An entry exists only while it holds at least one order type, because RemoveOrderTypeSupport
    ''' drops entries that become empty.
    ''' </summary>
    Private mcolOrderSupportInfo As Dictionary(Of enuSymbolType, COrderSupportInfo)
    Private msBroker As String
    Private msDefaultRoute As String
    Private mbAllorNone As Boolean
    Private mfMaxLeverage As Single
    Private mbPaperBased As Boolean

    Public Sub New()
        mlistStocksEasyToBorrow = New List(Of String)
        mlistAccounts = New List(Of String)
        mcolMargin = New SortedList(Of String, Double)
        mcolEquity = New SortedList(Of String, Double)
        mcolBuyingPower = New SortedList(Of String, Double)
        mcolAllocation = New SortedList(Of String, Double)
        mcolStartingBalance = New SortedList(Of String, Double)
        mcolOrderSupportInfo = New Dictionary(Of enuSymbolType, COrderSupportInfo)
    End Sub

    ''' <summary>
    ''' An account already present is skipped without updating its figures, so changing them means
    ''' removing and adding again. The check also keeps SortedList.Add from throwing on a duplicate
    ''' key. Names compare case-sensitively.
    ''' </summary>
    Private Sub IOrderSupport_AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double) Implements IOrderSupport.AddAccountSupport

        If Not Me.mlistAccounts.Contains(sAccountName) Then
            Me.mlistAccounts.Add(sAccountName)

            Me.mcolMargin.Add(sAccountName, dMargin)
            Me.mcolEquity.Add(sAccountName, dCurrentEquity)
            Me.mcolBuyingPower.Add(sAccountName, dCurrentBuyingPower)
            Me.mcolStartingBalance.Add(sAccountName, dStartingBalance)
            Me.mcolAllocation.Add(sAccountName, dAllocated)
        End If
    End Sub

    ''' <summary>
    ''' Only stock symbols are recorded; any other symbol type is silently ignored. A Nothing list
    ''' makes AddRange throw ArgumentNullException.
    ''' </summary>
    Private Sub IOrderSupport_AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType) Implements IOrderSupport.AddToEasyToBorrowList
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeStock
                With Me.mlistStocksEasyToBorrow
                    .AddRange(listSymbols)
                End With
        End Select
        Return
    End Sub

    ''' <summary>
    ''' Removing an unknown account is a no-op: List.Remove returns False and SortedList.Remove
    ''' ignores a missing key.
    ''' </summary>
    Private Sub IOrderSupport_RemoveAccountSupport(ByVal sAccountName As String) Implements IOrderSupport.RemoveAccountSupport
        mlistAccounts.Remove(sAccountName)

        Me.mcolMargin.Remove(sAccountName)
        Me.mcolEquity.Remove(sAccountName)
        Me.mcolBuyingPower.Remove(sAccountName)
        Me.mcolStartingBalance.Remove(sAccountName)
        Me.mcolAllocation.Remove(sAccountName)
    End Sub

    ''' <summary>
    ''' The index follows the order accounts were added; an index outside 0 to Count - 1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function IOrderSupport_GetAccountName(ByVal nIndex As Integer) As String Implements IOrderSupport.GetAccountName

        IOrderSupport_GetAccountName = mlistAccounts.Item(nIndex)
    End Function

    ''' <summary>
    ''' Fills the array with names in add order and returns the count. With no accounts the function
    ''' ends without Return, so it yields 0 and leaves the caller's array as it was.
    ''' </summary>
    Private Function IOrderSupport_GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IOrderSupport.GetAccountNames
        If mlistAccounts.Count > 0 Then
            ReDim asAccountNames(0 To mlistAccounts.Count - 1)
            mlistAccounts.CopyTo(asAccountNames)
            Return mlistAccounts.Count
        End If
    End Function

    Private Sub IOrderSupport_GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupport
        ' For an unknown account the ByRef outputs keep whatever the caller passed in.
        If mlistAccounts.Contains(sAccountName) Then
            dMargin = Me.mcolMargin(sAccountName)
            dCurrentEquity = Me.mcolEquity(sAccountName)
            dCurrentBuyingPower = Me.mcolBuyingPower(sAccountName)
            dStartingBalance = Me.mcolStartingBalance(sAccountName)
            dAllocated = Me.mcolAllocation(sAccountName)
        End If
    End Sub

    Private Sub IOrderSupport_GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupportByIndex
        Dim sAccountName As String

        ' An index at or past Count exits with the outputs unchanged, but a negative index reaches
        ' Item and throws. Example: with two accounts, index 2 exits, and index 1 reads the second
        ' account added.
        If mlistAccounts.Count - 1 < nIndex Then Exit Sub

        sAccountName = mlistAccounts.Item(nIndex)
        dMargin = Me.mcolMargin(sAccountName)
        dCurrentEquity = Me.mcolEquity(sAccountName)
        dCurrentBuyingPower = Me.mcolBuyingPower(sAccountName)
        dStartingBalance = Me.mcolStartingBalance(sAccountName)
        dAllocated = Me.mcolAllocation(sAccountName)
    End Sub

    Private Function IOrderSupport_IsAccountSupported(ByVal sAccountName As String) As Boolean Implements IOrderSupport.IsAccountSupported
        Return (Me.mlistAccounts.Contains(sAccountName))
    End Function

    ''' <summary>
    ''' For stocks: with an empty list any symbol returns True; with the list {"IBM"}, "IBM" returns
    ''' True and "MSFT" returns False, and the match is case-sensitive. Every other symbol type
    ''' returns False.
    ''' </summary>
    Private Function IOrderSupport_IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.IsEasyToBorrow
        Select Case nSymbolType
            Case enuSymbolType.enuSymbolTypeStock
                If Me.mlistStocksEasyToBorrow.Count = 0 OrElse _
                    mlistStocksEasyToBorrow.Contains(sSymbol) Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The first registration of an order type for a symbol type wins; later calls for the same
    ''' pair are ignored, so changing its support means removing it first. The arrays are stored as
    ''' passed in.
    ''' </summary>
    Private Sub IOrderSupport_AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean) Implements IOrderSupport.AddOrderTypeSupport
        Dim oOrderSupportInfo As COrderSupportInfo

        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            oOrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
        Else
            oOrderSupportInfo = New COrderSupportInfo
            Me.mcolOrderSupportInfo.Add(nSymbolType, oOrderSupportInfo)
        End If

        If Not oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
            oOrderSupportInfo.OrderTypes.Add(nOrderType)
            oOrderSupportInfo.OrderActions.Add(nOrderType, anOrderActions)
            oOrderSupportInfo.OrderRoutes.Add(nOrderType, asOrderRoutes)
            oOrderSupportInfo.OrderTIFs.Add(nOrderType, anOrderTIFs)
            oOrderSupportInfo.OrderTimeTrigger.Add(nOrderType, bAllowTimeTrigger)
        End If

    End Sub

    Private Sub IOrderSupport_RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) Implements IOrderSupport.RemoveOrderTypeSupport
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                oOrderSupportInfo.OrderTypes.Remove(nOrderType)
                oOrderSupportInfo.OrderActions.Remove(nOrderType)
                oOrderSupportInfo.OrderRoutes.Remove(nOrderType)
                oOrderSupportInfo.OrderTIFs.Remove(nOrderType)
                oOrderSupportInfo.OrderTimeTrigger.Remove(nOrderType)
            End If

            ' Dropping the emptied entry makes SymbolTypeSupported return False and
            ' NumSupportedOrderTypes return -1 for this symbol type.
            If oOrderSupportInfo.OrderTypes.Count <= 0 Then
                Me.mcolOrderSupportInfo.Remove(nSymbolType)
            End If
        End If

    End Sub

    Private Function IOrderSupport_IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsOrderTypeSupported
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Return Me.mcolOrderSupportInfo.Item(nSymbolType).OrderTypes.Contains(nOrderType)
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' This and the route, TIF and time-trigger checks return False unless both the symbol type and
    ''' the order type are registered; only then is the value searched in the registered array with
    ''' Array.IndexOf, which for routes is a case-sensitive string match.
    ''' </summary>
    Private Function IOrderSupport_IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean Implements IOrderSupport.IsOrderActionSupported
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                Return Array.IndexOf(Of IOrder.enuOrderAction)(oOrderSupportInfo.OrderActions.Item(nOrderType), nOrderAction) >= 0
            End If
        End If

        Return False
    End Function

    Private Function IOrderSupport_IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean Implements IOrderSupport.IsOrderRouteSupported
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                Return Array.IndexOf(Of String)(oOrderSupportInfo.OrderRoutes.Item(nOrderType), sOrderRoute) >= 0
            End If
        End If

        Return False
    End Function

    Private Function IOrderSupport_IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean Implements IOrderSupport.IsOrderTIFSupported
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                Return Array.IndexOf(Of IOrder.enuTimeInForce)(oOrderSupportInfo.OrderTIFs.Item(nOrderType), nOrderTIF) >= 0
            End If
        End If

        Return False
    End Function

    Private Function IOrderSupport_IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsTimeTriggerSupported
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                Return oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Non-option symbol types always pass. For options a condition passes when it has no stop, is
    ''' of the VBA virtual type, or its stop's StopInfo.sName equals one of the listed names
    ''' ignoring case; anything else returns False. The Stop check comes first, so StopInfo is read
    ''' only when a stop is set.
    ''' </summary>
    Private Function IOrderSupport_IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean Implements IOrderSupport.IsOptionTypeCondition

        If nSymbolType <> enuSymbolType.enuSymbolTypeOption Then
            Return True
        ElseIf oCondition.Stop Is Nothing Then
            Return True
        ElseIf oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Position Fixed Loss Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Position Fixed Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Simple Position Trailing Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Position Trailing Profit Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Position Expiration Exit", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Above Price Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Below Price Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Up Trailing Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Down Trailing Stop", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "N-Bar", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(oCondition.StopInfo.sName, "Trade Session Boundary Stop", CompareMethod.Text) = 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' An unknown symbol type gives enuNoOrder; an index outside the registered order types throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function IOrderSupport_GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType Implements IOrderSupport.GetOrderType
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Return Me.mcolOrderSupportInfo.Item(nSymbolType).OrderTypes.Item(nIndex)
        Else : Return IOrder.enuOrderType.enuNoOrder
        End If
    End Function

    ''' <summary>
    ''' Returns -1 for an unknown symbol type and leaves the array untouched; since empty entries
    ''' are removed, a known type always returns at least 1. ToArray gives the caller its own array.
    ''' </summary>
    Private Function IOrderSupport_GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer Implements IOrderSupport.GetOrderTypes
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            anOrderTypes = oOrderSupportInfo.OrderTypes.ToArray
            Return oOrderSupportInfo.OrderTypes.Count
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' For an unknown pair the outputs keep the caller's values; otherwise they receive the
    ''' registered arrays themselves, so changing their elements changes the stored support.
    ''' </summary>
    Private Sub IOrderSupport_GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupport
        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)
            If oOrderSupportInfo.OrderTypes.Contains(nOrderType) Then
                anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
                asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
                anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
                bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
            End If
        End If
    End Sub

    Private Sub IOrderSupport_GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupportByIndex
        Dim nOrderType As IOrder.enuOrderType

        If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
            Dim oOrderSupportInfo As COrderSupportInfo = Me.mcolOrderSupportInfo.Item(nSymbolType)

            ' The index counts order types in registration order; one out of range throws
            ' ArgumentOutOfRangeException.
            nOrderType = oOrderSupportInfo.OrderTypes.Item(nIndex)

            anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
            asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
            anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
            bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
        End If
    End Sub

    Private Function IOrderSupport_SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.SymbolTypeSupported
        Return Me.mcolOrderSupportInfo.ContainsKey(nSymbolType)
    End Function

    Private ReadOnly Property IOrderSupport_NumSupportedAccounts() As Integer Implements IOrderSupport.NumSupportedAccounts
        Get
            IOrderSupport_NumSupportedAccounts = mlistAccounts.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 for an unknown symbol type; a registered one always has a count of at least 1.
    ''' </summary>
    Private ReadOnly Property IOrderSupport_Item(ByVal nSymbolType As enuSymbolType) As Integer Implements IOrderSupport.NumSupportedOrderTypes
        Get
            If Me.mcolOrderSupportInfo.ContainsKey(nSymbolType) Then
                Return Me.mcolOrderSupportInfo.Item(nSymbolType).OrderTypes.Count
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Broker, DefaultRoute, PaperBased, AllorNone and MaxLeverage are only stored and returned
    ''' here; this class applies no rule to them.
    ''' </summary>
    Private Property IOrderSupport_Broker() As String Implements IOrderSupport.Broker
        Get
            IOrderSupport_Broker = msBroker
        End Get
        Set(ByVal sBroker As String)
            msBroker = sBroker
        End Set
    End Property

    Private Property IOrderSupport_DefaultRoute() As String Implements IOrderSupport.DefaultRoute
        Get
            IOrderSupport_DefaultRoute = msDefaultRoute
        End Get
        Set(ByVal sDefaultRoute As String)
            msDefaultRoute = sDefaultRoute
        End Set
    End Property

    Private Property IOrderSupport_PaperBased() As Boolean Implements IOrderSupport.PaperBased
        Get
            IOrderSupport_PaperBased = mbPaperBased
        End Get
        Set(ByVal bPaperBased As Boolean)
            mbPaperBased = bPaperBased
        End Set
    End Property

    Private Property IOrderSupport_AllorNone() As Boolean Implements IOrderSupport.AllorNone
        Get
            IOrderSupport_AllorNone = mbAllorNone
        End Get
        Set(ByVal bAllorNone As Boolean)
            mbAllorNone = bAllorNone
        End Set
    End Property

    Private Property IOrderSupport_MaxLeverage() As Single Implements IOrderSupport.MaxLeverage
        Get
            IOrderSupport_MaxLeverage = mfMaxLeverage
        End Get
        Set(ByVal fMaxLeverage As Single)
            mfMaxLeverage = fMaxLeverage
        End Set
    End Property
End Class
