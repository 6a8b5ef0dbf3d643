' Holds one leg of a multi-leg order: a symbol, its symbol type, an order action, a last price, a
' quantity and, for option legs, an option contract. Every member is private and can be reached
' only through IMultiLeg or IComparable. The symbol type decides whether the option contract is
' handled: Clone, CopyProperties, ToBinary and FromBinary touch the contract only when the type is
' the option value. An option leg must therefore hold a contract before it is cloned or written,
' and ToBinary and FromBinary must keep the same field order.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Public Class CMultiLeg
    Inherits MarshalByRefObject
    Implements IMultiLeg, IComparable

#Region "Member Variables"
    Private msSymbol As String = ""
    Private mnSymbolType As enuSymbolType
    Private moOption As IOption
    Private mnOrderAction As IOrder.enuOrderAction
    Private mdLastPrice As Double
    Private mfQuantity As Single
#End Region

#Region "Compare Interface Implementation"
    ''' <summary>
    ''' Orders legs by symbol, then symbol type, order action, last price, quantity and option
    ''' contract, stopping at the first difference. A null argument or one that is not an IMultiLeg
    ''' gives -1.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oCompareMultiLeg As IMultiLeg
        Dim nReturn As Integer
        Dim sNativeExceptionInfo As String = String.Empty
        Try

            If oObject Is Nothing Then
                Return (-1)
            End If

            If Not TypeOf oObject Is IMultiLeg Then
                Return (-1)
            End If

            oCompareMultiLeg = DirectCast(oObject, IMultiLeg)

            ' Each field comparison calls the other leg's value with this leg's value as the
            ' argument. If this symbol is "B" and the other is "A", then "A".CompareTo("B") gives
            ' -1.
            nReturn = oCompareMultiLeg.Symbol.CompareTo(Me.msSymbol)
            If nReturn <> 0 Then
                CompareTo = nReturn
                Exit Function
            End If

            nReturn = oCompareMultiLeg.SymbolType.CompareTo(Me.mnSymbolType)
            If nReturn <> 0 Then
                CompareTo = nReturn
                Exit Function
            End If

            nReturn = oCompareMultiLeg.OrderAction.CompareTo(Me.mnOrderAction)
            If nReturn <> 0 Then
                CompareTo = nReturn
                Exit Function
            End If

            nReturn = oCompareMultiLeg.LastPrice.CompareTo(Me.mdLastPrice)
            If nReturn <> 0 Then
                CompareTo = nReturn
                Exit Function
            End If

            nReturn = oCompareMultiLeg.Quantity.CompareTo(Me.mfQuantity)
            If nReturn <> 0 Then
                CompareTo = nReturn
                Exit Function
            End If

            ' Contracts are compared only when both legs have one. If both contracts are equal, or
            ' neither leg has one, nReturn stays 0.
            If (Not oCompareMultiLeg.OptionContract Is Nothing) AndAlso
                (Not moOption Is Nothing) Then
                nReturn = oCompareMultiLeg.OptionContract.CompareTo(Me.moOption)
                If nReturn <> 0 Then
                    Return nReturn
                End If
            End If

            ' When exactly one leg has an option, the result is -1 if the other leg has it and 1 if this leg has it.
            If ((Not oCompareMultiLeg.OptionContract Is Nothing) AndAlso (moOption Is Nothing)) Then
                nReturn = -1
            ElseIf ((Not moOption Is Nothing) AndAlso (oCompareMultiLeg.OptionContract Is Nothing)) Then
                nReturn = 1
            End If

            CompareTo = nReturn
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
#End Region

