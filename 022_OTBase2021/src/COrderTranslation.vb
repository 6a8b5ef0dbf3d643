' Translates a paper order type and time in force into the order type and time in force a given
' broker expects. AddTranslation stores a TypeBrokerOrder under the string from Key,
' GetTranslation reads it back, and ResetTranslations empties the table. Each body runs in a Try
' whose Catch applies only when modOTError.FilterNativeException accepts the exception;
' sNativeInfo, initialized empty, is passed to that filter and appended to the logged stack trace,
' after which the call returns normally.
Imports System.Runtime.InteropServices

Public Class COrderTranslation
    ''' <summary>
    ''' A non-generic SortedList keyed by Key strings; its values are boxed TypeBrokerOrder
    ''' structures.
    ''' </summary>
    Private mcolOrderTranslations As SortedList

    Public Sub New()
        mcolOrderTranslations = New SortedList
    End Sub

    Public Sub AddTranslation(ByVal sBroker As String, _
                                ByVal nPaperOrderType As IOrder.enuOrderType, _
                                ByVal nPaperTIF As IOrder.enuTimeInForce, _
                                ByVal nBrokerOrderType As IOrder.enuOrderType, _
                                ByVal nBrokerTIF As IOrder.enuTimeInForce)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sKey As String

            sKey = Key(sBroker, nPaperOrderType, nPaperTIF)
            ' The first translation for a key wins; a repeated add for the same broker, order type
            ' and time in force is ignored.
            If Not mcolOrderTranslations.Contains(sKey) Then
                Dim oOrder As TypeBrokerOrder
                With oOrder
                    .nBrokerOrderType = nBrokerOrderType
                    .nBrokerTIF = nBrokerTIF
                End With
                mcolOrderTranslations.Add(sKey, oOrder)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub GetTranslation(ByVal sBroker As String, _
                                ByVal nPaperOrderType As IOrder.enuOrderType, _
                                ByVal nPaperTIF As IOrder.enuTimeInForce, _
                                ByRef nBrokerOrderType As IOrder.enuOrderType, _
                                ByRef nBrokerTIF As IOrder.enuTimeInForce)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sKey As String

            sKey = Key(sBroker, nPaperOrderType, nPaperTIF)

            ' With no translation the ByRef outputs keep the caller's values, so a caller can
            ' pre-fill them as the fallback.
            If mcolOrderTranslations.Contains(sKey) Then
                ' Unboxing yields a copy of the stored structure.
                Dim oOrder As TypeBrokerOrder = mcolOrderTranslations(sKey)
                nBrokerOrderType = oOrder.nBrokerOrderType
                nBrokerTIF = oOrder.nBrokerTIF
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub ResetTranslations()
        Dim sNativeInfo As String = String.Empty

        Try
            mcolOrderTranslations.Clear()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Friend Function Key(ByVal sBroker As String, _
                         ByVal nPaperOrderType As IOrder.enuOrderType, _
                         ByVal nPaperTIF As IOrder.enuTimeInForce) As String

        ' Enum ToString gives member names, so the key is the broker, the order type name and the
        ' time in force name joined by "-"; the broker part compares case-sensitively.
        Return sBroker & "-" & nPaperOrderType.ToString & "-" & nPaperTIF.ToString

    End Function

    ''' <summary>
    ''' A value type, so a local declared without New is already usable and the stored copy is
    ''' independent of the local.
    ''' </summary>
    Private Structure TypeBrokerOrder
        Friend nBrokerOrderType As IOrder.enuOrderType
        Friend nBrokerTIF As IOrder.enuTimeInForce
    End Structure

End Class
