Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices ' for COM Visibility attributes

''' <summary>
''' The Guid fixes this interface's COM identity. Keep it and the member order for COM clients
''' already built against it.
''' </summary>
<Guid("37E97C64-6ACD-4FA6-9A85-AC04C7F137F2")> _
Public Interface INSSymbol
    ' NSSymbol object
    '
    ' Description:
    ' Object that stores information about the symbol
    ' Throughout OT, symbols are not plain string anymore but an object,
    ' Because the properties of an object (point value, tick size, ...) depends
    ' on the overall financial information provider.
    ' The Symbol object is created by CTelvoDexager for example, filled
    ' with information through this financial provider and passed
    ' to almost all places in OT that need symbol-related information.    
    '
    ' Release History:
    ' Darkstar 13.00  Release
    ' Hurricane13.10  - Correction (GetBoolean, SetBoolean)   - 10/30/2003
    '                 - Add BrokerRoute                       - 11/27/2003
    '                 - Add ItemExists                        - 11/28/2003
    '                 - Add Pip                               - 11/28/2003
    '                 - Add Global currency indicator feature - 01/30/2004


    Sub Initialize(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Takes the same four keys as Initialize, but returns a symbol object instead of setting up
    ''' this one.
    ''' </summary>
    Function GetSymbol(ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType) As INSSymbol
    ''' <summary>
    ''' This Dispose is a plain member, not IDisposable, so a Using block cannot be written on an
    ''' INSSymbol reference. Callers have to call it themselves.
    ''' </summary>
    Sub Dispose()
    Sub BeginUpdate()
    Sub EndUpdate()

    ' -------------------- Properties --------------------------------------

    ReadOnly Property Symbol() As String
    ReadOnly Property Name() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property BrokerRoute() As String

    ReadOnly Property SymbolType() As enuSymbolType

    ' NOTE: INFORMATION BELOW IS IN THE LOCAL CURRENCY OF
    '       THE MARKET IF NO GLOBAL CURRENCY INDICATOR IS USED

    ' Description: Tick size of the symbol
    ReadOnly Property TickSize() As Double

    ' Descripion: Commodity of the symbol
    ReadOnly Property Commodity() As String

    ' Description: Price factor of the symbol (e.g. gold is 100)
    ReadOnly Property PriceFactor() As Double

    ' Description: Margin of the symbol
    ReadOnly Property Margin() As Double

    ' Description: Typical price of the symbol where:
    '               1. the value is not as time sensitive as the market price
    '               2. on the scale of the price axis of a stock chart
    '                  with the value thickness of typically two to five pixels.
    ReadOnly Property TypicalPrice() As Single

    ' Description: First notice date of the symbol
    ReadOnly Property FirstNoticeDate() As Date

    ' Description: Pip value of the symbol
    ReadOnly Property Pip() As Double

    ' Description: Spread value of the symbol
    ReadOnly Property Spread() As Double   '<PERSIST>

    ' Description : Leverage value of the symbol
    ReadOnly Property Leverage() As Double

    ' Description: Gives the current value of the Global currency indicator
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator

    ' Description: the rate that will be applied to the above currency information
    ReadOnly Property CurrencyRate() As Double

    ' -------------------- Field Methods --------------------------------------

    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    ''' <summary>
    ''' Each Get/Set pair handles one value type. Call FieldExists with the matching enuFieldType
    ''' first, since what a getter returns for an absent field is left to the implementation.
    ''' </summary>
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    ''' <summary>
    ''' Despite the name, the value is a 32-bit Integer, so numbers outside -2,147,483,648 to
    ''' 2,147,483,647 cannot pass through SetLong or GetLong.
    ''' </summary>
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)

    ' -------------------- Symbol Requester --------------------------------------
    '
    ' Description: The symbol requester creates a symbol as requested by DLLs. It
    '   keeps track of the symbols it requested in a support symbol list to keep
    '   from losing information.

    ' Description: Return if symbol is in per user support symbol list
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean

    ' Description: Gets a user confirmed symbols
    ' Parameters: asSymbol, asCountry, asExchange - the support symbol information
    ' Parameters: nSymbolType - the support symbol type
    ' Parameters: tDPSymbol - the DP symbol information
    ' Parameters: bAddd - which symbol list to use
    ' Returns: INSSymbol - a symbol
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByRef tDPSymbol As OTBase2013.tSymbol, _
        ByVal bAddd As Boolean) As INSSymbol

End Interface