#Region "MultiLeg Interface Implementation"
    ''' <summary>
    ''' Builds a new leg through its interface properties. A non-option leg's contract is not
    ''' carried over, so the copy's OptionContract stays Nothing.
    ''' </summary>
    Private Function Clone() As IMultiLeg Implements IMultiLeg.Clone
        Dim oMultiLeg As CMultiLeg

        oMultiLeg = New CMultiLeg
        oMultiLeg.Symbol = Me.msSymbol
        oMultiLeg.SymbolType = Me.mnSymbolType
        oMultiLeg.OrderAction = Me.mnOrderAction
        oMultiLeg.LastPrice = Me.mdLastPrice
        oMultiLeg.Quantity = Me.mfQuantity
        ' Requires moOption to be set whenever the type is option, since Clone is called on it.
        If (Me.mnSymbolType = enuSymbolType.enuSymbolTypeOption) Then _
        oMultiLeg.OptionContract = Me.moOption.Clone
        Return oMultiLeg

    End Function

    Private Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg) Implements IMultiLeg.CopyProperties
        Me.msSymbol = oMultiLegSource.Symbol
        Me.mnSymbolType = oMultiLegSource.SymbolType
        ' For non-option legs this keeps the source's contract reference, so both legs share one
        ' object.
        Me.moOption = oMultiLegSource.OptionContract
        Me.mdLastPrice = oMultiLegSource.LastPrice
        Me.mnOrderAction = oMultiLegSource.OrderAction
        Me.mfQuantity = oMultiLegSource.Quantity
        ' For option legs the shared reference is replaced by a separate COption filled from the
        ' source contract.
        If (Me.mnSymbolType = enuSymbolType.enuSymbolTypeOption) Then
            Me.moOption = New COption
            moOption.CopyProperties(oMultiLegSource.OptionContract)

        End If

    End Sub

    Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IMultiLeg.ToBinary
        ' The field order here must match FromBinary exactly, because the reader has no markers to
        ' realign on.
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        ' The enum values are narrowed to Int16 to match the ReadInt16 calls in FromBinary.
        oWriter.Write(CShort(mnSymbolType))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(mdLastPrice)
        oWriter.Write(mfQuantity)
        ' The option contract is written only for option legs, so the stream's length depends on
        ' the symbol type.
        If (mnSymbolType = enuSymbolType.enuSymbolTypeOption) Then _
        moOption.ToBinary(oWriter)


    End Sub
    ''' <summary>
    ''' Reads fields in the order ToBinary wrote them. The Int16 values are assigned straight to the
    ''' enum fields.
    ''' </summary>
    Private Sub FromBinary(ByVal oReader As BinaryReader) Implements IMultiLeg.FromBinary
        msSymbol = CBinaryUtils.StringFromBinary(oReader)
        mnSymbolType = oReader.ReadInt16
        mnOrderAction = oReader.ReadInt16
        mdLastPrice = oReader.ReadDouble
        mfQuantity = oReader.ReadSingle
        ' Reads an option block only when the symbol type just read is option, mirroring ToBinary.
        ' A fresh COption replaces any earlier contract.
        If (mnSymbolType = enuSymbolType.enuSymbolTypeOption) Then
            moOption = New COption
            moOption.FromBinary(oReader)
        End If

    End Sub

    Private Property Symbol() As String Implements IMultiLeg.Symbol
        Get
            Symbol = msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Private Property SymbolType() As enuSymbolType Implements IMultiLeg.SymbolType
        Get
            SymbolType = mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Private Property OptionContract() As IOption Implements IMultiLeg.OptionContract
        Get
            OptionContract = moOption
        End Get
        Set(ByVal Value As IOption)
            moOption = Value
        End Set
    End Property

    Private Property OrderAction() As IOrder.enuOrderAction Implements IMultiLeg.OrderAction
        Get
            OrderAction = mnOrderAction
        End Get
        Set(ByVal Value As IOrder.enuOrderAction)
            mnOrderAction = Value
        End Set
    End Property

    Private Property LastPrice() As Double Implements IMultiLeg.LastPrice
        Get
            LastPrice = mdLastPrice
        End Get
        Set(ByVal Value As Double)
            mdLastPrice = Value
        End Set
    End Property

    Private Property Quantity() As Single Implements IMultiLeg.Quantity
        Get
            Quantity = mfQuantity
        End Get
        Set(ByVal Value As Single)
            mfQuantity = Value
        End Set
    End Property

#End Region

End Class
