' Describes one symbol: descriptive and trading properties, plus typed Get and Set accessors keyed
' by a field-name string. FieldExists takes a name and an enuFieldType, so a caller can test for a
' field before calling a typed accessor. GetSymbol and GetConfirmSymbol return other INSSymbol
' objects from the same identifying arguments that Initialize takes. So one instance can also be
' used to reach others.
Option Strict On
<Runtime.InteropServices.Guid("7023DFAA-324A-41CE-904C-17809B820BCF")> Public Interface INSSymbol

  Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String)
  Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol
  ''' <summary>
  ''' Dispose is declared directly and this interface does not inherit IDisposable, so a Using block
  ''' cannot be written on a variable of this interface type.
  ''' </summary>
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
  ''' Each typed Get has a Set partner for the same field name and type: String, Long (Integer),
  ''' Double, Date and Boolean.
  ''' </summary>
  Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
  Function GetString(ByVal sField As String) As String
  Sub SetString(ByVal sField As String, ByVal sValue As String)
  Function GetLong(ByVal sField As String) As Integer
  Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
  Function GetDouble(ByVal sField As String) As Double
  Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
  ''' <summary>
  ''' The Date accessors take an extra bConfirm flag that the other typed accessors lack, and
  ''' SetDate places it before the value.
  ''' </summary>
  Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
  Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
  Function GetBoolean(ByVal sField As String) As Boolean
  Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
  ''' <summary>
  ''' SymbolExistsInFL takes a bAdd flag beside the symbol string.
  ''' </summary>
  Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
  ''' <summary>
  ''' tDPSymbol is ByRef, so the call can fill in the caller's tSymbol as well as returning the
  ''' symbol object.
  ''' </summary>
  Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, sClient As String) As INSSymbol

End Interface
