' Maps a broker plus a paper order type and time in force to the order type and time in force that
' broker receives. AddTranslation fills a sorted list keyed by the text from Key, GetTranslation
' reads it, and ResetTranslations empties it, so translations have to be added before they can be
' looked up.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

'******************************************************************************
' COrderTranslation class
' Class used to translate paper based order and TIFs to broker
'******************************************************************************
Public Class COrderTranslation

    '******************************************************************************
    ' COrderTranslation Class
    '******************************************************************************
    Private Structure TypeBrokerOrder
        ''' <summary>
        ''' The value stored per key; as a structure it is boxed into the SortedList and comes back
        ''' as an unboxed copy on lookup.
        ''' </summary>
        Friend nBrokerOrderType As IOrder.enuOrderType
        Friend nBrokerTIF As IOrder.enuTimeInForce
    End Structure


    '******************************************************************************
    ' Class Data
    '******************************************************************************
    Private mcolOrderTranslations As SortedList


    '******************************************************************************
    ' Addtranslation Routine
    '******************************************************************************
    Public Sub AddTranslation(ByVal sBroker As String, _
        ByVal nPaperOrderType As IOrder.enuOrderType, _
        ByVal nPaperTIF As IOrder.enuTimeInForce, _
        ByVal nBrokerOrderType As IOrder.enuOrderType, _
        ByVal nBrokerTIF As IOrder.enuTimeInForce)


        Dim nBrokerOrder As TypeBrokerOrder
        Dim sKey As String
        Dim sStackTrace As String = String.Empty
        Try
            ' The first translation added for a broker, paper type and TIF wins; a later call with
            ' the same three values returns without replacing it.
            sKey = Key(sBroker, nPaperOrderType, nPaperTIF)
            If (mcolOrderTranslations.Contains(sKey) = True) Then Exit Sub
            nBrokerOrder.nBrokerOrderType = nBrokerOrderType
            nBrokerOrder.nBrokerTIF = nBrokerTIF
            mcolOrderTranslations.Add(sKey, nBrokerOrder)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            ' Only exceptions for which FilterNativeException returns True are logged here; any
            ' other exception propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    '******************************************************************************
    ' GetTranslation Function
    '******************************************************************************
    Public Sub GetTranslation(ByVal sBroker As String, _
        ByVal nPaperOrderType As IOrder.enuOrderType, _
        ByVal nPaperTIF As IOrder.enuTimeInForce, _
        ByRef nBrokerOrderType As IOrder.enuOrderType, _
        ByRef nBrokerTIF As IOrder.enuTimeInForce)


        Dim nBrokerOrder As TypeBrokerOrder
        Dim sKey As String
        Dim sStackTrace As String = String.Empty
        Try
            sKey = Key(sBroker, nPaperOrderType, nPaperTIF)
            ' With no matching translation both ByRef outputs keep the caller's values, so a
            ' caller that wants a fallback sets them, for example to the paper values, before
            ' calling.
            If (mcolOrderTranslations.Contains(sKey) = False) Then Exit Sub
            nBrokerOrder = CType(mcolOrderTranslations.Item(sKey), TypeBrokerOrder)
            nBrokerOrderType = nBrokerOrder.nBrokerOrderType
            nBrokerTIF = nBrokerOrder.nBrokerTIF

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    '******************************************************************************
    ' ResetTranslations Procedure
    '******************************************************************************
    Public Sub ResetTranslations()
        Dim sStackTrace As String = String.Empty
        Try
            mcolOrderTranslations.Clear()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    '******************************************************************************
    ' Key Function
    '******************************************************************************
    Friend Function Key(ByVal sBroker As String, _
            ByVal nPaperOrderType As IOrder.enuOrderType, _
            ByVal nPaperTIF As IOrder.enuTimeInForce) As String

        ' Enum ToString gives member names, so broker "B" yields "B-" followed by the order type
        ' name, "-" and the TIF name; the same three inputs always rebuild the same key.
        Return (sBroker & "-" & nPaperOrderType.ToString & "-" & nPaperTIF.ToString)
    End Function

End Class
