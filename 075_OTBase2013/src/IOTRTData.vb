' Declares per-symbol data. It covers the symbol's identity fields, real-time values fetched by
' enuField, the loading, reloading and saving of data, and load state and data sets per
' periodicity and compression. Most state queries come in two forms: one with no arguments and a
' PC form that takes periodicity and compression. For example, DataOutdated pairs with
' DataOutdatedPC.
Imports System
Imports System.Runtime.InteropServices

<Guid("325EBF46-EFEB-4C78-9B3D-3FA9C0324507")> Public Interface IOTRTData


    Function AddFieldInterest(ByVal nField As enuField) As Integer
    Function GetRTFieldDate(ByVal nField As enuField) As Date
    Function GetRTFieldString(ByVal nField As enuField) As String
    Function GetRTFieldDouble(ByVal nField As enuField) As Double
    Function GetRTStatistic(ByVal nField As enuField) As String
    Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String
    ''' <summary>
    ''' Returns a Single and writes that value's timestamp into dTimeStamp ByRef.
    ''' </summary>
    Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As DateTime) As Single

    Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
    Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
    Sub SaveData()

    ''' <summary>
    ''' Dispose is a plain member. The interface does not inherit IDisposable, so a Using block
    ''' cannot take an IOTRTData reference.
    ''' </summary>
    Sub Dispose()

#Region "Properties"
    Property Symbol() As String
    Property Name() As String
    Property Country() As String
    Property Exchange() As String
    Property ExchangeAll() As String
    Property SymbolType() As enuSymbolType
    Property Group() As String
    Property SymbolClass() As enuSymbolClass
    Property RelativeSymbol() As String
    Property AllSessions() As Boolean
    ReadOnly Property DataLoadDone() As Boolean
    ''' <summary>
    ''' Default property, so for an IOTRTData d the expression d(nPer, nComp) reads DataLoadDonePC.
    ''' </summary>
    Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property InitialDataLoaded() As Boolean
    ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DataOutdated() As Boolean
    ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
    ReadOnly Property ReferenceCount() As Integer
    ReadOnly Property StreamingData() As Boolean
#End Region

End Interface
