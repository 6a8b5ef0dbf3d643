Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
''' <summary>
''' One simulated order with its symbol, dates, prices, quantity and protection data. SignalDesc is
''' its only logic.
''' </summary>
<Guid("8443DB3A-1995-4A03-85EB-57777D399935")> _
Public Class CEquityOrder

  ' Note: Update OrderInPortSim.CopyValuesFromOrderObj after adding/modifying string/array field(s)
  Public nTradeID As Integer
  Public sSymbol As String
  ' option only
  Public sBaseSymbol As String
  Public sCountry As String
  Public sExchange As String
  Public nSymbolType As enuSymbolType
  Public nBaseSymbolType As enuSymbolType
  Public oTradeOnSymbolX As CSymbolX
  Public nLegID As Integer

  Public sStrategy As String
  Public nTradeplanOrderIndex As Integer
  Public nADV As Integer
  Public tBTStats As TSTATS

  Public dPriceFactor As Double
  Public dMargin As Double
  Public dDate As Date
  Public dSigDate As Date
  Public dPrevDate As Date
  Public dPriceDate As Date
  Public bLong As Boolean
  ' so orders in SMenu or RCMenu are left blank, but are still checked for pyramiding (when trailing buy/sell steps are used)
  Public bNewPosition As Boolean
  Public bExit As Boolean
  Public sCondition As String
  Public nOrderType As IOrder.enuOrderType
  Public fQuantity As Single
  Public fCommissions As Single
  Public fCurrentPrice As Single
  Public fUnderlyerPrice As Single
  Public fMarginPrice As Single

  ' Current Exchange rate is used to convert Amounts from Symbol currency to Investor portfolio Base currency
  ' i.e. from Symbol's Currency to Currency.US$ (for use in Portfolio sim)
  Public fCurrentExchangeRate As Single
  ' Previous Exchange rate i.e. Exchange rate on PrevDate
  Public fPreviousPrice As Single
  Public fPreviousExchangeRate As Single
  ' investment amount in US$ for the order currency
  Public fInvestment As Single
  Public bCash As Boolean
  Public nUniqueStepID As Integer
  Public fRankValue As Single
  Public sVotedStrategy As String
  Public bPendingSignal As Boolean

  Public bPriceNotFound As Boolean

  Public bUsedForProtection As Boolean
  Public fQuantityForProtection As Single
  ' trade profit/ market level profit
  Public dProfit As Double

  ''' <summary>
  ''' Nothing until assigned. Being a HashSet, adding a state that is already present has no effect.
  ''' </summary>
  Public colMarketStates As HashSet(Of String)

  ''' <summary>
  ''' There are four possible texts. For example, bLong False with bPendingSignal True gives
  ''' "Forming Short", and both False gives "Short".
  ''' </summary>
  Public ReadOnly Property SignalDesc() As String
    Get
      Dim s As String = String.Empty
      Try
        SignalDesc = If(bLong, If(bPendingSignal, "Forming Long", "Long"), If(bPendingSignal, "Forming Short", "Short"))
      Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), s)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
      End Try
    End Get
  End Property

End Class
