' Declares the data series contract for one symbol at one periodicity and compression. Initialize
' binds the symbol, tick size, timeframe, trade period, manager and auxiliary data objects. Bars
' are held as parallel open, high, low, close, volume, date, time-bar-offset and open-interest
' arrays, readable whole or per record. Bars can be added or replaced, records located by date or
' offset, named calculations attached and refreshed, and related series obtained from the same
' data source.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' Fixed COM interface identifier.
''' </summary>
<Guid("09D4813A-C4B8-45FE-ACD4-25B5D1C67278")> _
Public Interface IOTDP

    ' IOTDPInit properties
    '---------------------------------------

    Sub Initialize(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal dTickSize As Double, _
                   ByVal oTimeframe As IPeriod, _
                   ByVal oTradePeriod As INSTradePeriodPC, _
                   ByVal oDPMgr As IOTDPMgr, _
                   ByVal oCOTCmdtyData As IOTCOTCommodityData, _
                   ByVal oSeasonalityData As IOTSeasonalityData)
    ''' <summary>
    ''' Symbol through TradePeriodPC are read-only, so changing the symbol goes through SetSymbol
    ''' and the timeframe is fixed by what Initialize receives.
    ''' </summary>
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ''' <summary>
    ''' InitialSize is the only writable member in this group.
    ''' </summary>
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC

    ' Peristence properties
    '--------------------------------
    ReadOnly Property NumRec() As Integer
    ''' <summary>
    ''' Each array property returns a whole array of one field.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()

    ' Read/write arrays data access for better performance
    '--------------------------------------
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Per-record accessors take a record index; TBO is the only one that can also be written.
    ''' </summary>
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    ''' <summary>
    ''' ProfitData can be read and assigned.
    ''' </summary>
    Property ProfitData() As IProfitData

    ' Dirty flag
    '--------------

    ReadOnly Property Dirty() As Boolean

    ' Find methods
    '---------------------
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    ''' <summary>
    ''' FindRecordByDate and FindRecordByTBO both map a lookup key to an Integer record number.
    ''' </summary>
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    ''' <summary>
    ''' The conversion takes its own periodicity and compression instead of using the series'
    ''' timeframe.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short) As Date

    ' Calculations related properties, methods and objects
    '---------------------------------------

    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    ''' <summary>
    ''' Calculations are attached as INSCalculations objects and found again by a string identifier.
    ''' </summary>
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    ''' <summary>
    ''' lStartRec gives the record from which the attached calculations are updated.
    ''' </summary>
    Sub UpdateCalculations(ByVal lStartRec As Integer)
    ''' <summary>
    ''' Built-in calculation selected by type and term, with its parameters passed in a ByRef Single
    ''' array.
    ''' </summary>
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, _
                              ByVal nTerm As enuTerm, _
                              ByRef afParam() As Single) As INSCalculations
    ''' <summary>
    ''' Copy has two overloads; the other one takes a record count.
    ''' </summary>
    Overloads Function Copy() As IOTDP
    ' Create a new DP based off of the existing dp
    '--------------------------------------------
    Overloads Function Copy(ByVal nNumRec As Integer) As IOTDP
    ''' <summary>
    ''' Appends one bar given its date, offset and prices; bLastBar is passed with the bar.
    ''' </summary>
    Overloads Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, _
                           ByVal fOpen As Single, ByVal fHigh As Single, _
                           ByVal fLow As Single, ByVal fClose As Single, _
                           ByVal fVolume As Single, ByVal fOpenInt As Single, _
                           ByVal bLastBar As Boolean)

    ' Update arrays
    '---------------------------------------------

    Function AddBarsToDP(ByVal nNumBars As Integer, _
                         ByRef afOpen() As Single, _
                         ByRef afHigh() As Single, _
                         ByRef afLow() As Single, _
                         ByRef afClose() As Single, _
                         ByRef afVolume() As Single, _
                         ByRef adDate() As Date, _
                         ByRef afOpenInt() As Single) As Integer

    ''' <summary>
    ''' Gets a related series by confirmation type at another timeframe; GetDPEx and GetDPExEx name
    ''' the symbol explicitly, and GetDPExEx also takes bKeepReference.
    ''' </summary>
    Function GetDP(ByVal nType As enuDPConfirmation, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short) As IOTDP

    Function GetDPEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short) As IOTDP

    Function GetDPExEx(ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal bKeepReference As Boolean) As IOTDP

    ' Set manipulation methods
    '---------------------------------------
    Sub SetPriceArr(ByVal lNumRec As Integer, _
                    ByRef afOpen() As Single, _
                    ByRef afHigh() As Single, _
                    ByRef afLow() As Single, _
                    ByRef afClose() As Single, _
                    ByRef afVolume() As Single, _
                    ByRef adDate() As Date, _
                    ByRef afOpenInt() As Single)

    ''' <summary>
    ''' Array and count setters replace stored data directly.
    ''' </summary>
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    ''' <summary>
    ''' SetPrice writes all price fields for one record index; SetDate writes that record's date.
    ''' </summary>
    Sub SetPrice(ByVal lNumRec As Integer, _
                 ByVal fOpen As Single, _
                 ByVal fHigh As Single, _
                 ByVal fLow As Single, _
                 ByVal fClose As Single, _
                 ByVal fVolume As Single, _
                 ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, _
                ByRef dDate As Date)


    ' Symbol object access and manipulation
    '-----------------------------------------
    Function GetSymbolObject() As INSSymbol
    ''' <summary>
    ''' Replaces the symbol, country, exchange and type that the read-only properties above report.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                  ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ' Return the pivot point for a given date.
    '-------------------------------------
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

End Interface
