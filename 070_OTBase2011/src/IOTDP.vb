Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of the price series interface; keep it and the member order
''' stable.
''' </summary>
<Guid("77F7CFFC-D6DA-4821-B003-D92F1227C9D2")> _
Public Interface IOTDP

    ''' <summary>
    ''' Symbol identity, tick size, timeframe and the collaborating objects are all given here. The
    ''' matching properties below are read-only, apart from SetSymbol.
    ''' </summary>
    Sub Initialize( _
                ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, _
                ByVal dTickSize As Double, _
                ByVal nPeriodicity As Global.OTBase2011.enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal oTradePeriod As INSTradePeriodPC, _
                ByVal oDPMgr As IOTDPMgr, _
                ByVal oCOTCmdtyData As IOTCOTCommodityData, _
                ByVal oSeasonalityData As IOTSeasonalityData)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double

    'These properties are not/read only in the case of NS
    Property InitialSize() As Integer

    'Trading period simulator for underlying symbol
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC

    'Return number of recs
    ReadOnly Property NumRec() As Integer

    'Prices
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()

    ''' <summary>
    ''' Default property: dp(lRec) returns Open for that record. High, Low and Close take the same
    ''' record index.
    ''' </summary>
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single

    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property ArrDate() As Date()
    ''' <summary>
    ''' [Date] is bracketed because Date is a VB keyword; callers write dp.Date(lRec) or
    ''' dp.[Date](lRec).
    ''' </summary>
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ReadOnly Property ArrTBO() As Integer()
    ''' <summary>
    ''' TBO is settable per record, unlike the price properties.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property ArrOpenInt() As Single()
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property ProfitData() As IProfitData

    ReadOnly Property Dirty() As Boolean

    'Find rec from date
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    ''' <summary>
    ''' Looks up a record by TBO instead of by date.
    ''' </summary>
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Takes periodicity and compression explicitly, so a TBO can be converted for a timeframe
    ''' other than this series' own.
    ''' </summary>
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    'Calcs
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    ''' <summary>
    ''' lStartRec gives the record to start updating calculations from.
    ''' </summary>
    Sub UpdateCalculations(ByVal lStartRec As Int32)

    'Permits to get the calculation values on underlings
    'For OT use only - NS needs to find the buffer directly through Indicators object
    Function GetDPCalculation( _
        ByVal nType As enuDPCalculationType, _
        ByVal nTerm As enuTerm, _
        ByRef afParam() As Single _
        ) As INSCalculations

    'Copy
    Function Copy() As IOTDP
    ''' <summary>
    ''' This overload adds nNumRec; the parameterless overload takes no count.
    ''' </summary>
    Function Copy(ByVal nNumRec As Integer) As IOTDP

    'Add Bar for Tick update
    Sub AddBar(ByVal dDate As Date, _
                ByVal lTBO As Integer, _
                ByVal fOpen As Single, _
                ByVal fHigh As Single, _
                ByVal fLow As Single, _
                ByVal fClose As Single, _
                ByVal fVolume As Single, _
                ByVal fOpenInt As Single, _
                ByVal bLastBar As Boolean)

    'Get underlying DP for units other than points
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    'Public access to confirming symbol used by NS
    'OT DP's cannot be created unless the symbol exists in FL and there is a data provider set for it
    Function GetDPEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short) _
                     As IOTDP

    ''' <summary>
    ''' Same as GetDPEx plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bKeepReference As Boolean) _
                     As IOTDP

    'Safe unprotected methods to set data
    Sub SetPriceArr(ByVal lNumRec As Int32, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    ''' <summary>
    ''' alTBO is passed ByRef.
    ''' </summary>
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Int32)
    Sub SetPrice(ByVal lNumRec As Int32, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    ''' <summary>
    ''' dDate is passed ByRef, so an implementation may write to the caller's variable.
    ''' </summary>
    Sub SetDate(ByVal lNumRec As Int32, ByRef dDate As Date)

    'Returns symbol object used to initialize the DP
    'This method does not exist in OT Base, OTDPMgr should be used
    Function GetSymbolObject() As INSSymbol

    'Defered Initialization
    Sub SetSymbol(ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType)

    'Get Pivot Point for a trade date
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Int32

End Interface
