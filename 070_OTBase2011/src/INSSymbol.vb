Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of the symbol interface; keep it and the member order stable.
''' </summary>
<Guid("12C1F611-8027-4B38-B08D-0AEC1E6D9E93")> _
Public Interface INSSymbol

    'Initialization
    Sub Initialize( _
                ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Takes the same four identifiers as Initialize but returns an INSSymbol, for callers that
    ''' need the resulting object rather than reinitializing this one.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType) _
                As INSSymbol
    'Not useful since OT Terminate is called when closing NS
    'but useful to avoid hangups when doing VBScripts against classes
    Sub Dispose()

    'Defered Update
    Sub BeginUpdate()
    ''' <summary>
    ''' Pairs with BeginUpdate. Call it once for every BeginUpdate, also on error paths (for example
    ''' in a Finally block), so deferred updates are not left pending.
    ''' </summary>
    Sub EndUpdate()

    'Standard Symbol properties
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ' Specific properties used by Orders Simulator
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property Margin() As Double
    ''' <summary>
    ''' TypicalPrice is Single while TickSize, PriceFactor and Margin are Double. Mixed arithmetic
    ''' widens to Double, and storing the result back into a Single loses precision.
    ''' </summary>
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date

    'Specific properties used by ForEx
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double

    'Enquiry Routines for a second level of properties - Base
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean

    ''' <summary>
    ''' The field accessors are typed. FieldExists takes an enuFieldType, so check a field with the
    ''' type that matches the accessor you will call.
    ''' </summary>
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)

    Function GetLong(ByVal sField As String) As Int32
    Sub SetLong(ByVal sField As String, ByVal lValue As Int32)

    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)

    ''' <summary>
    ''' GetDate and SetDate are the only field accessors that take bConfirm; pass the same value
    ''' when reading back a date you set.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)

    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    'Different properties for source on the fly - called by data provider manager only
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol

End Interface
