' Describes a symbol record: its identity (symbol, country, exchange, type), its contract and
' pricing attributes, and a typed field store that is read and written by field name. Fields are
' accessed through a Get/Set pair for each type (String, Integer, Double, Date, Boolean), and
' FieldExists checks a name against an enuFieldType. BeginUpdate and EndUpdate bracket edits of
' the field list, and Dispose releases the object. Initialize, GetSymbol and GetConfirmSymbol all
' take the same symbol, country, exchange and type arguments plus a client string.
Option Strict Off
Option Explicit On 

' INSSymbol	

''' <summary>
''' Summary of INSSymbol.
''' </summary>
<Runtime.InteropServices.Guid("D83E7C89-2FF5-4D14-972B-29EF5B92C9AC")> _
   Public Interface INSSymbol



	' Initialize the class
	Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String)
	''' <summary>
	''' GetSymbol takes the same arguments as Initialize but returns an INSSymbol, so a caller can
	''' obtain another symbol object through this one.
	''' </summary>
	Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol

	' Dispose the class
	Sub Dispose()


	' Update the field list
	Sub BeginUpdate()

	' Update all new entries in the field list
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

	Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
	Function GetString(ByVal sField As String) As String
	Sub SetString(ByVal sField As String, ByVal sValue As String)

	''' <summary>
	''' GetLong and SetLong use Integer, which is 32-bit in VB.NET, the same width as a VB6 Long.
	''' </summary>
	Function GetLong(ByVal sField As String) As Integer
	Sub SetLong(ByVal sField As String, ByVal lValue As Integer)

	Function GetDouble(ByVal sField As String) As Double
	Sub SetDouble(ByVal sField As String, ByVal dValue As Double)

	''' <summary>
	''' Only the Date accessors take a bConfirm flag, and they take it in both the getter and the
	''' setter.
	''' </summary>
	Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
	Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)

	Function GetBoolean(ByVal sField As String) As Boolean
	Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

	Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
	''' <summary>
	''' tDPSymbol is ByRef, so the implementation can write a tSymbol back into the caller's
	''' variable.
	''' </summary>
	Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, ByVal sClient As String) As INSSymbol

End Interface
