' Gives access to one instrument's descriptive and trading attributes. Common attributes are
' read-only properties, and the rest are reached through typed Get/Set pairs keyed by field name.
' GetSymbol and GetConfirmSymbol return further INSSymbol objects for other identifiers, so one
' instance can act as a source for others. Dispose is a plain method here and the interface does
' not inherit IDisposable, so a Using block cannot be written around an INSSymbol variable.
Imports System.Runtime.InteropServices

<Guid("C70F6800-835B-4676-AFE0-C4D2BA09AB70")> Public Interface INSSymbol

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String)
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol
    Sub Dispose()
    Sub BeginUpdate()
    Sub EndUpdate()
    ReadOnly Property Symbol() As String
    ReadOnly Property DisplaySymbol() As String

    ReadOnly Property Name() As String
    ReadOnly Property Country() As String

    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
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
    ''' FieldExists takes the field type as well as the name, matching the separate typed accessors
    ''' below.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)

    ''' <summary>
    ''' GetLong and SetLong use Integer, which is 32-bit in .NET, so values beyond about plus or
    ''' minus 2.1 billion do not fit.
    ''' </summary>
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)

    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)

    ''' <summary>
    ''' Only the date accessors take a bConfirm flag, and they take it on both the getter and the
    ''' setter.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)

    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As INSSymbol
End Interface
