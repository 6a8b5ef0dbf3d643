Imports System.Runtime.InteropServices

''' <summary>
''' The numbering differs from enuTestPeriod, where enuBackTest is 1 and enuForwardTest is 2; here
''' they are 0 and 1.
''' </summary>
<Guid("FFD38DF0-40C4-4B79-B66A-E46294089CDB")>
Public Enum enuSimulationPeriod
    ''' <summary>
    ''' Back test only positios
    ''' </summary>
    enuBackTest = 0
    ''' <summary>
    ''' Forward test only positos
    ''' </summary>
    enuForwardTest = 1
    ''' <summary>
    ''' Both backtest and forward test
    ''' </summary>
    enuBoth = 2

    ''' <summary>
    ''' Data range check positions
    ''' </summary>
    enuDateRange = 3
End Enum
<Guid("E11DC375-703F-4C37-AD10-AE9432387E52")>
Public Enum enuPositionUnit
    enuDollars = 0
    enuShares
End Enum

<Guid("5C418C35-3598-4ED8-84A1-55125961A05F")>
Public Enum enuSystemSignalsMethod
    enuSystemSignalsMethodOFF = 0
    enuSystemSignalsMethodANY = 1
    enuSystemSignalsMethodALL = 2
    enuSystemSignalsMethodPERCENT = 3
End Enum

<Guid("FAFDCC4F-283C-4658-941A-A11963BC3907")>
Public Enum enuParamType
    ''' <summary>
    ''' Currently defaults to double
    ''' </summary>
    ''' <remarks></remarks>
    enuParamTypeFloat = 0
    ''' <summary>
    ''' Implicit values continue from 0: Integer 1, Boolean 2, String 3, Enum 4, Period 5 and Plot
    ''' 6.
    ''' </summary>
    enuParamTypeInteger
    enuParamTypeBoolean
    enuParamTypeString
    enuParamTypeEnum
    enuParamTypePeriod
    enuParamTypePlot
End Enum

<Guid("8F5C3FEA-9F6E-4A52-8041-50A359060857")>
Public Enum enuPortSimCompareField
    ''' <summary>
    ''' enuStart and enuEnd reuse 0 and 16, the values of enuNone and enuStrategy, to bound a range.
    ''' enuStart to enuEnd spans 17 values.
    ''' </summary>
    enuNone = 0
    enuStart = 0
    enuLongShort = 1
    enuSymbol = 2
    enuExchange = 3
    enuAdvisor = 4
    enuBTHR = 5
    enuBTAPR = 6
    enuBTNumLongs = 7
    enuBTNumShorts = 8
    enuBTNumTrades = 9
    enuBTNumProfitableLongs = 10
    enuBTNumProfitableShorts = 11
    enuBTNumProfitableTrades = 12
    enuBTNetProfit = 13
    enuBTAvgProfitPerTrade = 14
    enuBTNumDaysInTrade = 15
    enuStrategy = 16
    enuEnd = 16
End Enum
