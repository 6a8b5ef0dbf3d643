' Holds one trading order's data: symbol, option contract, prices, quantities, status and
' multi-leg details. Other code uses it through IOrder in four ways: CompareTo orders two orders
' field by field, Clone builds an independent copy, CopyProperties overwrites this order from
' another one, and ToBinary and FromBinary write and read it on a stream. The copy and binary
' paths touch the option contract only for option symbol types. All four process legs only when
' the multi-leg flag is set, and NumMultiLegs is kept as a count separate from the list, so the
' two must agree. ToBinary and FromBinary must keep exactly the same field order and widths,
' because the stream carries no field markers.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Deriving from MarshalByRefObject means that code across an application-domain or remoting
''' boundary works with a proxy to this object instead of a copy. Every IOrder member is declared
''' Private, so outside code reaches the order only through an IOrder reference. TimeLimit is the
''' one member that is also Friend.
''' </summary>
Public Class COrder
    Inherits MarshalByRefObject
    Implements IOrder

#Region "Private Member Variables"

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    ''' <summary>
    ''' Decides whether moOption is involved: Clone, CopyProperties, ToBinary and FromBinary handle
    ''' the option only when this equals enuSymbolTypeOption.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String
    Private msUnderlyerCountry As String
    Private msUnderlyerExchange As String
    Private mnUnderlyerSymbolType As enuSymbolType
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short

    ''' <summary>
    ''' For option orders, Clone and CopyProperties give the copy its own option object. For any
    ''' other symbol type the reference is shared with the source order.
    ''' </summary>
    Private moOption As IOption

    Private msAccountName As String
    ''' <summary>
    ''' The two bar dates pass through CleanDate only when set through their properties.
    ''' CopyProperties and FromBinary assign them directly.
    ''' </summary>
    Private mdBarExecutedDate As Date
    Private mdBarSubmittedDate As Date

    Private mdOrderDate As Date
    ''' <summary>
    ''' Both the OrderBeingReplaced setter and CopyProperties store a clone of the given order,
    ''' never the caller's object.
    ''' </summary>
    Private moOrderBeingReplaced As IOrder

    Private mdOrderAtTime As Date
    Private mdExecutionDate As Date
    Private msOrderNumber As String
    Private msToken As String
    Private msMessage As String
    Private mbAcknowledged As Boolean
    Private mnOrderClass As IOrder.enuOrderClass
    Private mnOrderEvent As IOrder.enuOrderEvent
    Private mnOrderAction As IOrder.enuOrderAction
    Private mnOrderType As IOrder.enuOrderType
    Private msRoute As String
    Private msOrigTraderID As String
    Private mdLastPrice As Double
    Private mdExecutionPrice As Double
    Private mdCommission As Double
    Private mdDiscPrice As Double
    Private mdTrailOffset As Double
    ''' <summary>
    ''' Quantities are Single, so ToBinary writes Quantity and QuantityFilled as four bytes each,
    ''' while the Double prices beside them take eight.
    ''' </summary>
    Private mfQuantity As Single
    Private mfQuantityFilled As Single
    Private mfQuantityFilledLast As Single
    Private mfQuantityRemaining As Single
    Private mfQuantityInPosition As Single
    Private msRemoteID As String
    Private mbReplaceable As Boolean
    Private mdLimitPrice As Double
    Private mdStopPrice As Double
    Private mbStopLossType As Boolean
    Private mnTimeInForce As IOrder.enuTimeInForce
    Private msTraderID As String
    Private mbSubmitted As Boolean
    ''' <summary>
    ''' Integer, unlike the order enums, so it is written as four bytes and read back with
    ''' ReadInt32.
    ''' </summary>
    Private mnTimeLimit As Integer
    ''' <summary>
    ''' When False, CompareTo, Clone and ToBinary skip the legs entirely. FromBinary still empties
    ''' the list but reads no legs. CopyProperties leaves the existing list untouched.
    ''' </summary>
    Private mbMultiLeg As Boolean
    ''' <summary>
    ''' Leg count kept apart from mlistMultiLegs. CopyProperties and FromBinary loop this many
    ''' times, ToBinary writes it ahead of the legs, and CompareTo compares it before any leg.
    ''' AddMultiLeg and the MultiLegs setter leave it unchanged.
    ''' </summary>
    Private mnNumMultiLegs As Integer
    ''' <summary>
    ''' The MultiLegs setter can replace this reference with a caller's list, after which both
    ''' holders see the same legs.
    ''' </summary>
    Private mlistMultiLegs As List(Of IMultiLeg)

    ''' <summary>
    ''' The list is created empty here so that AddMultiLeg, Clear and enumeration work on a new
    ''' order before any legs are set.
    ''' </summary>
    Public Sub New()
        mlistMultiLegs = New List(Of IMultiLeg)
    End Sub
    ''' <summary>
    ''' Clone and CopyProperties carry this to the copy only when the order is multi-leg.
    ''' </summary>
    Private msMultiLegDescription As String


#End Region

#Region "Implements IComparable"

    ''' <summary>
    ''' Compares the orders property by property in a fixed sequence and returns the first nonzero
    ''' result. Each test calls CompareTo on the other order's value with this order's value as the
    ''' argument. A positive result therefore means the other order's value sorts higher: other
    ''' Quantity 100 against this 50 gives 1.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo

        Dim i As Integer
        Dim iMultiLeg As Integer
        Dim oOrder As IOrder
        Dim dr As List(Of IMultiLeg).Enumerator

        ' Passed to the exception filter below. Whatever it holds when the handler runs is
        ' appended to the logged stack trace after the native-info heading.
        Dim sNativeStackInfo = String.Empty

        Try

            If oObject Is Nothing Then
                ' object is nothing so automatically is less than this one.
                CompareTo = -1
                Exit Function
            End If

            ' Anything that does not implement IOrder also yields -1, so Nothing and a foreign
            ' object sort the same way.
            If Not TypeOf oObject Is IOrder Then
                ' different objects can't be equal.
                CompareTo = -1
                Exit Function
            End If

            ' ==============================================================
            '   CONVERT OBJECT TO IORDER FOR TESTING PURPOSES
            ' ==============================================================
            oOrder = CType(oObject, IOrder)

            ' ==================================================================
            '   TEST EACH PUBLIC PROPERTY FOR EQUALITY
            ' ==================================================================
            i = oOrder.AccountName.CompareTo(msAccountName)
            ' The same pattern repeats for every property: zero falls through to the next test,
            ' and any other value is returned at once. String tests call CompareTo on the other
            ' order's string, which throws if that string is Nothing. Values stored through the
            ' OrderNumber, Route, Token and Message setters are never Nothing.
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            ' Boolean.CompareTo puts False before True, so if only the other order is acknowledged
            ' the result is 1.
            i = oOrder.Acknowledged.CompareTo(mbAcknowledged)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            ' Dates compare by their full value including time of day, so two bar dates on the
            ' same day but different times still give a nonzero result.
            i = oOrder.BarExecutedDate.CompareTo(mdBarExecutedDate)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.BarSubmittedDate.CompareTo(mdBarSubmittedDate)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Commission.CompareTo(mdCommission)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            ' Short, Double and Single values compare numerically: other Compression 5 against
            ' this 1 gives 1.
            i = oOrder.Compression.CompareTo(mnCompression)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Country.CompareTo(msCountry)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Exchange.CompareTo(msExchange)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.ExecutionDate.CompareTo(mdExecutionDate)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.ExecutionPrice.CompareTo(mdExecutionPrice)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Margin.CompareTo(mdMargin)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Message.CompareTo(msMessage)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            ' Enum values compare by their underlying numbers, so the sort position follows the
            ' enum's numeric order, not its names.
            i = oOrder.OrderClass.CompareTo(mnOrderClass)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.OrderAction.CompareTo(mnOrderAction)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.OrderAtTime.CompareTo(mdOrderAtTime)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.OrderDate.CompareTo(mdOrderDate)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.OrderEvent.CompareTo(mnOrderEvent)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.OrderNumber.CompareTo(msOrderNumber)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.OrderType.CompareTo(mnOrderType)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.Periodicity.CompareTo(mnPeriodicity)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.LastPrice.CompareTo(mdLastPrice)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.PriceFactor.CompareTo(mdPriceFactor)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Quantity.CompareTo(mfQuantity)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.QuantityFilled.CompareTo(mfQuantityFilled)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.QuantityFilledLast.CompareTo(mfQuantityFilledLast)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.QuantityRemaining.CompareTo(mfQuantityRemaining)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.QuantityInPosition.CompareTo(mfQuantityInPosition)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.Replaceable.CompareTo(mbReplaceable)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.Route.CompareTo(msRoute)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.LimitPrice.CompareTo(mdLimitPrice)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.StopPrice.CompareTo(mdStopPrice)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.Symbol.CompareTo(msSymbol)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.SymbolType.CompareTo(mnSymbolType)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.TimeInForce.CompareTo(mnTimeInForce)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.Token.CompareTo(msToken)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.TrailOffset.CompareTo(mdTrailOffset)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            i = oOrder.Submitted.CompareTo(mbSubmitted)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.UnderlyerCountry.CompareTo(msUnderlyerCountry)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.UnderlyerExchange.CompareTo(msUnderlyerExchange)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.UnderlyerSymbol.CompareTo(msUnderlyerSymbol)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If

            i = oOrder.UnderlyerSymbolType.CompareTo(mnUnderlyerSymbolType)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            ' Option contracts are compared only when both orders have one. The result comes from
            ' the other order's IOption.CompareTo with this order's option as the argument.
            If oOrder.OptionContract IsNot Nothing AndAlso moOption IsNot Nothing Then
                i = oOrder.OptionContract.CompareTo(moOption)
                If i <> 0 Then
                    CompareTo = i
                    Exit Function
                End If
            End If

            ' AndAlso binds tighter than OrElse, so this reads as "other has an option and this
            ' does not" or "this has one and the other does not". If the other order carries an
            ' option and moOption is Nothing, the result is 1; the reverse gives -1. When neither
            ' has an option, both blocks are skipped.
            If oOrder.OptionContract IsNot Nothing AndAlso moOption Is Nothing OrElse
               moOption IsNot Nothing AndAlso oOrder.OptionContract Is Nothing Then
                'this order isn't what the other order is
                'one has an option contract, the other doesn't
                i = If(moOption Is Nothing, 1, -1)
                CompareTo = i
                Exit Function
            End If

            ' The flag is compared before any leg, so two orders that differ only in the flag
            ' never reach the leg loop.
            i = oOrder.MultiLeg.CompareTo(mbMultiLeg)
            If i <> 0 Then
                CompareTo = i
                Exit Function
            End If


            ' Legs are examined only when this order is multi-leg. Since the flags already
            ' matched, the other order is multi-leg too.
            If mbMultiLeg Then
                i = oOrder.NumMultiLegs.CompareTo(mnNumMultiLegs)
                If i <> 0 Then
                    CompareTo = i
                    Exit Function
                End If

                ' The other order's list drives the walk, and each of its legs is compared with
                ' this order's leg at the same index: leg 0 against leg 0, then leg 1 against leg
                ' 1. The counts were found equal above, and each list is expected to hold that
                ' many legs, since Item throws past the end of this list.
                Try
                    dr = oOrder.MultiLegs.GetEnumerator
                    Do While dr.MoveNext
                        i = dr.Current.CompareTo(mlistMultiLegs.Item(iMultiLeg))
                        If i <> 0 Then
                            CompareTo = i
                            Exit Function
                        End If
                        iMultiLeg = iMultiLeg + 1
                    Loop

                Finally
                    ' The List enumerator is a structure. Disposing it in Finally runs even when a
                    ' leg comparison leaves through Exit Function.
                    dr.Dispose()

                End Try

            End If

            'we made it through all the tests so return the last comparison return value (=0 if equal)
            CompareTo = i


        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            ' Runs only when FilterNativeException returns True for the current exception
            ' pointers. It logs the managed stack followed by the native info. The result variable
            ' was never assigned on this path, so the function then returns 0, the same value as
            ' an equal comparison.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackInfo, False)

        End Try


    End Function

