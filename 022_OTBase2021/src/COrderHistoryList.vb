Option Strict On

Imports System.Threading

''' <summary>
''' Keeps past orders in insertion order, addressed by position, under one ReaderWriterLockSlim.
''' Unlike COrderCollection, the same order or Nothing may appear more than once.
''' </summary>
Public Class COrderHistoryList
    Inherits MarshalByRefObject
    Implements IOrderHistoryList

    ' list of historical orders
    Private mlistOrders As List(Of IOrder)

    ' our thread locker
    Private moOrdersLock As ReaderWriterLockSlim

    Public Sub New()
        mlistOrders = New List(Of IOrder)
        moOrdersLock = New ReaderWriterLockSlim
    End Sub

#Region " Add/Remove Orders "

    '************************************************************************************
    'Description:   Removes all orders from the history list
    'Parameters:    none
    'Returns:       N/A
    'Modifications: 04/10/08 - Created
    'Notes:
    '************************************************************************************
    Private Sub ClearOrders() Implements IOrderHistoryList.ClearOrders

        moOrdersLock.EnterWriteLock()
        Try
            mlistOrders.Clear()
        Finally
            moOrdersLock.ExitWriteLock()
        End Try


    End Sub

    '***************************************************
    'Name: AddOrder
    'Inputs:
    '   ByVal oHistOrder As IOrder
    'Returns: Integer
    'Description: Adds an order to the collection
    'Revisions:
    '***************************************************
    Private Function AddOrder(ByVal oHistOrder As IOrder) As Integer Implements IOrderHistoryList.AddOrder

        moOrdersLock.EnterWriteLock()
        Try
            ' Appended at the end, so existing indexes stay valid. There is no duplicate check.
            mlistOrders.Add(oHistOrder)
            Return mlistOrders.Count - 1
        Finally
            moOrdersLock.ExitWriteLock()
        End Try

    End Function

    '***************************************************
    'Name: RemoveOrderAt
    'Inputs:
    '    ByVal nIndex As Integer
    'Returns: void
    'Description: Removes an order from the history collection by index
    'Revisions:
    '***************************************************
    Private Sub RemoveOrderAt(ByVal nIndex As Integer) Implements IOrderHistoryList.RemoveOrderAt

        moOrdersLock.EnterWriteLock()
        Try
            ' An out-of-range index is ignored. Removing shifts every later order down one
            ' position, so indexes held by callers may now point to a different order.
            If ValidIndex(nIndex) Then
                mlistOrders.RemoveAt(nIndex)
            End If
        Finally
            moOrdersLock.ExitWriteLock()
        End Try

    End Sub

    '***************************************************
    'Name: RemoveOrder
    'Inputs:
    '    ByVal oHistOrder As IOrder
    'Returns: void
    'Description: Removes an order from the history collection
    'Revisions:
    '***************************************************
    Private Sub RemoveOrder(ByVal oHistOrder As IOrder) Implements IOrderHistoryList.RemoveOrder

        moOrdersLock.EnterWriteLock()
        Try
            ' Removes only the first occurrence, found by Equals. An absent order is ignored.
            mlistOrders.Remove(oHistOrder)
        Finally
            moOrdersLock.ExitWriteLock()
        End Try

    End Sub

#End Region

