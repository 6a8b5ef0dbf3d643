' Keeps orders in a list in insertion order, addressed by position rather than by key, behind one
' reader-writer lock. Adds, removals, replacements and clears take the write lock. Lookups take
' the read lock and return either one stored order or a new list copied while the lock is held.
' Positions shift when an order is removed, so an index from AddOrder or IndexOfOrder holds only
' until the next removal or clear.
Imports System.Threading

Public Class COrderHistoryList
    Inherits System.MarshalByRefObject
    Implements IOrderHistoryList

    ''' <summary>
    ''' Unlike a keyed collection, the same order or order number may appear here more than once.
    ''' </summary>
    Private mlistOrders As List(Of IOrder)
    Private moOrdersLock As ReaderWriterLockSlim

#Region "IOrderHistory Interface"

    Private Sub ClearOrders() Implements IOrderHistoryList.ClearOrders
        Me.moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Clear()
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Sub
    ''' <summary>
    ''' The index is read under the same write lock as the add, so another thread's add cannot
    ''' change it before it is returned.
    ''' </summary>
    Private Function AddOrder(ByVal oHistOrder As IOrder) As Integer Implements IOrderHistoryList.AddOrder
        Me.moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Add(oHistOrder)
            Return mlistOrders.Count - 1
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Function
    ''' <summary>
    ''' An out-of-range index is ignored; a valid removal moves every later order down one place.
    ''' </summary>
    Private Sub RemoveOrderAt(ByVal nIndex As Integer) Implements IOrderHistoryList.RemoveOrderAt
        Me.moOrdersLock.EnterWriteLock()
        Try
            If Me.ValidIndex(nIndex) Then
                mlistOrders.RemoveAt(nIndex)
            End If
        Finally
            Me.moOrdersLock.ExitWriteLock()

        End Try
    End Sub
    ''' <summary>
    ''' Removes only the first entry equal to the given order; if none is found nothing changes.
    ''' </summary>
    Private Sub RemoveOrder(ByVal oHistOrder As IOrder) Implements IOrderHistoryList.RemoveOrder
        Me.moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Remove(oHistOrder)
        Finally
            Me.moOrdersLock.ExitWriteLock()
        End Try
    End Sub
    ''' <summary>
    ''' Gives -1 both when the list is empty and when the order is not in it.
    ''' </summary>
    Private Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer Implements IOrderHistoryList.IndexOfOrder
        Me.moOrdersLock.EnterReadLock()
        Try
            If Me.mlistOrders.Count > 0 Then
                Return mlistOrders.IndexOf(oOrderHist)
            End If
        Finally
            Me.moOrdersLock.ExitReadLock()
        End Try
        Return -1
    End Function
    ''' <summary>
    ''' Linear scan comparing order numbers without regard to case, returning the earliest-added
    ''' match. A Nothing or empty number returns Nothing without taking the lock, and the Return
    ''' inside Try still runs Finally, so the lock is released.
    ''' </summary>
    Private Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder Implements IOrderHistoryList.GetOrderByNumber

        If Not String.IsNullOrEmpty(sOrderNumber) Then

            Me.moOrdersLock.EnterReadLock()
            Try
                For Each oIOrder As IOrder In Me.mlistOrders
                    If StrComp(oIOrder.OrderNumber, sOrderNumber, CompareMethod.Text) = 0 Then
                        Return oIOrder
                    End If
                Next

            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try
        End If

        Return Nothing

    End Function

    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderHistoryList.OrdersByAccount
        Dim olstOrdersByAccount As List(Of IOrder)
        Dim olstReturnOrders As New List(Of IOrder)

        Me.moOrdersLock.EnterReadLock()
        Try

            olstOrdersByAccount = (From IOrder In Me.mlistOrders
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

    Private ReadOnly Property NumOrders() As Integer Implements IOrderHistoryList.NumOrders
        Get
            Me.moOrdersLock.EnterReadLock()
            Try
                Return mlistOrders.Count
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' An out-of-range index makes Get return Nothing and Set do nothing.
    ''' </summary>
    Private Property Item(ByVal nIndex As Integer) As IOrder Implements IOrderHistoryList.Item
        Get
            Me.moOrdersLock.EnterReadLock()
            Try
                If Me.ValidIndex(nIndex) Then
                    Return mlistOrders.Item(nIndex)
                Else
                    Return Nothing
                End If
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As IOrder)
            Me.moOrdersLock.EnterWriteLock()
            Try
                If Me.ValidIndex(nIndex) Then mlistOrders.Item(nIndex) = value

            Finally
                Me.moOrdersLock.ExitWriteLock()
            End Try


        End Set
    End Property
    Private ReadOnly Property Orders() As List(Of IOrder) Implements IOrderHistoryList.Orders
        Get

            Dim olstReturnOrders As New List(Of IOrder)

            Me.moOrdersLock.EnterReadLock()
            Try
                olstReturnOrders.AddRange(Me.mlistOrders)
            Finally
                Me.moOrdersLock.ExitReadLock()
            End Try

            Return olstReturnOrders

        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Takes no lock itself; the shown callers call it only while holding the read or write lock.
    ''' With three orders, indexes 0 through 2 are valid.
    ''' </summary>
    Private Function ValidIndex(ByVal nIndex As Integer) As Boolean

        ValidIndex = (Me.mlistOrders.Count > nIndex And nIndex >= 0)

    End Function

#End Region


End Class
