' Holds a symbol's exchange- and country-bound attributes (underlyer, price factor, margin,
' exchange rate and currency indicator) and can stream or clone them. ToBinary and FromBinary use
' one fixed field order with enums as 32-bit integers, and Clone builds its copy through
' Initialize.
Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' additional symbol information that are bound to exchange or country specific
''' </summary>
''' <remarks>
''' not intended for clients
''' </remarks>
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

    ''' <summary>
    ''' Strings are written length-prefixed by BinaryWriter, so each string field must be
    ''' non-Nothing or Write throws ArgumentNullException. FromBinary must mirror this order
    ''' exactly.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        oBin.Write(sSymbol)
        oBin.Write(sCountry)
        oBin.Write(sExchange)
        oBin.Write(CInt(nSymbolType))
        oBin.Write(sUnderlyer)
        oBin.Write(dblPriceFactor)
        oBin.Write(dblMargin)
        oBin.Write(fExchangeRate)
        oBin.Write(CInt(nCurrencyIndicator))
    End Sub
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        sSymbol = oBin.ReadString
        sCountry = oBin.ReadString
        sExchange = oBin.ReadString
        nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
        sUnderlyer = oBin.ReadString
        dblPriceFactor = oBin.ReadDouble
        dblMargin = oBin.ReadDouble
        fExchangeRate = oBin.ReadSingle
        nCurrencyIndicator = CType(oBin.ReadInt32, enuGlobalCurrencyIndicator)
    End Sub
    ''' <summary>
    ''' Parameter order (symbol, underlyer, country, exchange, ...) differs from the field
    ''' declaration order, so callers must pass the underlyer second, as Clone does.
    ''' </summary>
    Public Sub Initialize(ByVal sSymbol As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, _
                          ByVal nSymbolType As enuSymbolType, ByVal dblPriceFactor As Double, ByVal dblMargin As Double, _
                          ByVal fExchangeRate As Single, ByVal nCurrencyIndicator As enuGlobalCurrencyIndicator)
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

    ''' <summary>
    ''' All fields are value types or immutable strings, so the copy is fully independent of this
    ''' instance.
    ''' </summary>
    Public Function Clone() As CSymbolX
        Dim oSymbolX As New CSymbolX

        oSymbolX.Initialize(sSymbol, sUnderlyer, sCountry, sExchange, nSymbolType, _
                            dblPriceFactor, dblMargin, fExchangeRate, nCurrencyIndicator)

        Clone = oSymbolX
    End Function

End Class