#End Region

#Region " IOrder Impelementation "
    ''' <summary>
    ''' Builds a new COrder and fills it through its own property setters, so the setter rules apply
    ''' to the copy. The bar dates go through CleanDate, a Nothing OrderNumber, Route, Token or
    ''' Message becomes empty, and OrderBeingReplaced is cloned again. That last step makes a chain
    ''' of replaced orders copy recursively.
    ''' </summary>
    Private Function Clone() As IOrder Implements IOrder.Clone

        Dim o As New COrder
        Dim oMultiLeg As IMultiLeg
        Dim drMultiLeg As List(Of IMultiLeg).Enumerator

        o.AccountName = msAccountName
        o.Symbol = msSymbol
        o.Country = msCountry
        o.Exchange = msExchange
        o.SymbolType = mnSymbolType
        o.UnderlyerSymbol = msUnderlyerSymbol
        o.UnderlyerCountry = msUnderlyerCountry
        o.UnderlyerExchange = msUnderlyerExchange
        o.UnderlyerSymbolType = mnUnderlyerSymbolType
        o.PriceFactor = mdPriceFactor
        o.Margin = mdMargin
        o.Periodicity = mnPeriodicity
        o.Compression = mnCompression

        ' The copy first shares this order's option reference. For option orders that reference is
        ' replaced by a clone below.
        o.OptionContract = moOption

        o.Acknowledged = mbAcknowledged
        o.BarExecutedDate = mdBarExecutedDate
        o.BarSubmittedDate = mdBarSubmittedDate
        o.OrderDate = mdOrderDate
        o.OrderBeingReplaced = moOrderBeingReplaced
        o.OrderAtTime = mdOrderAtTime
        o.ExecutionDate = mdExecutionDate
        o.ExecutionPrice = mdExecutionPrice
        o.OrderNumber = msOrderNumber
        o.Token = msToken
        o.Message = msMessage
        o.OrderClass = mnOrderClass
        o.OrderEvent = mnOrderEvent
        o.OrderAction = mnOrderAction
        o.OrderType = mnOrderType
        o.Route = msRoute
        o.LastPrice = mdLastPrice
        o.Commission = mdCommission
        o.TrailOffset = mdTrailOffset
        o.Quantity = mfQuantity
        o.QuantityFilled = mfQuantityFilled
        o.QuantityFilledLast = mfQuantityFilledLast
        o.QuantityRemaining = mfQuantityRemaining
        o.QuantityInPosition = mfQuantityInPosition
        o.Replaceable = mbReplaceable
        o.LimitPrice = mdLimitPrice
        o.StopPrice = mdStopPrice
        o.TimeInForce = mnTimeInForce
        o.Submitted = mbSubmitted
        o.StopLossType = mbStopLossType
        ' ========================================
        '   CLONE_UNDER OBJECT IF NECESSARY
        ' ========================================

        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            ' Only option-type orders get their own option object, through IOption.Clone. Every
            ' other symbol type keeps the shared reference assigned above.
            o.OptionContract = moOption.Clone
        End If

        ' ========================================
        '   ADD ANY MULTILEGS
        ' ========================================
        o.mbMultiLeg = mbMultiLeg
        ' The new instance's private fields are set directly, which is allowed inside COrder. The
        ' count is copied as a number, while the legs are rebuilt one by one through AddMultiLeg,
        ' which never touches the count.
        o.mnNumMultiLegs = mnNumMultiLegs
        If o.mbMultiLeg Then
            Try
                drMultiLeg = mlistMultiLegs.GetEnumerator
                Do While drMultiLeg.MoveNext
                    oMultiLeg = drMultiLeg.Current
                    ' Each leg is rebuilt as a new CMultiLeg from these six values of the source
                    ' leg.
                    o.AddMultiLeg(oMultiLeg.Symbol, oMultiLeg.SymbolType, oMultiLeg.OrderAction, _
                                  oMultiLeg.Quantity, oMultiLeg.LastPrice, oMultiLeg.OptionContract)

                Loop
            Finally
                drMultiLeg.Dispose()
                drMultiLeg = Nothing
            End Try

            ' The description goes to the copy only on this multi-leg path, so a single-leg clone
            ' keeps the new instance's unset description.
            o.msMultiLegDescription = msMultiLegDescription
        End If

        ' ========================================
        '   RETURN THE CLONE
        ' ========================================
        Clone = CType(o, IOrder)

    End Function

    ''' <summary>
    ''' Overwrites this order's state with the source's values. Unlike Clone, it assigns the fields
    ''' directly, so setter rules such as CleanDate and the Nothing-to-empty string mapping do not
    ''' apply. The source is read only through IOrder, so it can be any implementation.
    ''' </summary>
    Private Sub CopyProperties(ByVal oOrderSource As IOrder) Implements IOrder.CopyProperties
        Dim nMultiLeg As Integer
        Dim oMultiLeg As IMultiLeg

        msAccountName = oOrderSource.AccountName
        msSymbol = oOrderSource.Symbol
        msCountry = oOrderSource.Country
        msExchange = oOrderSource.Exchange
        mnSymbolType = oOrderSource.SymbolType
        msUnderlyerSymbol = oOrderSource.UnderlyerSymbol
        msUnderlyerCountry = oOrderSource.UnderlyerCountry
        msUnderlyerExchange = oOrderSource.UnderlyerExchange
        mnUnderlyerSymbolType = oOrderSource.UnderlyerSymbolType
        mdPriceFactor = oOrderSource.PriceFactor
        mdMargin = oOrderSource.Margin
        mnPeriodicity = oOrderSource.Periodicity
        mnCompression = oOrderSource.Compression

        ' ========================================
        ' UNDER ORDER CLASS
        ' ========================================
        moOption = oOrderSource.OptionContract

        mbAcknowledged = oOrderSource.Acknowledged
        mdBarExecutedDate = oOrderSource.BarExecutedDate
        mdBarSubmittedDate = oOrderSource.BarSubmittedDate


        ' ========================================
        '   COPY LAST VALUES
        ' ========================================
        mdLastPrice = oOrderSource.LastPrice


        ' ========================================
        '   COPY LIMIT VALUES
        ' ========================================
        mdLimitPrice = oOrderSource.LimitPrice
        mdStopPrice = oOrderSource.StopPrice
        mdTrailOffset = oOrderSource.TrailOffset

        ' ========================================
        '   COPY PROCESSING INFO
        ' ========================================
        mdExecutionDate = oOrderSource.ExecutionDate
        mdExecutionPrice = oOrderSource.ExecutionPrice
        msMessage = oOrderSource.Message

        ' ========================================
        '   COPY ORDER INFORMATION
        ' ========================================
        mnOrderClass = oOrderSource.OrderClass
        mnOrderAction = oOrderSource.OrderAction
        mdOrderAtTime = oOrderSource.OrderAtTime
        mdOrderDate = oOrderSource.OrderDate
        ' The replaced order is cloned so that this order never holds the source's object. A
        ' Nothing source clears the field, whereas the OrderBeingReplaced setter ignores Nothing
        ' and keeps the old value.
        If oOrderSource.OrderBeingReplaced IsNot Nothing Then
            moOrderBeingReplaced = oOrderSource.OrderBeingReplaced.Clone
        Else
            moOrderBeingReplaced = Nothing
        End If

        mnOrderEvent = oOrderSource.OrderEvent
        ' OrderNumber, Token, Message and Route are copied as they are, so a Nothing in the source
        ' stays Nothing here.
        msOrderNumber = oOrderSource.OrderNumber
        mnOrderType = oOrderSource.OrderType
        mfQuantity = oOrderSource.Quantity
        mfQuantityFilled = oOrderSource.QuantityFilled
        mfQuantityFilledLast = oOrderSource.QuantityFilledLast
        mfQuantityRemaining = oOrderSource.QuantityRemaining
        mfQuantityInPosition = oOrderSource.QuantityInPosition
        mbReplaceable = oOrderSource.Replaceable

        msRoute = oOrderSource.Route


        mnTimeInForce = oOrderSource.TimeInForce

        ' ========================================
        '   COPY INTERNAL TRACKING FIELDS
        ' ========================================
        msToken = oOrderSource.Token
        mbSubmitted = oOrderSource.Submitted

        ' ========================================
        ' CREATE A UNDER CONTRACT IF NECESSARY
        ' THIS ENSURES THAT THE CONTRACT IS NOT
        ' SHARED FROM THE SOURCE CONTRACT AND
        ' PREVENTS RECURSIVE UPDATEs FROM OCCURing
        ' ========================================
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then

            ' ========================================
            '   CREATE A NEW OPTION IF NECESSARY
            ' ========================================
            If moOption Is Nothing OrElse moOption Is oOrderSource.OptionContract Then moOption = New COption

            ' moOption was set from oOrderSource.OptionContract just above. The reference test
            ' therefore holds whenever the source returns the same object on each read, and a
            ' fresh COption is filled from the source's option, so this order keeps a separate
            ' copy. For other symbol types, moOption stays the source's reference.
            moOption.CopyProperties(oOrderSource.OptionContract)

        End If

        'copy multileg info
        mbMultiLeg = oOrderSource.MultiLeg
        ' The count is copied before the legs, and the loop below reads that many legs by index
        ' from the source list.
        mnNumMultiLegs = oOrderSource.NumMultiLegs
        ' When the source is not multi-leg, only the flag and count change. This order's existing
        ' legs and description are left as they were.
        If mbMultiLeg Then

            mlistMultiLegs.Clear()
            For nMultiLeg = 0 To mnNumMultiLegs - 1
                oMultiLeg = New CMultiLeg
                ' Each leg is a new CMultiLeg filled by its own CopyProperties, so this order
                ' shares no leg objects with the source.
                oMultiLeg.CopyProperties(oOrderSource.MultiLegs.Item(nMultiLeg))
                ' Legs already in this order's list are cleared first, so the list holds only
                ' the copied legs.
                mlistMultiLegs.Add(oMultiLeg)
            Next nMultiLeg
            msMultiLegDescription = oOrderSource.MultiLegDescription

        End If


    End Sub


    ''' <summary>
    ''' Writes the order in a fixed field order that FromBinary reads back step for step. Adding,
    ''' removing or retyping a field here without the same change there shifts every later read.
    ''' Apart from the eleven strings, whose encoding CBinaryUtils decides, the fixed part is 128
    ''' bytes. That is eight for the first four Int16 values, ten for the five order enums, four for
    ''' TimeLimit, two for the two Booleans, 96 for twelve Doubles and eight for two Singles.
    ''' </summary>
    Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IOrder.ToBinary
        Dim oMultiLeg As IMultiLeg
        Dim drMultiLeg As List(Of IMultiLeg).Enumerator

        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        ' Enums are narrowed to Short at two bytes each, and FromBinary reads them back with
        ' ReadInt16.
        oWriter.Write(CShort(mnSymbolType))
        CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
        oWriter.Write(CShort(mnUnderlyerSymbolType))
        oWriter.Write(CShort(mnPeriodicity))
        ' mnCompression is already a Short, so it is written without conversion.
        oWriter.Write(mnCompression)

        ' ====================================================
        '   ADD STRING VALUES
        ' ====================================================
        CBinaryUtils.StringToBinary(msOrderNumber, oWriter)
        CBinaryUtils.StringToBinary(msToken, oWriter)
        CBinaryUtils.StringToBinary(msMessage, oWriter)
        CBinaryUtils.StringToBinary(msRoute, oWriter)


        ' ====================================================
        '   SAVE BOOLEAN AND SHORT VALUES
        '   (THESE ARE CONVErTED TO BYTES INTERNALLY)
        ' ====================================================
        oWriter.Write(CShort(mnOrderClass))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(CShort(mnOrderType))
        oWriter.Write(CShort(mnOrderEvent))
        oWriter.Write(CShort(mnTimeInForce))
        ' TimeLimit is the only four-byte integer in this block.
        oWriter.Write(mnTimeLimit)
        oWriter.Write(mbAcknowledged)
        ' ====================================================
        '   DATES
        ' ====================================================
        oWriter.Write(mdBarExecutedDate.ToOADate)
        oWriter.Write(mdBarSubmittedDate.ToOADate)
        oWriter.Write(mdOrderDate.ToOADate)
        oWriter.Write(mdExecutionDate.ToOADate)
        oWriter.Write(mdOrderAtTime.ToOADate)

        ' ====================================================
        '   FLOAT VALUES
        ' ====================================================
        oWriter.Write(mdExecutionPrice)
        oWriter.Write(mdPriceFactor)
        oWriter.Write(mdMargin)
        oWriter.Write(mdLastPrice)
        oWriter.Write(mdLimitPrice)
        oWriter.Write(mdStopPrice)
        ' The two quantities are Single at four bytes each, and the reader must use ReadSingle at
        ' the same positions.
        oWriter.Write(mfQuantity)
        oWriter.Write(mfQuantityFilled)
        oWriter.Write(mdCommission)
        oWriter.Write(mbSubmitted)

        ' The option record follows only for option orders. FromBinary applies the same test to
        ' the symbol type it has already read, so the stream itself tells the reader whether the
        ' record is present.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            moOption.ToBinary(oWriter)
        End If
        ' The flag and count are written even for single-leg orders, so these five bytes are
        ' always present, and leg records follow only when the flag is set. An option order with
        ' two legs ends with the option record, a True byte, the Int32 value 2, and then two leg
        ' records.
        oWriter.Write(mbMultiLeg)
        oWriter.Write(mnNumMultiLegs)
        If mbMultiLeg Then
            Try
                drMultiLeg = mlistMultiLegs.GetEnumerator
                Do While drMultiLeg.MoveNext
                    oMultiLeg = drMultiLeg.Current
                    oMultiLeg.ToBinary(oWriter)
                Loop
            Finally
                drMultiLeg.Dispose()
            End Try


        End If


    End Sub

    ''' <summary>
    ''' Reads the layout written by ToBinary, in the same order and with the same widths, and
    ''' replaces this order's fields. Fields that ToBinary does not write, such as
    ''' QuantityRemaining, keep their current values.
    ''' </summary>
    Private Sub FromBinary(ByVal oReader As BinaryReader) Implements IOrder.FromBinary
        Dim nMultiLeg As Integer
        Dim oMultiLeg As IMultiLeg

        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        msCountry = CBinaryUtils.StringFromBinary(oReader)
        msExchange = CBinaryUtils.StringFromBinary(oReader)
        ' With Option Strict Off, the Int16 returned by ReadInt16 is converted to the enum field
        ' implicitly.
        mnSymbolType = oReader.ReadInt16
        msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
        msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
        mnUnderlyerSymbolType = oReader.ReadInt16
        mnPeriodicity = oReader.ReadInt16
        mnCompression = oReader.ReadInt16

        ' ====================================================
        '   ADD STRING VALUES
        ' ====================================================
        msOrderNumber = CBinaryUtils.StringFromBinary(oReader)
        msToken = CBinaryUtils.StringFromBinary(oReader)
        msMessage = CBinaryUtils.StringFromBinary(oReader)
        msRoute = CBinaryUtils.StringFromBinary(oReader)

        ' ====================================================
        '   SAVE BOOLEAN AND SHORT VALUES
        '   (THESE ARE CONVErTED TO BYTES INTERNALLY)
        ' ====================================================
        mnOrderClass = oReader.ReadInt16
        mnOrderAction = oReader.ReadInt16
        mnOrderType = oReader.ReadInt16
        mnOrderEvent = oReader.ReadInt16
        mnTimeInForce = oReader.ReadInt16
        mnTimeLimit = oReader.ReadInt32
        mbAcknowledged = oReader.ReadBoolean

        ' ====================================================
        '   DATES
        ' ====================================================
        mdBarExecutedDate = Date.FromOADate(oReader.ReadDouble)
        mdBarSubmittedDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderDate = Date.FromOADate(oReader.ReadDouble)
        mdExecutionDate = Date.FromOADate(oReader.ReadDouble)
        mdOrderAtTime = Date.FromOADate(oReader.ReadDouble)


        ' ====================================================
        '   FLOAT VALUES
        ' ====================================================
        mdExecutionPrice = oReader.ReadDouble
        mdPriceFactor = oReader.ReadDouble
        mdMargin = oReader.ReadDouble
        mdLastPrice = oReader.ReadDouble
        mdLimitPrice = oReader.ReadDouble
        mdStopPrice = oReader.ReadDouble
        mfQuantity = oReader.ReadSingle
        mfQuantityFilled = oReader.ReadSingle
        mdCommission = oReader.ReadDouble
        mbSubmitted = oReader.ReadBoolean

        ' A new COption is always created here instead of reusing an existing one. For other
        ' symbol types, moOption keeps whatever it held before.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            'create a new Under if necessary
            moOption = New COption
            moOption.FromBinary(oReader)
        End If
        mbMultiLeg = oReader.ReadBoolean
        ' The count is read for every order to stay aligned with ToBinary, even when the flag is
        ' False. The list below is emptied whatever the flag, so an order read as single-leg ends
        ' up with no legs.
        mnNumMultiLegs = oReader.ReadInt32

        'read any multilegs
        mlistMultiLegs.Clear()
        If mbMultiLeg Then
            ' Reads exactly NumMultiLegs legs into the list cleared above.
            For nMultiLeg = 0 To mnNumMultiLegs - 1
                oMultiLeg = New CMultiLeg()
                oMultiLeg.FromBinary(oReader)
                mlistMultiLegs.Add(oMultiLeg)
            Next nMultiLeg
        End If


    End Sub
    ''' <summary>
    ''' Builds a CMultiLeg from the given values and appends it to the list. It changes neither the
    ''' MultiLeg flag nor NumMultiLegs, so the caller must keep the count in step, as Clone does by
    ''' copying the count before adding legs. It is Private and not part of IOrder.
    ''' </summary>
    Private Sub AddMultiLeg(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, _
    ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal fLastPrice As Double, ByVal oOption As IOption)

        Dim oMultiLeg As IMultiLeg
        oMultiLeg = New CMultiLeg

        oMultiLeg.Symbol = sSymbol
        oMultiLeg.SymbolType = nSymbolType
        oMultiLeg.OrderAction = nOrderAction
        oMultiLeg.Quantity = fQuantity
        oMultiLeg.LastPrice = fLastPrice
        oMultiLeg.OptionContract = oOption

        mlistMultiLegs.Add(oMultiLeg)

    End Sub

    ''' <summary>
    ''' Most accessors below store and return the field unchanged. The exceptions are the two bar
    ''' dates, OrderBeingReplaced, and the four string properties that turn Nothing into an empty
    ''' string.
    ''' </summary>
    Private Property Symbol() As String Implements IOrder.Symbol
        Get
            Symbol = msSymbol
        End Get
        Set(ByVal sSymbol As String)
            msSymbol = sSymbol
        End Set
    End Property

    'added 6.2.5 Country
    Private Property Country() As String Implements IOrder.Country
        Get
            Country = msCountry
        End Get
        Set(ByVal sCountry As String)
            msCountry = sCountry
        End Set
    End Property

    Private Property Exchange() As String Implements IOrder.Exchange
        Get
            Exchange = msExchange
        End Get
        Set(ByVal sExchange As String)
            msExchange = sExchange
        End Set
    End Property

    Private Property SymbolType() As enuSymbolType Implements IOrder.SymbolType
        Get
            SymbolType = mnSymbolType
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnSymbolType = nSymbolType
        End Set
    End Property

    Private Property UnderlyerSymbol() As String Implements IOrder.UnderlyerSymbol
        Get
            UnderlyerSymbol = msUnderlyerSymbol
        End Get
        Set(ByVal sSymbol As String)
            msUnderlyerSymbol = sSymbol
        End Set
    End Property

    Private Property UnderlyerCountry() As String Implements IOrder.UnderlyerCountry
        Get
            UnderlyerCountry = msUnderlyerCountry
        End Get
        Set(ByVal sCountry As String)
            msUnderlyerCountry = sCountry
        End Set
    End Property

    Private Property UnderlyerExchange() As String Implements IOrder.UnderlyerExchange
        Get
            UnderlyerExchange = msUnderlyerExchange
        End Get
        Set(ByVal sExchange As String)
            msUnderlyerExchange = sExchange
        End Set
    End Property

    Private Property UnderlyerSymbolType() As enuSymbolType Implements IOrder.UnderlyerSymbolType
        Get
            UnderlyerSymbolType = mnUnderlyerSymbolType
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnUnderlyerSymbolType = nSymbolType
        End Set
    End Property

    Private Property PriceFactor() As Double Implements IOrder.PriceFactor
        Get
            PriceFactor = mdPriceFactor
        End Get
        Set(ByVal dPriceFactor As Double)
            mdPriceFactor = dPriceFactor
        End Set
    End Property

    Private Property Margin() As Double Implements IOrder.Margin
        Get
            Margin = mdMargin
        End Get
        Set(ByVal dMargin As Double)
            mdMargin = dMargin
        End Set
    End Property

    Private Property Periodicity() As enuPeriodicity Implements IOrder.Periodicity
        Get
            Periodicity = mnPeriodicity
        End Get
        Set(ByVal nPeriodicity As enuPeriodicity)
            mnPeriodicity = nPeriodicity
        End Set
    End Property

    Private Property Compression() As Short Implements IOrder.Compression
        Get
            Compression = mnCompression
        End Get
        Set(ByVal nCompression As Short)
            mnCompression = nCompression
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the reference itself. Clone and CopyProperties are where option objects
    ''' get separated.
    ''' </summary>
    Private Property OptionContract() As IOption Implements IOrder.OptionContract
        Get
            OptionContract = moOption
        End Get
        Set(ByVal oOption As IOption)
            moOption = oOption
        End Set
    End Property

    Private Property AccountName() As String Implements IOrder.AccountName
        Get
            AccountName = msAccountName
        End Get
        Set(ByVal sAccountName As String)
            msAccountName = sAccountName
        End Set
    End Property
    Private Property BarSubmittedDate() As Date Implements IOrder.BarSubmittedDate
        Get
            BarSubmittedDate = mdBarSubmittedDate
        End Get
        Set(ByVal dOrderDate As Date)
            ' The bar dates pass through CleanDate before being stored, while OrderDate,
            ' ExecutionDate and OrderAtTime are stored as given.
            mdBarSubmittedDate = CleanDate(dOrderDate)
        End Set
    End Property
    Private Property BarExecutedDate() As Date Implements IOrder.BarExecutedDate
        Get
            BarExecutedDate = mdBarExecutedDate
        End Get
        Set(ByVal dOrderDate As Date)
            mdBarExecutedDate = CleanDate(dOrderDate)
        End Set
    End Property

    Private Property Acknowledged() As Boolean Implements IOrder.Acknowledged
        Get
            Acknowledged = mbAcknowledged
        End Get
        Set(ByVal bValue As Boolean)
            mbAcknowledged = bValue
        End Set
    End Property


    Private Property ExecutionDate() As Date Implements IOrder.ExecutionDate
        Get
            ExecutionDate = mdExecutionDate
        End Get
        Set(ByVal dDate As Date)
            mdExecutionDate = dDate
        End Set
    End Property

    Private Property ExecutionPrice() As Double Implements IOrder.ExecutionPrice
        Get
            ExecutionPrice = mdExecutionPrice
        End Get
        Set(ByVal dPrice As Double)
            mdExecutionPrice = dPrice
        End Set
    End Property

    Private Property OrderClass() As IOrder.enuOrderClass Implements IOrder.OrderClass
        Get
            OrderClass = mnOrderClass
        End Get
        Set(ByVal nClass As IOrder.enuOrderClass)
            mnOrderClass = nClass
        End Set
    End Property
    Private Property OrderEvent() As IOrder.enuOrderEvent Implements IOrder.OrderEvent
        Get
            OrderEvent = mnOrderEvent
        End Get
        Set(ByVal nOrderEvent As IOrder.enuOrderEvent)
            mnOrderEvent = nOrderEvent
        End Set
    End Property

    Private Property OrderAction() As IOrder.enuOrderAction Implements IOrder.OrderAction
        Get
            OrderAction = mnOrderAction
        End Get
        Set(ByVal nAction As IOrder.enuOrderAction)
            mnOrderAction = nAction
        End Set
    End Property

    Private Property OrderDate() As Date Implements IOrder.OrderDate
        Get
            OrderDate = mdOrderDate
        End Get
        Set(ByVal dDate As Date)
            mdOrderDate = dDate
        End Set
    End Property

    Private Property OrderBeingReplaced() As IOrder Implements IOrder.OrderBeingReplaced
        Get
            OrderBeingReplaced = moOrderBeingReplaced
        End Get
        Set(ByVal oOrder As IOrder)
            ' The given order is cloned, so later changes to it do not reach this one. Nothing is
            ' ignored and the previous value is kept.
            If oOrder IsNot Nothing Then moOrderBeingReplaced = oOrder.Clone()
        End Set
    End Property

    Private Property OrderNumber() As String Implements IOrder.OrderNumber
        Get
            OrderNumber = msOrderNumber
        End Get
        Set(ByVal sOrderNumber As String)
            ' A Nothing value becomes an empty string, so OrderNumber is never Nothing after being
            ' set through this property.
            If (Not sOrderNumber Is Nothing) Then
                msOrderNumber = sOrderNumber
            Else
                msOrderNumber = ""
            End If
        End Set
    End Property

    Private Property OrderType() As IOrder.enuOrderType Implements IOrder.OrderType
        Get
            OrderType = mnOrderType
        End Get
        Set(ByVal nType As IOrder.enuOrderType)
            mnOrderType = nType
        End Set
    End Property

    ''' <summary>
    ''' Written and read by ToBinary and FromBinary.
    ''' </summary>
    Friend Property TimeLimit() As Integer Implements IOrder.TimeLimit
        Get
            Return mnTimeLimit
        End Get
        Set(ByVal nTimeLimit As Integer)
            mnTimeLimit = nTimeLimit
        End Set
    End Property

    Private Property LastPrice() As Double Implements IOrder.LastPrice
        Get
            LastPrice = mdLastPrice
        End Get
        Set(ByVal dPrice As Double)
            mdLastPrice = dPrice
        End Set
    End Property

    Private Property Commission() As Double Implements IOrder.Commission
        Get
            Commission = mdCommission
        End Get
        Set(ByVal dCommission As Double)
            mdCommission = dCommission
        End Set
    End Property

    Private Property TrailOffset() As Double Implements IOrder.TrailOffset
        Get
            TrailOffset = mdTrailOffset
        End Get
        Set(ByVal dOffset As Double)
            mdTrailOffset = dOffset
        End Set
    End Property

    Private Property Quantity() As Single Implements IOrder.Quantity
        Get
            Quantity = mfQuantity
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantity = fQuantity
        End Set
    End Property

    Private Property Replaceable() As Boolean Implements IOrder.Replaceable
        Get
            Replaceable = mbReplaceable
        End Get
        Set(ByVal bReplaceable As Boolean)
            mbReplaceable = bReplaceable
        End Set
    End Property


    Private Property Route() As String Implements IOrder.Route
        Get
            Route = msRoute
        End Get
        Set(ByVal sRoute As String)
            ' Same Nothing-to-empty rule as OrderNumber.
            If (Not sRoute Is Nothing) Then
                msRoute = sRoute
            Else
                msRoute = ""
            End If
        End Set
    End Property

    Private Property QuantityFilled() As Single Implements IOrder.QuantityFilled
        Get
            QuantityFilled = mfQuantityFilled
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantityFilled = fQuantity
        End Set
    End Property

    Private Property QuantityFilledLast() As Single Implements IOrder.QuantityFilledLast
        Get
            QuantityFilledLast = mfQuantityFilledLast
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantityFilledLast = fQuantity
        End Set
    End Property

    Private Property QuantityRemaining() As Single Implements IOrder.QuantityRemaining
        Get
            QuantityRemaining = mfQuantityRemaining
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantityRemaining = fQuantity
        End Set
    End Property

    Private Property QuantityInPosition() As Single Implements IOrder.QuantityInPosition
        Get
            QuantityInPosition = mfQuantityInPosition
        End Get
        Set(ByVal fQuantity As Single)
            mfQuantityInPosition = fQuantity
        End Set
    End Property
    Private Property LimitPrice() As Double Implements IOrder.LimitPrice
        Get
            LimitPrice = mdLimitPrice
        End Get
        Set(ByVal dPrice As Double)
            mdLimitPrice = dPrice
        End Set
    End Property

    Private Property StopPrice() As Double Implements IOrder.StopPrice
        Get
            StopPrice = mdStopPrice
        End Get
        Set(ByVal dPrice As Double)
            mdStopPrice = dPrice
        End Set
    End Property

    Private Property StopLossType() As Boolean Implements IOrder.StopLossType
        Get
            StopLossType = mbStopLossType
        End Get
        Set(ByVal bValue As Boolean)
            mbStopLossType = bValue
        End Set
    End Property

    Private Property OrderAtTime() As Date Implements IOrder.OrderAtTime
        Get
            OrderAtTime = mdOrderAtTime
        End Get
        Set(ByVal dDate As Date)
            mdOrderAtTime = dDate
        End Set
    End Property

    Private Property TimeInForce() As IOrder.enuTimeInForce Implements IOrder.TimeInForce
        Get
            TimeInForce = mnTimeInForce
        End Get
        Set(ByVal nType As IOrder.enuTimeInForce)
            mnTimeInForce = nType
        End Set
    End Property

    Private Property Token() As String Implements IOrder.Token
        Get
            Token = msToken
        End Get
        Set(ByVal sToken As String)
            ' Same Nothing-to-empty rule as OrderNumber.
            If (Not sToken Is Nothing) Then
                msToken = sToken
            Else
                msToken = ""
            End If
        End Set
    End Property

    Private Property Message() As String Implements IOrder.Message
        Get
            Message = msMessage
        End Get
        Set(ByVal sMessage As String)
            ' Same Nothing-to-empty rule as OrderNumber.
            If (Not sMessage Is Nothing) Then
                msMessage = sMessage
            Else
                msMessage = ""
            End If
        End Set
    End Property

    Private Property Submitted() As Boolean Implements IOrder.Submitted
        Get
            Submitted = mbSubmitted
        End Get
        Set(ByVal bSubmitted As Boolean)
            mbSubmitted = bSubmitted
        End Set
    End Property

    Private Property MultiLeg() As Boolean Implements IOrder.MultiLeg
        Get
            MultiLeg = mbMultiLeg
        End Get
        Set(ByVal bMultiLeg As Boolean)
            ' Changing the flag neither adds nor removes legs. ToBinary, Clone and CompareTo use
            ' it only to decide whether the list is processed.
            mbMultiLeg = bMultiLeg
        End Set
    End Property


    Private Property NumMultiLegs() As Integer Implements IOrder.NumMultiLegs
        Get
            NumMultiLegs = mnNumMultiLegs
        End Get
        Set(ByVal nMultiLegs As Integer)
            ' Setting the count does not resize the list. CopyProperties and FromBinary read that
            ' many legs, and CompareTo indexes this order's list up to it.
            mnNumMultiLegs = nMultiLegs
        End Set
    End Property

    Private Property MultiLegs() As List(Of IMultiLeg) Implements IOrder.MultiLegs
        Get
            MultiLegs = mlistMultiLegs
        End Get
        Set(ByVal oMultiLeg As List(Of IMultiLeg))
            ' Stores the caller's list itself, so later changes through either reference are seen
            ' by both. NumMultiLegs is not updated here.
            mlistMultiLegs = oMultiLeg
        End Set
    End Property
    Private Property MultiLegDescription() As String Implements IOrder.MultiLegDescription
        Get

            Return msMultiLegDescription

        End Get
        Set(ByVal sMultiLegDescription As String)

            msMultiLegDescription = sMultiLegDescription

        End Set
    End Property

#End Region

End Class
