' Holds orders keyed by order number in a dictionary that one reader-writer lock guards, so many
' threads can query at once while adds, removals, replacements and clears each run alone. Every
' query takes the read lock only while it filters the dictionary values into a list, then builds a
' new list after releasing the lock, so callers get a list they may keep or change without holding
' the lock. The order objects inside these lists are the stored ones. Text filters compare without
' regard to case through StrComp. The array-filling helpers build on OrdersBySymbol and
' OrdersByAccount rather than reading the dictionary themselves.
Imports System.Threading

Public Class COrderCollection
    Inherits System.MarshalByRefObject
    Implements IOrderCollection


    ''' <summary>
    ''' Orders keyed by order number; every read or write of it in this class happens inside
    ''' moOrdersLock.
    ''' </summary>
    Private mcolOrders As Dictionary(Of String, IOrder)
    ''' <summary>
    ''' Guards mcolOrders; each method that enters it exits in a Finally block, so an exception
    ''' inside a query or update cannot leave the lock held.
    ''' </summary>
    Private moOrdersLock As ReaderWriterLockSlim

#Region "IOrderCollection Interface Implementation"

    ''' <summary>
    ''' Adds only when the number is new; a duplicate number is silently ignored and the first order
    ''' stays, so replacing an existing entry has to go through Item.
    ''' </summary>
    Private Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder) Implements IOrderCollection.AddOrder
        Me.moOrdersLock.EnterWriteLock()
        Try
            If Not Me.mcolOrders.ContainsKey(sOrderNumber) Then Me.mcolOrders.Add(sOrderNumber, oOrder)
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Sub
    Private Sub ClearOrders() Implements IOrderCollection.ClearOrders
        Me.moOrdersLock.EnterWriteLock()
        Try
            Me.mcolOrders.Clear()
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Sub
    ''' <summary>
    ''' Read-locked key lookup that uses the dictionary's own key comparison, not the
    ''' case-insensitive StrComp used by the filters below.
    ''' </summary>
    Private Function ContainsOrder(ByVal sOrderNumber As String) As Boolean Implements IOrderCollection.ContainsOrder
        Me.moOrdersLock.EnterReadLock()
        Try
            Return Me.mcolOrders.ContainsKey(sOrderNumber)
        Finally
            Me.moOrdersLock.ExitReadLock()

        End Try

    End Function
    ''' <summary>
    ''' True when at least one order matches account, symbol, country, exchange and symbol type
    ''' together; text matches ignore case, and StrComp treats Nothing as an empty string, so a
    ''' Nothing argument matches orders whose field is empty or Nothing.
    ''' </summary>
    Private Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrders

        Dim olstOrders As List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try
            ' ToList runs the query while the read lock is still held; a deferred query would
            ' instead enumerate the dictionary after the lock is released.
            olstOrders = (From IOrder In Me.mcolOrders.Values
                                  Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                      IOrder.SymbolType = nSymbolType)
                    Select IOrder).ToList

        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrders IsNot Nothing AndAlso olstOrders.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Same test as ContainsOrders but against each order's UnderlyerSymbol, UnderlyerCountry,
    ''' UnderlyerExchange and UnderlyerSymbolType instead of its own symbol fields.
    ''' </summary>
    Private Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOrderCollection.ContainsOrdersByUnderlyer
        Dim olstOrders As List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try
            olstOrders = (From IOrder In Me.mcolOrders.Values
                                  Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                      StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                      IOrder.UnderlyerSymbolType = nSymbolType)
                    Select IOrder).ToList

        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrders IsNot Nothing AndAlso olstOrders.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns every order whose account matches without regard to case; an unknown account gives
    ''' an empty list, never Nothing.
    ''' </summary>
    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderCollection.OrdersByAccount
        Dim olstOrdersByAccount As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try

            olstOrdersByAccount = (From IOrder In Me.mcolOrders.Values
                                  Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0)
                    Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrdersByAccount IsNot Nothing AndAlso olstOrdersByAccount.Count > 0 Then
            olstReturnOrders.AddRange(olstOrdersByAccount)
        End If

        Return olstReturnOrders
    End Function
    ''' <summary>
    ''' Finds an order by its Token rather than its key, so it scans all orders; if several share a
    ''' token, the first in dictionary enumeration order is returned, and Nothing if none match.
    ''' </summary>
    Private Function OrderByToken(ByVal sOrderToken As String) As IOrder Implements IOrderCollection.OrderByToken
        Dim olstOrders As List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try
            olstOrders = (From IOrder In Me.mcolOrders.Values
                          Where (StrComp(IOrder.Token, sOrderToken, CompareMethod.Text) = 0)
                    Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrders IsNot Nothing AndAlso olstOrders.Count > 0 Then
            Return olstOrders(0)
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Removing a number that is not present does nothing.
    ''' </summary>
    Private Sub RemoveOrder(ByVal sOrderNumber As String) Implements IOrderCollection.RemoveOrder
        Me.moOrdersLock.EnterWriteLock()
        Try
            If Me.mcolOrders.ContainsKey(sOrderNumber) = True Then
                Me.mcolOrders.Remove(sOrderNumber)
            End If
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Sub
    ''' <summary>
    ''' Full match on all five fields; OrdersVB6 relies on this overload.
    ''' </summary>
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Dim olstOrdersBySymbol As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try

            olstOrdersBySymbol = (From IOrder In Me.mcolOrders.Values
                    Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                        IOrder.SymbolType = nSymbolType)
                            Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrdersBySymbol IsNot Nothing AndAlso olstOrdersBySymbol.Count > 0 Then
            olstReturnOrders.AddRange(olstOrdersBySymbol)
        End If


        Return olstReturnOrders
    End Function
    ''' <summary>
    ''' Looser overload that skips exchange and symbol type, so orders for the same account, symbol
    ''' and country on any exchange and of any type all come back.
    ''' </summary>
    Private Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder) Implements IOrderCollection.OrdersBySymbol
        Dim olstOrdersBySymbol As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try

            olstOrdersBySymbol = (From IOrder In Me.mcolOrders.Values
                    Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.Country, sCountry, CompareMethod.Text) = 0)
                            Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrdersBySymbol IsNot Nothing AndAlso olstOrdersBySymbol.Count > 0 Then
            olstReturnOrders.AddRange(olstOrdersBySymbol)
        End If

        Return olstReturnOrders
    End Function
    ''' <summary>
    ''' Underlyer counterpart of the five-field OrdersBySymbol, matching the Underlyer fields
    ''' instead.
    ''' </summary>
    Private Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType) As List(Of IOrder) Implements IOrderCollection.OrdersByUnderlyer
        Dim olstOrdersByUnderlyer As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try

            olstOrdersByUnderlyer = (From IOrder In Me.mcolOrders.Values
                    Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                        StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                        IOrder.UnderlyerSymbolType = nSymbolType)
                            Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrdersByUnderlyer IsNot Nothing AndAlso olstOrdersByUnderlyer.Count > 0 Then
            olstReturnOrders.AddRange(olstOrdersByUnderlyer)
        End If


        Return olstReturnOrders
    End Function
    ''' <summary>
    ''' Narrows the underlyer filter to executed orders whose ExecutionDate is on or after
    ''' dStartDate; the test is inclusive and includes time of day, so a start of midnight keeps a
    ''' 09:30 execution that day while a start of 10:00 drops it.
    ''' </summary>
    Private Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder) Implements IOrderCollection.ExecutedOrdersByUnderlyer
        Dim olstOrders As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try
            olstOrders = (From IOrder In Me.mcolOrders.Values
                          Where (StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerSymbol, sSymbol, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerCountry, sCountry, CompareMethod.Text) = 0 AndAlso _
                                StrComp(IOrder.UnderlyerExchange, sExchange, CompareMethod.Text) = 0 AndAlso _
                                IOrder.UnderlyerSymbolType = nSymbolType AndAlso _
                                IOrder.ExecutionDate >= dStartDate AndAlso _
                                IOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted)
                            Select IOrder).ToList
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try

        If olstOrders IsNot Nothing AndAlso olstOrders.Count > 0 Then
            olstReturnOrders.AddRange(olstOrders)
        End If

        Return olstReturnOrders
    End Function
    ''' <summary>
    ''' Copies the five-field OrdersBySymbol result into a zero-based array for callers that need an
    ''' array plus count. With three matches aoOrders becomes 0 To 2 and 3 is returned. With none,
    ''' Return Nothing in an Integer function yields 0 and aoOrders is left as passed in.
    ''' </summary>
    Private Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer Implements IOrderCollection.OrdersVB6
        Dim olstOrders As List(Of IOrder)

        olstOrders = Me.OrdersBySymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        If olstOrders.Count > 0 Then
            ReDim aoOrders(0 To olstOrders.Count - 1)
            olstOrders.CopyTo(aoOrders)
            Return aoOrders.Length
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Fills four parallel arrays with one entry per distinct symbol in the account and returns the
    ''' entry count. Country, exchange and type come from the first order seen with that symbol.
    ''' Distinctness is by Symbol alone, and StringCollection.Contains compares with case, unlike
    ''' the StrComp filters. For example, orders for IBM, MSFT and IBM on another exchange give two
    ''' entries, and the second exchange is not recorded. With no orders, 0 is returned and the
    ''' arrays are untouched.
    ''' </summary>
    Private Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer Implements IOrderCollection.GetSymbols
        Dim colSymbols As New Specialized.StringCollection
        Dim lCount As Integer
        Dim olstOrders As List(Of IOrder)
        Dim oIOrder As IOrder

        olstOrders = Me.OrdersByAccount(sAccountName)
        For Each oIOrder In olstOrders
            If colSymbols.Contains(oIOrder.Symbol) = False Then
                ' Growing all four arrays together to 0 To lCount keeps their indexes aligned; any
                ' elements the caller's arrays had beyond that index are dropped.
                ReDim Preserve asSymbols(0 To lCount)
                ReDim Preserve asCountries(0 To lCount)
                ReDim Preserve asExchanges(0 To lCount)
                ReDim Preserve anSymbolTypes(0 To lCount)

                asSymbols(lCount) = oIOrder.Symbol
                asCountries(lCount) = oIOrder.Country
                asExchanges(lCount) = oIOrder.Exchange
                anSymbolTypes(lCount) = oIOrder.SymbolType

                lCount += 1
                colSymbols.Add(oIOrder.Symbol)
            End If
        Next
        Return lCount
    End Function

    ''' <summary>
    ''' Get returns Nothing for an unknown number. Set only replaces the order under a number
    ''' already present; an unknown number adds nothing, so new orders must go through AddOrder.
    ''' </summary>
    Private Property Item(ByVal sOrderNumber As String) As IOrder Implements IOrderCollection.Item
        Get
            Me.moOrdersLock.EnterReadLock()
            Try
                If mcolOrders.ContainsKey(sOrderNumber) = True Then
                    Return mcolOrders.Item(sOrderNumber)
                Else
                    Return Nothing
                End If
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal oIOrder As IOrder)
            Me.moOrdersLock.EnterWriteLock()
            Try
                If mcolOrders.ContainsKey(sOrderNumber) = True Then mcolOrders.Item(sOrderNumber) = oIOrder
            Finally
                Me.moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Snapshot of all stored orders copied under the read lock; an empty collection gives an empty
    ''' list.
    ''' </summary>
    Private ReadOnly Property Orders() As List(Of IOrder) Implements IOrderCollection.Orders
        Get
            Dim olstReturnOrders As New List(Of IOrder)

            Me.moOrdersLock.EnterReadLock()
            Try
                If Me.mcolOrders.Count > 0 Then
                    olstReturnOrders.AddRange(Me.mcolOrders.Values)
                End If
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try

            Return olstReturnOrders
        End Get
    End Property

    Private ReadOnly Property NumOrders() As Integer Implements IOrderCollection.NumOrders
        Get
            Me.moOrdersLock.EnterReadLock()
            Try
                Return Me.mcolOrders.Count
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property

#End Region


End Class
