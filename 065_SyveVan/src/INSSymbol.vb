' Declares the COM-visible contract for a symbol record. Initialize and GetSymbol identify a
' symbol by symbol, country, exchange and symbol type. Read-only properties expose market
' attributes, and typed Get/Set pairs read and write named fields, with FieldExists testing a
' field name against an enuFieldType first. Dispose is an ordinary member, not
' IDisposable.Dispose, so a Using block does not apply to this interface.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface ----> INSSymbol
<Guid("00d3c7cf-cb32-4583-8979-ead5e3d2490e")> Public Interface INSSymbol

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Takes the same four identifying arguments as Initialize but returns an INSSymbol, so it can
    ''' hand back another object instead of re-initialising this one.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol
    Sub Dispose()
    Sub BeginUpdate()
    Sub EndUpdate()

    ReadOnly Property Symbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double

    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean

    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)

    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)

    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)

    ''' <summary>
    ''' Unlike the other typed pairs, the date accessors also take a bConfirm flag alongside the
    ''' field name.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)

    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    ''' <summary>
    ''' Only a Boolean comes back, so the caller learns whether the symbol is present but gets
    ''' nothing else about it.
    ''' </summary>
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' tDPSymbol is ByRef, so the implementation can write into the caller's tSymbol value as well
    ''' as returning an INSSymbol.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol

End Interface
