' Describes one order in a strategy's trade plan: symbol, quantity, order type and event, bar
' date, prices, commissions, margin and exchange rate, plus condition text and step and leg
' numbers. For a secondary leg of a multi-leg symbol, oTradeOnSymbolX names the instrument
' actually traded, and it is serialized and cloned only in that case. ToBinary and the
' two-argument FromBinary share one fixed field sequence, which sits nested inside
' COrderStrategy's record.
Imports System.Runtime.InteropServices
<Guid("C43952E8-13E0-4967-8E1C-4B24D36A2E5C")> _
Public Class COrderTradePlan


    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public fQuantity As Single
    ''' <summary>
    ''' Order type and event are stored as Int16, so their enum values must fit in a Short.
    ''' </summary>
    Public nOrderType As IOrder.enuOrderType
    Public nOrderEvent As IOrder.enuOrderEvent
    Public nTBO As Integer
    Public dDate As Date
    Public fPrice As Single
    Public fUnderlyerPrice As Single
    Public fCommissions As Single
    Public dMargin As Double
    Public fExchangeRate As Single
    <MarshalAs(UnmanagedType.BStr)> Public sCondition As String
    Public nStep As Int16
    Public nLegID As Int16

    'When a symbol is multilegged, only 1 of the legs is the "Main" leg. The rest are "Secondary".  
    'If the symbol has only 1 leg, then that leg is the main leg. These flags help keep track of whether a leg is the main leg.
    Public bMainSymbol As Boolean = True
    ''' <summary>
    ''' Must be set whenever bMainSymbol is False, because ToBinary and Clone call into it in that
    ''' case; it is ignored for the main leg.
    ''' </summary>
    Public oTradeOnSymbolX As CSymbolX

    Public dPriceFactor As Double
    ''' <summary>
    ''' dStopPrice and dLimitPrice are copied by Clone but not stored by ToBinary.
    ''' </summary>
    Public dStopPrice As Double
    Public dLimitPrice As Double

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal oConditionMgr As CConditionManager)
        ' BinaryWriter.Write(String) rejects Nothing, so the three symbol strings and sCondition
        ' need values before writing.
        oBin.Write(sSymbol)
        oBin.Write(sCountry)
        oBin.Write(sExchange)
        oBin.Write(CInt(nSymbolType))
        oBin.Write(fQuantity)
        oBin.Write(CShort(nOrderType))
        oBin.Write(CShort(nOrderEvent))
        oBin.Write(nTBO)
        oBin.Write(dDate.ToUniversalTime.ToOADate)
        oBin.Write(fPrice)
        oBin.Write(fUnderlyerPrice)
        oBin.Write(fCommissions)
        ' The exchange rate comes before the margin here, the reverse of the field declarations,
        ' and FromBinary keeps the same order.
        oBin.Write(fExchangeRate)
        oBin.Write(dMargin)
        oBin.Write(sCondition)
        oBin.Write(nStep)
        oBin.Write(nLegID)
        oBin.Write(bMainSymbol)
        ' The nested CSymbolX record appears only after a False flag, so FromBinary must read the
        ' flag before deciding whether to read it.
        If bMainSymbol = False Then oTradeOnSymbolX.ToBinary(oBin)
        oBin.Write(dPriceFactor)
    End Sub

    Public Overloads Sub FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal oConditionMgr As CConditionManager)
        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = oBin.ReadInt32
        fQuantity = oBin.ReadSingle
        nOrderType = CShort(oBin.ReadInt16)
        nOrderEvent = CShort(oBin.ReadInt16)
        nTBO = oBin.ReadInt32
        dDate = DateTime.FromOADate(oBin.ReadDouble).ToLocalTime
        fPrice = oBin.ReadSingle
        fUnderlyerPrice = oBin.ReadSingle
        fCommissions = oBin.ReadSingle
        fExchangeRate = oBin.ReadSingle
        dMargin = oBin.ReadDouble
        sCondition = oBin.ReadString
        nStep = oBin.ReadInt16
        nLegID = oBin.ReadInt16
        bMainSymbol = oBin.ReadBoolean
        If bMainSymbol = False Then
            oTradeOnSymbolX = New CSymbolX()
            oTradeOnSymbolX.FromBinary(oBin)
        End If
        dPriceFactor = oBin.ReadDouble
    End Sub

    Public Overloads Function FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date, ByVal oConditionsMgr As CConditionManager) As Boolean
        ' Reads the full record first, then requires dDate to appear exactly in the sorted
        ' adActualDates. Unlike COrderStrategy, the date itself is left unchanged.
        FromBinary(oBin, oConditionsMgr)

        Dim nRec As Integer = Array.BinarySearch(adActualDates, dDate)
        If nRec < 0 Then
            Return False
        End If
        Return (nRec >= 0)

    End Function

    Public Function Clone() As COrderTradePlan
        Dim other As New COrderTradePlan

        'Fill other instance with our values
        other.sSymbol = Me.sSymbol
        other.sCountry = Me.sCountry
        other.sExchange = Me.sExchange
        other.nSymbolType = Me.nSymbolType
        other.fQuantity = Me.fQuantity
        other.nOrderType = Me.nOrderType
        other.nOrderEvent = Me.nOrderEvent
        other.nTBO = Me.nTBO
        other.dDate = Me.dDate
        other.fPrice = Me.fPrice
        other.dStopPrice = Me.dStopPrice
        other.dLimitPrice = Me.dLimitPrice
        other.fUnderlyerPrice = Me.fUnderlyerPrice
        other.fCommissions = Me.fCommissions
        other.fExchangeRate = Me.fExchangeRate
        other.dMargin = Me.dMargin
        other.sCondition = Me.sCondition
        other.nStep = Me.nStep
        other.nLegID = Me.nLegID
        other.dPriceFactor = Me.dPriceFactor
        other.bMainSymbol = Me.bMainSymbol
        ' Clones the CSymbolX so the copy does not share that object with this plan.
        If Me.bMainSymbol = False Then other.oTradeOnSymbolX = Me.oTradeOnSymbolX.Clone

        'Return other to the caller
        Return other
    End Function
End Class
