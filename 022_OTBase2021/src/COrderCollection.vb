Option Strict On

Imports System.Threading

''' <summary>
''' Keeps current orders keyed by order number under one ReaderWriterLockSlim. Many readers can
''' query at once, while adds, removes and replacements run alone. Inheriting MarshalByRefObject
''' lets callers in another AppDomain use it through a proxy rather than a copy.
''' </summary>
Public Class COrderCollection
    Inherits MarshalByRefObject
    Implements IOrderCollection

    '-- collection of orders by order number
    Private mcolOrders As Dictionary(Of String, IOrder)

    '-- thread lock
    Private moOrdersLock As ReaderWriterLockSlim

    Public Sub New()
        mcolOrders = New Dictionary(Of String, IOrder)
        moOrdersLock = New ReaderWriterLockSlim
    End Sub

#Region "Add/Edit/Remove/Find Methods"

    '***************************************************
    'Name: AddOrder
    '
    'Inputs:
    '   ByVal sOrderNumber As String
    '   ByVal oOrder As IOrder
    'Returns:
    'Description:
    '   Adds an order to the collection.
    'Revisions:
    '***************************************************
    Private Sub AddOrder(ByVal sOrderNumber As String, _
                         ByVal oOrder As IOrder) Implements IOrderCollection.AddOrder

        ' Order numbers are dictionary keys under the default comparer, so they match
        ' case-sensitively. The finders below match their fields with StrComp text comparison,
        ' which ignores case.
        moOrdersLock.EnterWriteLock()
        Try
            ' A duplicate order number is ignored and the order already stored is kept. Use Item
            ' to replace an existing order.
            If mcolOrders.ContainsKey(sOrderNumber) = False Then
                mcolOrders.Add(sOrderNumber, oOrder)
            End If

        Finally
            moOrdersLock.ExitWriteLock()
        End Try

    End Sub

    '***************************************************
    'Name: ClearOrders
    'Inputs:
    '   none
    'Returns:
    'Description:
    '   Clears out the collection of orders.
    'Revisions:
    '***************************************************
    Private Sub ClearOrders() Implements IOrderCollection.ClearOrders

        moOrdersLock.EnterWriteLock()
        Try
            mcolOrders.Clear()

        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    '***************************************************
    'Name: ContainsOrder
    'Inputs:
    '   sOrderNumber - String
    'Returns: Boolean
    'Description:
    '   Returns True if order number is in the collection.
    'Revisions:
    '***************************************************
    Private Function ContainsOrder(ByVal sOrderNumber As String) As Boolean _
        Implements IOrderCollection.ContainsOrder

        ' A Nothing order number makes ContainsKey throw. The Finally still releases the read
        ' lock.
        moOrdersLock.EnterReadLock()
        Try
            Return mcolOrders.ContainsKey(sOrderNumber)

        Finally
            moOrdersLock.ExitReadLock()
        End Try

    End Function

    '***************************************************
    'Name: ContainsOrders
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    'Returns: Boolean
    'Description:
    '   Returns True if there are orders for a symbol.
    'Revisions:
    '***************************************************
    Private Function ContainsOrders(ByVal sAccountName As String, _
                         ByVal sSymbol As String, _
                         ByVal sCountry As String, _
                         ByVal sExchange As String, _
                         ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrders

        moOrdersLock.EnterReadLock()
        Dim listOrders As IEnumerable(Of IOrder)
        Try
            ' ToList runs the query while the read lock is held. A deferred query would enumerate
            ' the dictionary after the lock is released and could fail if another thread writes
            ' meanwhile. StrComp with CompareMethod.Text ignores case and treats Nothing and an
            ' empty string as equal.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.SymbolType = nSymbolType _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        ' True when at least one order matches all five fields.
        Return listOrders IsNot Nothing AndAlso listOrders.Count > 0

    End Function

    '***************************************************
    'Name: ContainsOrdersByUnderlyer
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    'Returns: Boolean
    'Description:
    '   Finds the orders for an underlyer.
    'Revisions:
    '***************************************************
    Private Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                                        ByVal sSymbol As String, _
                                        ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrdersByUnderlyer

        moOrdersLock.EnterReadLock()
        Dim listOrders As IEnumerable(Of IOrder)
        Try
            ' Same match as ContainsOrders, but against the underlyer fields of each order rather
            ' than its own symbol fields.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.UnderlyerSymbolType = nSymbolType _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        Return listOrders IsNot Nothing AndAlso listOrders.Count > 0

    End Function

    '***************************************************
    'Name: OrdersByAccount
    'Inputs:
    '   ByVal sAccountName As String
    'Returns: List(Of IOrder)
    'Description:
    'Revisions:
    '***************************************************
    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderCollection.OrdersByAccount

        Dim listOrders As IEnumerable(Of IOrder)
        ' A new list is always returned, so callers can change it without touching the collection.
        ' The orders in it are the same objects the collection holds.
        Dim listReturn As New List(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        ' An account with no orders gives an empty list, never Nothing.
        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            listReturn.AddRange(listOrders)
        End If

        Return listReturn

    End Function

    '***************************************************
    'Name: OrderByToken
    'Inputs:
    '   ByVal sOrderToken As String
    'Returns: IOrder
    'Description:
    'Revisions:
    '***************************************************
    Private Function OrderByToken(ByVal sOrderToken As String) As IOrder Implements IOrderCollection.OrderByToken

        Dim listOrders As IEnumerable(Of IOrder)

        moOrdersLock.EnterReadLock()
        Try
            ' Tokens are not keys, so this is a scan of every order. If more than one order
            ' carries the token, which one comes first depends on dictionary enumeration order.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.Token, sOrderToken, CompareMethod.Text) = 0 _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            Return listOrders(0)
        Else
            Return Nothing
        End If

    End Function

    '***************************************************
    'Name: RemoveOrder
    'Inputs:
    '   ByVal sOrderNumber As String
    'Returns:
    'Description:
    '   Removes an order from the collection
    'Revisions:
    '***************************************************
    Private Sub RemoveOrder(ByVal sOrderNumber As String) Implements IOrderCollection.RemoveOrder

        moOrdersLock.EnterWriteLock()
        Try
            ' Removing an unknown order number does nothing.
            If mcolOrders.ContainsKey(sOrderNumber) Then
                mcolOrders.Remove(sOrderNumber)
            End If

        Finally
            moOrdersLock.ExitWriteLock()
        End Try
    End Sub

    '***************************************************
    'Name: OrdersBySymbol
    '
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    'Returns: List(Of IOrder)
    'Description:
    'Revisions:
    '***************************************************
    Private Function OrdersBySymbol(ByVal sAccountName As String, _
                                    ByVal sSymbol As String, _
                                    ByVal sCountry As String, _
                                    ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol

        Dim listOrders As IEnumerable(Of IOrder)
        Dim listReturn As New List(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            ' An order must match all five fields: account, symbol, country, exchange and symbol
            ' type.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.SymbolType = nSymbolType _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            listReturn.AddRange(listOrders)
        End If

        Return listReturn


    End Function

    '***************************************************
    'Name: OrdersBySymbol (overload)
    '
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    'Returns: List(Of IOrder)
    'Description:
    'Revisions:
    '***************************************************
    Private Function OrdersBySymbol(ByVal sAccountName As String, _
                                    ByVal sSymbol As String, _
                                    ByVal sCountry As String) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol

        Dim listOrders As IEnumerable(Of IOrder)
        Dim listReturn As New List(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            ' This overload leaves out exchange and symbol type. It returns orders for the symbol
            ' on every exchange and of every type within the country.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            listReturn.AddRange(listOrders)
        End If

        Return listReturn


    End Function

    '***************************************************
    'Name: OrdersByUnderlyer
    '
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    'Returns: List(Of IOrder)
    'Description:
    'Revisions:
    '***************************************************
    Private Function OrdersByUnderlyer(ByVal sAccountName As String, _
                        ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersByUnderlyer

        Dim listOrders As IEnumerable(Of IOrder)
        Dim listReturn As New List(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.UnderlyerSymbolType = nSymbolType _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            listReturn.AddRange(listOrders)
        End If

        Return listReturn

    End Function

    '***************************************************
    'Name: ExecutedOrdersByUnderlyer
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    '   ByVal dStartDate As Date
    'Returns: List(Of IOrder)
    'Description:
    'Revisions:
    '***************************************************
    Private Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, _
                                        ByVal sSymbol As String, _
                                        ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nSymbolType As enuSymbolType, _
                                        ByVal dStartDate As Date) As List(Of IOrder) Implements IOrderCollection.ExecutedOrdersByUnderlyer

        Dim listOrders As IEnumerable(Of IOrder)
        Dim listReturn As New List(Of IOrder)
        moOrdersLock.EnterReadLock()
        Try
            ' ExecutionDate is compared inclusively as a full Date. A start date at midnight keeps
            ' orders executed later that same day. Only orders whose OrderEvent is
            ' enuOrderExecuted are kept, even when their date is after the start.
            listOrders = (From IOrder In mcolOrders.Values _
                          Where StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.UnderlyerSymbolType = nSymbolType AndAlso _
                                IOrder.ExecutionDate >= dStartDate AndAlso _
                                IOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted _
                          Select IOrder).ToList()

        Finally
            moOrdersLock.ExitReadLock()
        End Try

        If listOrders IsNot Nothing AndAlso listOrders.Count > 0 Then
            listReturn.AddRange(listOrders)
        End If

        Return listReturn


    End Function

    '***************************************************
    'Name: OrdersVB6
    'Inputs:
    '   ByVal sAccountName As String
    '   ByVal sSymbol As String
    '   ByVal sCountry As String
    '   ByVal sExchange As String
    '   ByVal nSymbolType As enuSymbolType
    '   ByRef aoOrders() As IOrder
    'Returns: Integer
    'Description: Retained for Compatibilty with VB6 TradeBlotter
    'Revisions:
    '***************************************************
    Private Function OrdersVB6(ByVal sAccountName As String, _
                       ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByRef aoOrders() As IOrder) As Integer Implements IOrderCollection.OrdersVB6

        'used by original trade blotter
        Dim listOrders As List(Of IOrder) = OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        Dim nNumOrders As Integer

        ' When nothing matches, aoOrders is left as the caller passed it and 0 is returned.
        ' Otherwise it is replaced with a zero-based array of exactly Count elements.
        If listOrders.Count > 0 Then
            ReDim aoOrders(0 To listOrders.Count - 1)

            listOrders.CopyTo(aoOrders)

            ' Equals listOrders.Count.
            nNumOrders = aoOrders.Length
        End If

        Return nNumOrders

    End Function

    '***************************************************
    'Name: GetSymbols
    'Inputs:
    '   ByVal sAccountName As String
    '   ByRef asSymbols() As String
    '   ByRef asCountries() As String
    '   ByRef asExchanges() As String
    '   ByRef anSymbolTypes() As enuSymbolType
    'Returns: Integer
    'Description:
    'Revisions:
    '***************************************************
    Private Function GetSymbols(ByVal sAccountName As String, _
                                ByRef asSymbols() As String, _
                                ByRef asCountries() As String, _
                                ByRef asExchanges() As String, _
                                ByRef anSymbolTypes() As enuSymbolType) As Integer _
                                 Implements IOrderCollection.GetSymbols

        Dim oSymbols As New Collections.Specialized.StringCollection
        ' OrdersByAccount returns a copy taken under the read lock. This loop runs without the
        ' lock and sees no later changes.
        Dim listOrders As List(Of IOrder) = OrdersByAccount(sAccountName)
        Dim oOrder As IOrder
        Dim nNumSymbols As Integer = 0

        For Each oOrder In listOrders
            ' Symbols are told apart by Symbol alone, case-sensitively through
            ' StringCollection.Contains. The first order seen for a symbol supplies its country,
            ' exchange and type.
            If oSymbols.Contains(oOrder.Symbol) = False Then
                ' The four arrays grow together by one per new symbol, so index i describes the
                ' same symbol in each. For example, orders for X, Y, X leave each array two long
                ' and return 2.
                ReDim Preserve asSymbols(0 To nNumSymbols)
                ReDim Preserve asCountries(0 To nNumSymbols)
                ReDim Preserve asExchanges(0 To nNumSymbols)
                ReDim Preserve anSymbolTypes(0 To nNumSymbols)

                With oOrder
                    asSymbols(nNumSymbols) = .Symbol
                    asCountries(nNumSymbols) = .Country
                    asExchanges(nNumSymbols) = .Exchange
                    anSymbolTypes(nNumSymbols) = .SymbolType

                    nNumSymbols += 1

                    oSymbols.Add(.Symbol)
                End With
            End If
        Next oOrder

        ' With no orders for the account, the arrays are left as passed and 0 is returned.
        Return nNumSymbols
    End Function

#End Region

#Region "Accessors/Public Methods"

    '***************************************************
    'Name: Item (Default Accessor)
    '
    'Inputs:
    '   ByVal sOrderNumber As String
    'Returns: IOrder
    'Description:  Retrieves/saves an order from/to the collection.
    'Revisions:
    '***************************************************
    Private Property Item(ByVal sOrderNumber As String) As IOrder _
        Implements IOrderCollection.Order

        Get
            moOrdersLock.EnterReadLock()
            Try
                ' An unknown order number reads as Nothing rather than throwing.
                If mcolOrders.ContainsKey(sOrderNumber) Then
                    Return mcolOrders.Item(sOrderNumber)
                Else
                    Return Nothing
                End If

            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As IOrder)
            moOrdersLock.EnterWriteLock()
            Try
                ' Setting an unknown order number is ignored. New orders must go through AddOrder.
                If mcolOrders.ContainsKey(sOrderNumber) Then
                    mcolOrders.Item(sOrderNumber) = value
                End If

            Finally
                moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    '***************************************************
    'Name: NumOrders
    '
    'Inputs:
    'Returns: Integer
    'Description: Returns the number of orders in the collection.
    'Revisions:
    '***************************************************
    Private ReadOnly Property NumOrders() As Integer _
        Implements IOrderCollection.NumOrders

        Get
            moOrdersLock.EnterReadLock()
            Try
                Return mcolOrders.Count
            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property

    '***************************************************
    'Name: Orders
    'Inputs:
    'Returns: List(Of IOrder)
    'Description: Returns a list of orders.
    'Revisions:
    '***************************************************
    Private ReadOnly Property Orders() As List(Of IOrder) Implements IOrderCollection.Orders
        Get
            Dim listOutput As New List(Of IOrder)
            moOrdersLock.EnterReadLock()
            Try
                ' Snapshot of the values at call time, in dictionary enumeration order.
                If mcolOrders.Count > 0 Then
                    listOutput.AddRange(mcolOrders.Values)
                End If

            Finally
                moOrdersLock.ExitReadLock()
            End Try

            Return listOutput
        End Get
    End Property

#End Region

End Class