#Region " Accessors/Query Methods "

    '***************************************************
    'Name: IndexOfOrder
    'Inputs:
    '    ByVal oOrderHist As IOrder
    'Returns: Integer
    'Description: Returns the index of an order
    'Revisions:
    '***************************************************
    Private Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer Implements IOrderHistoryList.IndexOfOrder

        moOrdersLock.EnterReadLock()
        Dim nIndex As Integer = -1

        Try
            ' Returns -1 when the list is empty or the order is absent, else the first matching
            ' position.
            If mlistOrders.Count > 0 Then
                nIndex = mlistOrders.IndexOf(oOrderHist)
            End If
        Finally
            moOrdersLock.ExitReadLock()
        End Try
        Return nIndex

    End Function

    '***************************************************
    'Name: GetOrderByNumber
    'Inputs: 
    '   ByVal sOrderNumber As String
    'Returns: IOrder
    'Description: Returns a history order by order number
    'Revisions:
    '***************************************************
    Private Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder Implements IOrderHistoryList.GetOrderByNumber

        ' Nothing or an empty number returns Nothing without taking the lock.
        If sOrderNumber IsNot Nothing AndAlso _
            sOrderNumber.Length > 0 Then

            moOrdersLock.EnterReadLock()
            Try
                For Each oOrder As IOrder In mlistOrders
                    ' Scans in list order, first match wins, ignoring case. The Return inside Try
                    ' still runs Finally and releases the lock.
                    If oOrder IsNot Nothing AndAlso StrComp(oOrder.OrderNumber, sOrderNumber, CompareMethod.Text) = 0 Then
                        Return oOrder
                    End If
                Next oOrder

            Finally
                moOrdersLock.ExitReadLock()
            End Try
        End If

        Return Nothing

    End Function

    '***************************************************
    'Name: OrdersByAccount
    'Inputs:
    '   ByVal sAccountName As String
    'Returns: List(Of IOrder)
    'Description: Returns orders for specific account
    'Revisions:
    '***************************************************
    Private Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder) Implements IOrderHistoryList.OrdersByAccount

        Dim listOrders As IEnumerable(Of IOrder)
        Dim listReturn As New List(Of IOrder)

        '-- find current histories
        moOrdersLock.EnterReadLock()
        Try
            ' ToList runs the query under the read lock, so the list is not enumerated after the
            ' lock is released.
            listOrders = (From IOrder In mlistOrders _
                        Where IOrder IsNot Nothing AndAlso StrComp(IOrder.AccountName, sAccountName, CompareMethod.Text) = 0 _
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
    'Name: NumOrders
    'Inputs:
    '   none
    'Returns: Integer
    'Description: Returns the number of orders in the list
    'Revisions:
    '***************************************************
    Private ReadOnly Property NumOrders() As Integer Implements IOrderHistoryList.NumOrders

        Get
            moOrdersLock.EnterReadLock()
            Try
                Return mlistOrders.Count
            Finally
                moOrdersLock.ExitReadLock()
            End Try

        End Get

    End Property

    '***************************************************
    'Name: Item (Default)
    'Inputs:
    '   ByVal nIndex As Integer
    'Returns: IOrder
    'Description: Retrieves/saves an order by index
    'Revisions:
    '***************************************************
    Private Property Item(ByVal nIndex As Integer) As IOrder Implements IOrderHistoryList.Order
        Get
            moOrdersLock.EnterReadLock()
            Try
                ' An out-of-range get returns Nothing, and an out-of-range set does nothing.
                If ValidIndex(nIndex) Then
                    Return mlistOrders.Item(nIndex)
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
                If ValidIndex(nIndex) Then
                    mlistOrders.Item(nIndex) = value
                End If
            Finally
                moOrdersLock.ExitWriteLock()
            End Try
        End Set
    End Property

    Private ReadOnly Property Orders As List(Of IOrder) Implements IOrderHistoryList.Orders
        Get
            Dim listOutput As New List(Of IOrder)
            moOrdersLock.EnterReadLock()
            Try
                ' Copy taken under the lock. Callers can change it without touching the history
                ' list.
                listOutput.AddRange(mlistOrders)

            Finally
                moOrdersLock.ExitReadLock()
            End Try

            Return listOutput
        End Get
    End Property

    '***************************************************
    'Name: ValidIndex
    'Inputs:
    '   ByVal nIndex As Integer
    'Returns: Boolean
    'Description:
    'Revisions:
    '***************************************************
    Private Function ValidIndex(ByVal nIndex As Integer) As Boolean
        ' Valid when 0 <= nIndex < Count; with three orders only 0, 1 and 2 pass. Callers hold the
        ' lock, so Count cannot change between this check and the access.
        Return mlistOrders.Count > nIndex _
            And nIndex >= 0
    End Function

#End Region

End Class
