' Describes one tradable symbol. Initialize takes the symbol, country, exchange, symbol type and
' client, and read-only properties then expose market attributes such as TickSize, LotSize,
' Margin, Leverage and CurrencyRate. Other named fields are read and written through typed Get and
' Set pairs keyed by field name. FieldExists tests a name against an enuFieldType. BeginUpdate and
' EndUpdate are declared as a pair, and Dispose is exposed for callers to end the object's use.
Imports System.Runtime.InteropServices

<Guid("30932ECE-61B4-486A-A07F-3B51D3ADE6B7")> _
Public Interface INSSymbol

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String)
    ''' <summary>
    ''' Takes the same five arguments as Initialize, but it is a Function that returns an INSSymbol,
    ''' while Initialize is a Sub that returns nothing.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol

    Sub Dispose()

    Sub BeginUpdate()
    Sub EndUpdate()

    ReadOnly Property Symbol() As String
    ReadOnly Property DisplaySymbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String  ' individual exchanges separated by commas (no spaces)
    ReadOnly Property ExchangeAll() As String   ' same as main exchange except discontinued exchanges are not returned
    ReadOnly Property EarningsDate() As Date
    ReadOnly Property ConsensusEstimate() As Single
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property LotSize() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double

    ReadOnly Property InFocusList() As Boolean

    ''' <summary>
    ''' The check takes both the field name and an enuFieldType, so the same name can be tested
    ''' against a particular typed accessor before calling it.
    ''' </summary>
    ReadOnly Property FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean

    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' GetDate and SetDate are the only typed accessors with an extra bConfirm flag, and a caller
    ''' must pass it on both the read and the write.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' tDPSymbol is ByRef, so the implementation can fill the caller's tSymbol structure while
    ''' returning an INSSymbol. bAddd and sClient travel with the symbol identity.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As INSSymbol

End Interface
