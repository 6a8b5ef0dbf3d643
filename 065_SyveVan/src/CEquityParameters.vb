' Holds the settings of one equity simulation as public fields with no logic; callers read and
' write them directly.
Option Strict On
Option Explicit On

Imports System.Math
Imports System
Imports System.Runtime.InteropServices



<Guid("2FDE4D0D-6440-44AA-8DA5-78EE61BB6AC9")> Public Class CEquityParameters

    Public nTestPeriod As enuSimulationPeriod
    Public dBTStartDate As Date
    Public dBTEndDate As Date
    Public dFTEndDate As Date
    Public dStartDate As Date
    Public dEndDate As Date

    Public nTradeSource As enuSymbolSource
    Public sAccount As String
    Public sList As String
    Public sSymbol As String
    Public sProfile As String

    Public sStrategy As String
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Int16

    Public nBasePeriodicity As enuPeriodicity
    Public nBaseCompression As Int16


    ''' <summary>
    ''' Each limit is a Boolean next to a value with the same stem, such as bWorstDrawdown with
    ''' fWorstDrawdown. The two are stored independently, so nothing here keeps a value in step with
    ''' its flag.
    ''' </summary>
    Public bWorstDrawdown As Boolean
    Public fWorstDrawdown As Single
    Public bWorstTrade As Boolean
    Public fWorstTrade As Single
    Public bProfitFactor As Boolean
    Public fProfitFactor As Single
    Public bReturnDrawdownRatio As Boolean
    Public fReturnDrawdownRatio As Single


    Public dblStartingBalance As Double
    Public nLeverage As Integer

    Public nAllocationMode As enuAllocationMode
    Public bMinPercent As Boolean
    Public fMinPercent As Single

    Public bMaxPercent As Boolean
    Public fMaxPercent As Single
    Public bMinShares As Boolean
    Public nMinShares As Integer

    Public bMaxShares As Boolean
    Public nMaxShares As Integer
    Public bMinAmount As Boolean
    Public dblMinAmount As Double

    Public bMaxAmount As Boolean
    Public dblMaxAmount As Double
    Public bTradeinIncrementsOf As Boolean
    Public nTradeinIncrementsOf As Integer
    Public bAdvisorFilter As Boolean
    Public fAdvisorFilter As Single
    Public bReuseIntradayMoney As Boolean ' If true sell proceeds can be used to buy during that day in cash accounts

    ''' <summary>
    ''' Each element pairs a field with an ascending flag; the array stays Nothing until a caller
    ''' sizes it.
    ''' </summary>
    Public atSortOrder() As typePortSimCompareField

    ''' <summary>
    ''' Only an interface reference is held, so the commission behavior depends on whichever object
    ''' the caller assigns.
    ''' </summary>
    Public oCommissions As ICommissions

End Class
