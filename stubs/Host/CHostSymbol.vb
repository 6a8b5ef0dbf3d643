''' <summary>
''' The symbol of a bars file (INSSymbol), as the host hands it to a strategy's run: its name, country, exchange and type
''' are the bars', its margin and price factor those NAME.symbol.txt gives (CHostSymbolFacts; else a stock: price factor
''' 1, no margin); lot size, leverage and currency rate 1. The host stand-in has no symbol database, so the other members fail.
''' </summary>
Public Class CHostSymbol
    Implements INSSymbol

    Private ReadOnly moDP As CBarsDP

    Public Sub New(ByVal oDP As CBarsDP)
        moDP = oDP
    End Sub

    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) Implements INSSymbol.Initialize
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sClient As String) As INSSymbol Implements INSSymbol.GetSymbol
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub Dispose() Implements INSSymbol.Dispose
    End Sub
    Public Sub BeginUpdate() Implements INSSymbol.BeginUpdate
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Sub EndUpdate() Implements INSSymbol.EndUpdate
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public ReadOnly Property Symbol() As String Implements INSSymbol.Symbol
        Get
            Return moDP.Symbol
        End Get
    End Property
    Public ReadOnly Property DisplaySymbol() As String Implements INSSymbol.DisplaySymbol
        Get
            Return moDP.Symbol
        End Get
    End Property
    Public ReadOnly Property Name() As String Implements INSSymbol.Name
        Get
            Return moDP.Symbol
        End Get
    End Property
    Public ReadOnly Property Country() As String Implements INSSymbol.Country
        Get
            Return moDP.Country
        End Get
    End Property
    Public ReadOnly Property Exchange() As String Implements INSSymbol.Exchange
        Get
            Return moDP.Exchange
        End Get
    End Property
    Public ReadOnly Property MainExchange() As String Implements INSSymbol.MainExchange
        Get
            Return moDP.Exchange
        End Get
    End Property
    Public ReadOnly Property ExchangeAll() As String Implements INSSymbol.ExchangeAll
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property EarningsDate() As Date Implements INSSymbol.EarningsDate
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property ConsensusEstimate() As Single Implements INSSymbol.ConsensusEstimate
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property BrokerRoute() As String Implements INSSymbol.BrokerRoute
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property SymbolType() As enuSymbolType Implements INSSymbol.SymbolType
        Get
            Return moDP.SymbolType
        End Get
    End Property
    Public ReadOnly Property TickSize() As Double Implements INSSymbol.TickSize
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    ''' <summary>A stock is no commodity.</summary>
    Public ReadOnly Property Commodity() As String Implements INSSymbol.Commodity
        Get
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property PriceFactor() As Double Implements INSSymbol.PriceFactor
        Get
            Return moDP.Facts.PriceFactor
        End Get
    End Property
    Public ReadOnly Property LotSize() As Double Implements INSSymbol.LotSize
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property Margin() As Double Implements INSSymbol.Margin
        Get
            If moDP.Facts.Margin.HasValue Then Return moDP.Facts.Margin.Value
            Throw New NotSupportedException("no margin of " & moDP.Symbol & " is given (" & moDP.Symbol & ".symbol.txt)")
        End Get
    End Property
    Public ReadOnly Property TypicalPrice() As Single Implements INSSymbol.TypicalPrice
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property FirstNoticeDate() As Date Implements INSSymbol.FirstNoticeDate
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property Pip() As Double Implements INSSymbol.Pip
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property Spread() As Double Implements INSSymbol.Spread
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property Leverage() As Double Implements INSSymbol.Leverage
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator Implements INSSymbol.GlobalCurrencyIndicator
        Get
            Throw New NotSupportedException("the host stand-in has no symbol database")
        End Get
    End Property
    Public ReadOnly Property CurrencyRate() As Double Implements INSSymbol.CurrencyRate
        Get
            Return 1
        End Get
    End Property
    Public ReadOnly Property InFocusList() As Boolean Implements INSSymbol.InFocusList
        Get
            Return True
        End Get
    End Property
    Public Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean Implements INSSymbol.FieldExists
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Function GetString(ByVal sField As String) As String Implements INSSymbol.GetString
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub SetString(ByVal sField As String, ByVal sValue As String) Implements INSSymbol.SetString
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function GetLong(ByVal sField As String) As Integer Implements INSSymbol.GetLong
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub SetLong(ByVal sField As String, ByVal lValue As Integer) Implements INSSymbol.SetLong
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function GetDouble(ByVal sField As String) As Double Implements INSSymbol.GetDouble
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub SetDouble(ByVal sField As String, ByVal dValue As Double) Implements INSSymbol.SetDouble
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date Implements INSSymbol.GetDate
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date) Implements INSSymbol.SetDate
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function GetBoolean(ByVal sField As String) As Boolean Implements INSSymbol.GetBoolean
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean) Implements INSSymbol.SetBoolean
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Sub
    Public Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean Implements INSSymbol.SymbolExistsInFL
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean, sClient As String) As INSSymbol Implements INSSymbol.GetConfirmSymbol
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
End Class
