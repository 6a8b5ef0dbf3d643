' Describes one executable trade leg (symbol identity, quantity, date, prices, commissions,
' margin, exchange rate and the strategy step and leg that produced it) and can stream and clone
' itself. When bMainSymbol is False the leg also owns a CSymbolX for the symbol actually traded,
' which ToBinary, FromBinary and Clone handle as a nested block placed between the flag and the
' price factor.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B24F0351-52AB-4F0F-9AAC-BD98571A1545")> _
Public Class COrderTradePlan

    'Identifies the Symbol to Trade
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType

    'Trade Information to Execute
    Public fQuantity As Single
    Public nTBO As Integer
    Public dDate As Date
    Public fPrice As Single
    Public fUnderlyerPrice As Single
    Public fCommissions As Single
    Public dMargin As Double
    Public fExchangeRate As Single


    'selected condition index
    Public nConditionIndex As Integer
    ''' <summary>
    ''' Marshalled to COM as a BSTR; it is not written by ToBinary or copied by Clone.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sCondition As String

    'strategy step from which trade was created
    Public nStep As Short

    Public nLegID As Short

    'true=primary symbol
    'false=secondary symbol to be traded on -> oTradeOnSymbolX will not be null
    Public bMainSymbol As Boolean = True

    'only valid for options => 
    '- oTradeOnSymbolX            = underlyer symbol
    '- sSymbol = option symbol    = sOptionUnderlyerSymbol + Chr(13) + sOptionSymbol
    Public oTradeOnSymbolX As CSymbolX
    Public dPriceFactor As Double ' usually = oTradeOnSymbolX.dPriceFactor

#Region " Serialization"
    ''' <summary>
    ''' Strings use BinaryWriter's length-prefixed format, so a Nothing symbol, country or exchange
    ''' throws ArgumentNullException. The exchange rate is written before the margin, and FromBinary
    ''' reads them in that same order.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As IO.BinaryWriter)
        oBin.Write(sSymbol)
        oBin.Write(sCountry)
        oBin.Write(sExchange)
        oBin.Write(CInt(nSymbolType))
        oBin.Write(fQuantity)
        oBin.Write(nTBO)
        oBin.Write(dDate.ToOADate())
        oBin.Write(fPrice)
        oBin.Write(fUnderlyerPrice)
        oBin.Write(fCommissions)
        oBin.Write(fExchangeRate)
        oBin.Write(dMargin)
        oBin.Write(nConditionIndex)
        oBin.Write(nStep)
        oBin.Write(nLegID)
        oBin.Write(bMainSymbol)
        ' A non-main leg needs oTradeOnSymbolX set, otherwise this call throws
        ' NullReferenceException.
        If bMainSymbol = False Then oTradeOnSymbolX.ToBinary(oBin)
        oBin.Write(dPriceFactor)

    End Sub
    Public Sub FromBinary(ByVal oBin As IO.BinaryReader)
        sSymbol = oBin.ReadString()
        sCountry = oBin.ReadString()
        sExchange = oBin.ReadString()
        nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
        fQuantity = oBin.ReadSingle()
        nTBO = oBin.ReadInt32()
        dDate = Date.FromOADate(oBin.ReadDouble())
        fPrice = oBin.ReadSingle()
        fUnderlyerPrice = oBin.ReadSingle()
        fCommissions = oBin.ReadSingle()
        fExchangeRate = oBin.ReadSingle()
        dMargin = oBin.ReadDouble()
        nConditionIndex = oBin.ReadInt32
        nStep = oBin.ReadInt16()
        nLegID = oBin.ReadInt16()

        bMainSymbol = oBin.ReadBoolean()
        ' The flag just read decides whether a nested CSymbolX block follows; for a main symbol
        ' the next value is directly the price factor.
        If bMainSymbol = False Then
            oTradeOnSymbolX = New CSymbolX
            oTradeOnSymbolX.FromBinary(oBin)
        End If
        dPriceFactor = oBin.ReadDouble()
    End Sub
    ''' <summary>
    ''' Copies every serialized field; the nested CSymbolX is cloned rather than shared, so editing
    ''' the clone's traded symbol leaves this plan unchanged.
    ''' </summary>
    Public Function Clone() As COrderTradePlan
        Dim oClone As New COrderTradePlan
        oClone.sSymbol = sSymbol
        oClone.sCountry = sCountry
        oClone.sExchange = sExchange
        oClone.nSymbolType = nSymbolType
        oClone.fQuantity = fQuantity
        oClone.nTBO = nTBO
        oClone.dDate = dDate
        oClone.fPrice = fPrice
        oClone.fUnderlyerPrice = fUnderlyerPrice
        oClone.fCommissions = fCommissions
        oClone.fExchangeRate = fExchangeRate
        oClone.dMargin = dMargin
        oClone.nConditionIndex = nConditionIndex
        oClone.nStep = nStep
        oClone.nLegID = nLegID
        oClone.dPriceFactor = dPriceFactor

        oClone.bMainSymbol = bMainSymbol
        If bMainSymbol = False Then oClone.oTradeOnSymbolX = oTradeOnSymbolX.Clone

        Clone = oClone
    End Function

#End Region

End Class
