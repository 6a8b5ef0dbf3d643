' Keeps two registries describing what a broker connection accepts: a list of accounts with five
' balance figures each, and, per symbol type, the allowed order types with their actions, routes,
' time-in-force values and time-trigger flag. Account data lives in mlistAccounts, which fixes the
' index order, plus five sorted lists keyed by account name that every add and remove updates
' together. Order support lives in one COrderSupportInfo per symbol type. That object is created
' on the first AddOrderTypeSupport for the type and dropped when its last order type is removed.
' The Is... and Get... members only read these structures, so registration has to come before the
' queries; an easy-to-borrow list and a few plain settings complete the interface.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

'******************************************************************************
' COrderSupport class implementing IOrderSupport
'******************************************************************************
Public Class COrderSupport
    Implements IOrderSupport

    '******************************************************************************
    ' Class Data
    '******************************************************************************
    ' Easy to borrow symbols
    Private mlistStocksEasyToBorrow As List(Of String)
    ' All accounts being supported
    Private mlistAccounts As List(Of String)
    ''' <summary>
    ''' These five sorted lists are keyed by account name and hold one value for each entry of
    ''' mlistAccounts; AddAccountSupport and RemoveAccountSupport change all six collections
    ''' together, so a name found in mlistAccounts can be looked up in each of them.
    ''' </summary>
    Private mcolMargin As SortedList(Of String, Double)
    Private mcolEquity As SortedList(Of String, Double)
    Private mcolBuyingPower As SortedList(Of String, Double)
    Private mcolAllocation As SortedList(Of String, Double)
    Private mcolStartingBalance As SortedList(Of String, Double)
    ' Class holding order support information
    Private Class COrderSupportInfo
        ''' <summary>
        ''' Serves as the membership test and the index order for one symbol type; every order type
        ''' in it also has an entry in each dictionary below, and the by-index methods read
        ''' positions from this list in the order the types were added.
        ''' </summary>
        Public OrderTypes As New List(Of IOrder.enuOrderType)
        ''' <summary>
        ''' Holds, per order type, the arrays exactly as passed to AddOrderTypeSupport; the array
        ''' references are stored, so later writes by the caller into those arrays show up in the
        ''' Is... checks.
        ''' </summary>
        Public OrderActions As New Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
        Public OrderRoutes As New Dictionary(Of IOrder.enuOrderType, String())
        Public OrderTIFs As New Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
        ''' <summary>
        ''' True when the order type was registered with bAllowTimeTrigger set; read back by
        ''' IsTimeTriggerSupported and both GetOrderTypeSupport methods.
        ''' </summary>
        Public OrderTimeTrigger As New Dictionary(Of IOrder.enuOrderType, Boolean)
    End Class
    ' Order Support information from broker and route support
    Private mcolOrderSupportInfo As Dictionary(Of enuSymbolType, COrderSupportInfo)
    ''' <summary>
    ''' The broker name, default route and the flags below are plain settings that the properties at
    ''' the end of the class store and return without any checks.
    ''' </summary>
    Private msBroker As String
    Private msDefaultRoute As String
    Private mbAllorNone As Boolean
    Private mbPaperBased As Boolean
    Private mfMaxLeverage As Single

    '******************************************************************************
    ' Implementation of AddAccountSupport
    '******************************************************************************
    Private Sub IOrderSupport_AddAccountSupport(ByVal sAccountName As String, _
        ByVal dMargin As Double, ByVal dCurrentEquity As Double, _
        ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, _
        ByVal dAllocated As Double) Implements IOrderSupport.AddAccountSupport

        ' Duplicate names are skipped, keeping the figures from the first call; the guard also
        ' matters because SortedList.Add throws on a key already present. To change an account's
        ' figures, remove it and add it again, which also moves it to the end of the index order.
        If (mlistAccounts.Contains(sAccountName) = False) Then
            ' Appending here fixes the account's index for GetAccountName, GetAccountNames and
            ' GetAccountSupportByIndex.
            mlistAccounts.Add(sAccountName)
            mcolMargin.Add(sAccountName, dMargin)
            mcolEquity.Add(sAccountName, dCurrentEquity)
            mcolBuyingPower.Add(sAccountName, dCurrentBuyingPower)
            mcolStartingBalance.Add(sAccountName, dStartingBalance)
            mcolAllocation.Add(sAccountName, dAllocated)
        End If
    End Sub

    '******************************************************************************
    ' Implementation of AddToEasyToBorrowList
    '******************************************************************************
    Private Sub IOrderSupport_AddToEasyToBorrowList(ByVal listSymbols As List(Of String), _
        ByVal nSymbolType As enuSymbolType) _
        Implements IOrderSupport.AddToEasyToBorrowList

        Dim listToExtend As List(Of String)

        ' Only stock symbols are recorded; a list passed with any other symbol type is ignored,
        ' and IsEasyToBorrow answers False for those types in any case.
        Select Case (nSymbolType)
            Case enuSymbolType.enuSymbolTypeStock
                listToExtend = mlistStocksEasyToBorrow
                ' AddRange appends without removing duplicates, which does not change results
                ' because IsEasyToBorrow only tests Contains.
                listToExtend.AddRange(listSymbols)
        End Select
    End Sub

    '******************************************************************************
    ' Implementation of RemoveAccountSupport
    '******************************************************************************
    Private Sub IOrderSupport_RemoveAccountSupport(ByVal sAccountName As String) Implements IOrderSupport.RemoveAccountSupport
        ' Removing an unknown name does nothing, since List.Remove and SortedList.Remove both
        ' return False without throwing. Accounts after the removed one shift down by one index.
        mlistAccounts.Remove(sAccountName)
        mcolMargin.Remove(sAccountName)
        mcolEquity.Remove(sAccountName)
        mcolBuyingPower.Remove(sAccountName)
        mcolStartingBalance.Remove(sAccountName)
        mcolAllocation.Remove(sAccountName)
    End Sub

    '******************************************************************************
    ' Implementation of IOrderSupport.GetAccountName
    '******************************************************************************
    Private Function IOrderSupport_GetAccountName(ByVal nIndex As Integer) As String Implements IOrderSupport.GetAccountName
        ' Indexes follow the order of AddAccountSupport calls; an index outside 0 to
        ' NumSupportedAccounts - 1 makes List.Item throw ArgumentOutOfRangeException.
        Return (mlistAccounts.Item(nIndex))
    End Function

    '******************************************************************************
    ' Implementation of IOrderSupport.GetAccountNames
    '******************************************************************************
    Private Function IOrderSupport_GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IOrderSupport.GetAccountNames
        ' With no accounts the function falls through, returning 0 (the Integer default) and
        ' leaving asAccountNames as the caller passed it. Otherwise the array is reallocated to
        ' exactly Count elements, e.g. three accounts give indexes 0 to 2, filled in index order,
        ' and the count is returned.
        If (mlistAccounts.Count > 0) Then
            ReDim asAccountNames(0 To mlistAccounts.Count - 1)
            mlistAccounts.CopyTo(asAccountNames)
            Return (mlistAccounts.Count)
        End If
    End Function

    '******************************************************************************
    ' Implementation of GetAccountSupport
    '******************************************************************************
    Private Sub IOrderSupport_GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, _
        ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
        ByRef dStartingBalance As Double, ByRef dAllocated As Double) _
        Implements IOrderSupport.GetAccountSupport
        ' For an unknown account the ByRef outputs keep whatever values the caller passed in, so a
        ' miss looks like real figures unless the caller checks IsAccountSupported first.
        If (mlistAccounts.Contains(sAccountName) = True) Then
            dMargin = mcolMargin.Item(sAccountName)
            dCurrentEquity = mcolEquity.Item(sAccountName)
            dCurrentBuyingPower = mcolBuyingPower.Item(sAccountName)
            dStartingBalance = mcolStartingBalance.Item(sAccountName)
            dAllocated = mcolAllocation.Item(sAccountName)
        End If
    End Sub

    '******************************************************************************
    ' Implementation of GetAccountSupportByIndex
    '******************************************************************************
    Private Sub IOrderSupport_GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, _
        ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
        ByRef dStartingBalance As Double, ByRef dAllocated As Double) _
        Implements IOrderSupport.GetAccountSupportByIndex

        ' Only the upper bound is tested here: with three accounts, an index of 3 leaves the
        ' outputs unchanged, while a negative index reaches List.Item and throws.
        If (mlistAccounts.Count - 1 >= nIndex) Then
            Dim sAccountName As String
            sAccountName = mlistAccounts.Item(nIndex)
            dMargin = mcolMargin.Item(sAccountName)
            dCurrentEquity = mcolEquity.Item(sAccountName)
            dCurrentBuyingPower = mcolBuyingPower.Item(sAccountName)
            dStartingBalance = mcolStartingBalance.Item(sAccountName)
            dAllocated = mcolAllocation.Item(sAccountName)
        End If
    End Sub

    '******************************************************************************
    ' Implementation of IsAccountSupported
    '******************************************************************************
    Private Function IOrderSupport_IsAccountSupported(ByVal sAccountName As String) As Boolean _
        Implements IOrderSupport.IsAccountSupported
        Return (mlistAccounts.Contains(sAccountName))
    End Function

    '******************************************************************************
    ' Implementation of IsEasyToBorrow
    '******************************************************************************
    Private Function IOrderSupport_IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) _
        As Boolean Implements IOrderSupport.IsEasyToBorrow

        Select Case (nSymbolType)

            Case enuSymbolType.enuSymbolTypeStock
                ' An empty list means no easy-to-borrow data was loaded, and every stock then
                ' counts as easy to borrow. Once any symbol is added, only listed symbols pass:
                ' with a one-symbol list, that symbol gives True and every other stock gives
                ' False. Contains matches case-sensitively.
                If (mlistStocksEasyToBorrow.Count = 0) Then
                    Return (True)
                ElseIf (mlistStocksEasyToBorrow.Contains(sSymbol) = True) Then
                    Return (True)
                Else
                    Return (False)
                End If

            ' Every symbol type other than stock answers False, whatever the list holds.
            Case Else
                Return (False)

        End Select
    End Function

    '******************************************************************************
    ' Implementation of AddOrderTypeSupport
    '******************************************************************************
    Private Sub IOrderSupport_AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, _
        ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, _
        ByVal bAllowTimeTrigger As Boolean) _
        Implements IOrderSupport.AddOrderTypeSupport

        Dim oOrderSupportInfo As COrderSupportInfo

        ' The COrderSupportInfo for a symbol type is created on its first registration, so
        ' SymbolTypeSupported turns True from this call on.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            oOrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
        Else
            oOrderSupportInfo = New COrderSupportInfo
            mcolOrderSupportInfo.Add(nSymbolType, oOrderSupportInfo)
        End If

        ' An order type already registered for this symbol type is left as it was. The first
        ' call's actions, routes, TIFs and trigger flag win, and a later call with different
        ' arrays has no effect unless RemoveOrderTypeSupport runs first. Adding all four
        ' dictionary entries together keeps them in step with OrderTypes.
        If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = False) Then
            oOrderSupportInfo.OrderTypes.Add(nOrderType)
            oOrderSupportInfo.OrderActions.Add(nOrderType, anOrderActions)
            oOrderSupportInfo.OrderRoutes.Add(nOrderType, asOrderRoutes)
            oOrderSupportInfo.OrderTIFs.Add(nOrderType, anOrderTIFs)
            oOrderSupportInfo.OrderTimeTrigger.Add(nOrderType, bAllowTimeTrigger)
        End If
    End Sub

    '******************************************************************************
    ' Implementation of RemoveOrderTypeSupport
    '******************************************************************************
    Private Sub IOrderSupport_RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType) _
        Implements IOrderSupport.RemoveOrderTypeSupport

        ' Unknown symbol types and unknown order types are ignored without error.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)

            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                ' List.Remove shifts later order types down, so indexes used with GetOrderType and
                ' GetOrderTypeSupportByIndex change after a removal.
                oOrderSupportInfo.OrderTypes.Remove(nOrderType)
                oOrderSupportInfo.OrderActions.Remove(nOrderType)
                oOrderSupportInfo.OrderRoutes.Remove(nOrderType)
                oOrderSupportInfo.OrderTIFs.Remove(nOrderType)
                oOrderSupportInfo.OrderTimeTrigger.Remove(nOrderType)
            End If

            ' Dropping the symbol type when its last order type goes makes SymbolTypeSupported
            ' report False and the Item property give -1 rather than 0.
            If (oOrderSupportInfo.OrderTypes.Count <= 0) Then
                mcolOrderSupportInfo.Remove(nSymbolType)
            End If
        End If
    End Sub

    '******************************************************************************
    ' Implementation of IsOrderTypeSupported
    '******************************************************************************
    Private Function IOrderSupport_IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType) _
        As Boolean Implements IOrderSupport.IsOrderTypeSupported

        ' False when the symbol type was never registered or all of its order types were removed.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            Return (oOrderSupportInfo.OrderTypes.Contains(nOrderType))
        End If
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of IsOrderActionSupported
    '******************************************************************************
    Private Function IOrderSupport_IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType, _
        ByVal nOrderAction As IOrder.enuOrderAction) _
        As Boolean Implements IOrderSupport.IsOrderActionSupported

        ' The symbol type and the order type must both be registered; the action then has to
        ' appear in the array given to AddOrderTypeSupport, found by Array.IndexOf using enum
        ' equality.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            Dim anOrderActions() As IOrder.enuOrderAction

            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
                Return (Array.IndexOf(anOrderActions, nOrderAction) >= 0)
            End If
        End If
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of IsOrderRouteSupported
    '******************************************************************************
    Private Function IOrderSupport_IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType, _
        ByVal sOrderRoute As String) _
        As Boolean Implements IOrderSupport.IsOrderRouteSupported

        ' Route matching uses Array.IndexOf on strings, so it is exact and case-sensitive; a route
        ' differing only in letter case counts as unsupported.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            Dim asOrderRoutes() As String

            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
                Return (Array.IndexOf(asOrderRoutes, sOrderRoute) >= 0)
            End If
        End If
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of IsOrderTIFSupported
    '******************************************************************************
    Private Function IOrderSupport_IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType, _
        ByVal nOrderTIF As IOrder.enuTimeInForce) _
        As Boolean Implements IOrderSupport.IsOrderTIFSupported

        ' Uses the same two-level lookup as the action check, against the TIF array registered for
        ' the order type.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            Dim anOrderTIFs() As IOrder.enuTimeInForce

            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
                Return (Array.IndexOf(anOrderTIFs, nOrderTIF) >= 0)
            End If
        End If
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of IsTimeTriggerSupported
    '******************************************************************************
    Private Function IOrderSupport_IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType) _
        As Boolean Implements IOrderSupport.IsTimeTriggerSupported

        ' An unregistered symbol type or order type answers False, the same as a registered order
        ' type whose flag was False.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)

            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                Return (oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType))
            End If
        End If
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of IsOptionsTypeCondition
    '******************************************************************************
    Private Function IOrderSupport_IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, _
        ByVal oCondition As ITradeCondition) _
        As Boolean Implements IOrderSupport.IsOptionTypeCondition
        ' Every non-option symbol type passes. For options, a condition passes when it has no
        ' stop, when its virtual type is enuVBA, or when its stop name matches one of the names
        ' listed below.
        If (nSymbolType <> enuSymbolType.enuSymbolTypeOption) Then Return (True)

        ' The stop test comes before any read of StopInfo, so a condition without a stop is
        ' accepted without touching StopInfo.
        If (oCondition.Stop Is Nothing) Then Return (True)

        If (oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA) Then Return (True)

        ' StrComp with CompareMethod.Text ignores letter case, but the whole name must otherwise
        ' match exactly; a name with extra text or spacing falls through.
        If (StrComp(oCondition.StopInfo.sName, "Position Fixed Loss Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Position Fixed Profit Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Simple Position Trailing Profit Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Position Trailing Profit Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Position Expiration Exit", CompareMethod.Text) = 0) Then Return (True)

        If (StrComp(oCondition.StopInfo.sName, "Above Price Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Below Price Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Up Trailing Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "Down Trailing Stop", CompareMethod.Text) = 0) Then Return (True)
        If (StrComp(oCondition.StopInfo.sName, "N-Bar", CompareMethod.Text) = 0) Then Return (True)

        If (StrComp(oCondition.StopInfo.sName, "Trade Session Boundary Stop", CompareMethod.Text) = 0) Then Return (True)

        ' Any other stop name on an option condition is rejected.
        Return (False)
    End Function

    '******************************************************************************
    ' Implementation of GetOrderType
    '******************************************************************************
    Private Function IOrderSupport_GetOrderType(ByVal nSymbolType As enuSymbolType, _
        ByVal nIndex As Integer) _
        As IOrder.enuOrderType Implements IOrderSupport.GetOrderType

        ' An unregistered symbol type gives enuNoOrder. For a registered one, an index outside 0
        ' to Item(nSymbolType) - 1 makes List.Item throw.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            Return (oOrderSupportInfo.OrderTypes.Item(nIndex))
        End If
        Return (IOrder.enuOrderType.enuNoOrder)
    End Function

    '******************************************************************************
    ' Implementation of GetOrderTypes
    '******************************************************************************
    Private Function IOrderSupport_GetOrderTypes(ByVal nSymbolType As enuSymbolType, _
        ByRef anOrderTypes() As IOrder.enuOrderType) As Integer Implements IOrderSupport.GetOrderTypes

        ' Returns a copy made by ToArray, so changes to the returned array do not alter the
        ' registry. An unregistered symbol type gives -1 and leaves anOrderTypes as passed. A
        ' registered type always returns at least 1, because RemoveOrderTypeSupport drops a symbol
        ' type with no order types left.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            anOrderTypes = oOrderSupportInfo.OrderTypes.ToArray
            Return (oOrderSupportInfo.OrderTypes.Count)
        End If
        Return (-1)
    End Function

    '******************************************************************************
    ' Implementation of IOrderSupport.GetOrderTypeSupport
    '******************************************************************************
    Private Sub IOrderSupport_GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
        ByVal nOrderType As IOrder.enuOrderType, _
        ByRef anOrderActions() As IOrder.enuOrderAction, _
        ByRef asOrderRoutes() As String, _
        ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
        ByRef bAllowTimeTrigger As Boolean) _
        Implements IOrderSupport.GetOrderTypeSupport

        ' On a miss at either level all four ByRef outputs keep the caller's values. On a hit, the
        ' arrays handed back are the same references stored by AddOrderTypeSupport, so writing
        ' into them changes later Is... answers.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)

            If (oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True) Then
                anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
                asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
                anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
                bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger(nOrderType)
            End If
        End If
    End Sub

    '******************************************************************************
    ' Implementation of IOrderSupport.GetOrderTypeSupportByIndex
    '******************************************************************************
    Private Sub IOrderSupport_GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, _
        ByVal nIndex As Integer, _
        ByRef anOrderActions() As IOrder.enuOrderAction, _
        ByRef asOrderRoutes() As String, _
        ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
        ByRef bAllowTimeTrigger As Boolean) _
        Implements IOrderSupport.GetOrderTypeSupportByIndex

        ' Unlike GetOrderTypeSupport, the order type comes from its position in OrderTypes. An
        ' unregistered symbol type leaves the outputs untouched, but the index itself is not
        ' checked here, so a value outside the registered range throws from List.Item.
        If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
            Dim oOrderSupportInfo As COrderSupportInfo
            Dim nOrderType As IOrder.enuOrderType

            oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
            nOrderType = oOrderSupportInfo.OrderTypes.Item(nIndex)
            anOrderActions = oOrderSupportInfo.OrderActions.Item(nOrderType)
            asOrderRoutes = oOrderSupportInfo.OrderRoutes.Item(nOrderType)
            anOrderTIFs = oOrderSupportInfo.OrderTIFs.Item(nOrderType)
            bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger.Item(nOrderType)
        End If
    End Sub

    '******************************************************************************
    ' Implementation of IOrderSupport.SymbolTypeSupported
    '******************************************************************************
    Private Function IOrderSupport_SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderSupport.SymbolTypeSupported
        ' True from the first AddOrderTypeSupport for the type until its last order type is
        ' removed.
        Return (mcolOrderSupportInfo.ContainsKey(nSymbolType))
    End Function

    '******************************************************************************
    ' Implementation of NumSupportedAccounts
    '******************************************************************************
    Private ReadOnly Property IOrderSupport_NumSupportedAccounts() As Integer Implements IOrderSupport.NumSupportedAccounts
        Get
            ' Also the exclusive upper bound for the index-based account methods.
            Return (mlistAccounts.Count)
        End Get
    End Property

    '******************************************************************************
    ' Implementation of Item()
    '******************************************************************************
    Private ReadOnly Property IOrderSupport_Item(ByVal nSymbolType As enuSymbolType) As Integer Implements IOrderSupport.Item
        Get
            ' Gives the number of registered order types, which is the valid index range for
            ' GetOrderType and GetOrderTypeSupportByIndex, or -1 for an unregistered symbol type.
            If (mcolOrderSupportInfo.ContainsKey(nSymbolType) = True) Then
                Dim oOrderSupportInfo As COrderSupportInfo
                oOrderSupportInfo = CType(mcolOrderSupportInfo.Item(nSymbolType), COrderSupportInfo)
                Return (oOrderSupportInfo.OrderTypes.Count)
            End If
            Return (-1)
        End Get
    End Property

    Private Property IOrderSupport_Broker() As String Implements IOrderSupport.Broker
        Get
            Return (msBroker)
        End Get
        Set(ByVal sBroker As String)
            msBroker = sBroker
        End Set
    End Property

    '******************************************************************************
    ' Implementation of Default Route property
    '******************************************************************************
    Private Property IOrderSupport_DefaultRoute() As String _
        Implements IOrderSupport.DefaultRoute
        Get
            Return (msDefaultRoute)
        End Get
        Set(ByVal sDefaultRoute As String)
            msDefaultRoute = sDefaultRoute
        End Set
    End Property

    Private Property IOrderSupport_PaperBased() As Boolean Implements IOrderSupport.PaperBased
        Get
            Return (mbPaperBased)
        End Get
        Set(ByVal bPaperBased As Boolean)
            mbPaperBased = bPaperBased
        End Set
    End Property

    '******************************************************************************
    ' Implementation of IOrderSupport.AllorNone
    '******************************************************************************
    Private Property IOrderSupport_AllorNone() As Boolean Implements IOrderSupport.AllorNone
        Get
            Return (mbAllorNone)
        End Get
        Set(ByVal bAllorNone As Boolean)
            mbAllorNone = bAllorNone
        End Set
    End Property

    ''' <summary>
    ''' Stored as given with no range enforced here, so zero or negative values pass through
    ''' unchanged.
    ''' </summary>
    Private Property IOrderSupport_MaxLeverage() As Single Implements IOrderSupport.MaxLeverage
        Get
            Return (mfMaxLeverage)
        End Get
        Set(ByVal fMaxLeverage As Single)
            mfMaxLeverage = fMaxLeverage
        End Set
    End Property

End Class
