''' <summary>
''' Describes a traded instrument (symbol, country, exchange, type, underlyer, price factor, margin,
''' exchange rate and currency) and writes it as a flat record that FromBinary reads back in the
''' same order.
''' </summary>
Public Class CSymbolX
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public sUnderlyer As String
    Public dblPriceFactor As Double
    Public dblMargin As Double
    Public fExchangeRate As Single
    Public nCurrencyIndicator As enuGlobalCurrencyIndicator

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(sSymbol)
        oBin.Write(sCountry)
        oBin.Write(sExchange)
        ' Enums are stored as Int32 and cast back on read.
        oBin.Write(CInt(nSymbolType))
        oBin.Write(sUnderlyer)
        oBin.Write(dblPriceFactor)
        oBin.Write(dblMargin)
        oBin.Write(fExchangeRate)
        oBin.Write(CInt(nCurrencyIndicator))
    End Sub

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = oBin.ReadInt32
        sUnderlyer = oBin.ReadString
        dblPriceFactor = oBin.ReadDouble
        dblMargin = oBin.ReadDouble
        fExchangeRate = oBin.ReadSingle
        nCurrencyIndicator = CType(oBin.ReadInt32, enuGlobalCurrencyIndicator)
    End Sub

    ''' <summary>
    ''' The parameter order differs from both the field order and the stream order: the underlyer
    ''' comes second here, and callers such as Clone must pass it in that position.
    ''' </summary>
    Public Sub Initialize(ByVal sSymbol As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dblPriceFactor As Double, ByVal dblMargin As Double, ByVal fExchangeRate As Single, ByVal nCurrencyIndicator As enuGlobalCurrencyIndicator)
        Me.sSymbol = sSymbol
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nSymbolType = nSymbolType
        Me.sUnderlyer = sUnderlyer
        Me.dblPriceFactor = dblPriceFactor
        Me.dblMargin = dblMargin
        Me.fExchangeRate = fExchangeRate
        Me.nCurrencyIndicator = nCurrencyIndicator
    End Sub

    Public Function Clone() As CSymbolX
        Dim oSymbol As New CSymbolX
        oSymbol.Initialize(sSymbol, sUnderlyer, sCountry, sExchange, nSymbolType, dblPriceFactor, dblMargin, fExchangeRate, nCurrencyIndicator)
        Return oSymbol
    End Function

End Class
