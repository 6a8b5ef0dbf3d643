' Declares a symbol object. Initialize binds it to a symbol, country, exchange, type and client.
' Read-only properties expose its trading details. Typed Get and Set pairs read and write fields
' by name. GetSymbol and GetConfirmSymbol return further INSSymbol instances from the same
' identifying arguments.
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
<Guid("12765075-4B8A-49C6-8A58-FBAA42A57599")> _
Public Interface INSSymbol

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
    ''' FieldExists checks a field by name together with an enuFieldType. The accessors below take
    ''' only the name, so each one's type is fixed by which method is called.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' Only the date accessors carry a bConfirm flag, in both GetDate and SetDate.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean

    ''' <summary>
    ''' Takes the same five identifying arguments as GetSymbol, plus a ByRef tSymbol the
    ''' implementation can fill and a bAddd flag.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As INSSymbol

End Interface
