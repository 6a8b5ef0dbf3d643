' Holds one trading position's entry price, quotes, order settings and option contract, and reads
' the option's close, IV and interest per record from the option data of a daily data provider.
' The constructor fixes the provider and the historical flag once. Each lookup then fetches the
' contract by msSymbol, taking it from the historical list when mbHistorical is set and from the
' current list otherwise. OptionLast(nDailyRec), IV, Interest, IsLastRec and IsLastRecDate all
' read moDP, so they need a position built with a provider that is not Nothing. Clone builds a new
' position on the same provider and copies the stored fields into it.
Option Strict On

''' <summary>
''' A position with entry and quote data. Option history is looked up by msSymbol through a daily
''' data provider.
''' </summary>
Public Class CPositionInfo
    ''' <summary>
    ''' Set only in the constructor, and there only when a provider is given. It is then a daily
    ''' provider with compression 1, and Clone hands the same object to the copy.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Chooses GetHistOptionContract over GetOptionContract in every lookup. When True, it also
    ''' turns off the IVActual shortcut in IV.
    ''' </summary>
    Private mbHistorical As Boolean
    Private mbOpen As Boolean
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnLegID As Integer
    Private mfEntryPrice As Single
    Private mfStockPriceAtEntry As Single
    Private mfQuantity As Single
    Private mfBid As Single
    Private mfAsk As Single
    Private mfLast As Single
    Private mfVolume As Single
    ''' <summary>
    ''' Backs IVActual. IV returns it in place of contract history for a live position on the last
    ''' record.
    ''' </summary>
    Private mfIV As Single
    Private mfTheoValueAdjustment As Single
    Private mdMargin As Double
    Private moContract As IOption

    Private mnOrderClass As IOrder.enuOrderClass
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single
    Private mnOptionRoll As Integer
    'Following new member added for VT5797
    Private mfPairPrice1 As Single
    Private mfPairPrice2 As Single
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single

    ''' <summary>
    ''' If oDP is Nothing, moDP stays Nothing and bHistorical is ignored, so the members that read
    ''' moDP cannot be used.
    ''' </summary>
    Public Sub New(ByVal oDP As CNSDPBase, ByVal bHistorical As Boolean)
        ' This reads as (oDP Is Nothing) = False, so the block runs only when a provider is given.
        If oDP Is Nothing = False Then
            ' A provider with any other periodicity or compression is replaced by a daily,
            ' compression 1 provider, so nDailyRec arguments index daily records.
            If oDP.Periodicity <> enuPeriodicity.enuPeriodDaily OrElse oDP.Compression <> 1 Then
                ' For example, a weekly provider, or a daily one with compression 5, is swapped
                ' for a daily, compression 1 provider. Only the local ByVal reference changes, so
                ' the caller's variable still points to the provider it passed.
                oDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
            End If
            moDP = oDP
            mbHistorical = bHistorical
        End If
    End Sub

    ''' <summary>
    ''' moDP is already daily with compression 1, so the constructor call keeps it as it is and does
    ''' not call GetDP again.
    ''' </summary>
    Public Overloads Function Clone() As CPositionInfo

        ' The clone shares the same data provider and the same Contract object. The
        ' pair prices and weights are not copied.
        Dim oClone As CPositionInfo = New CPositionInfo(moDP, mbHistorical) With {
            .Open = Me.mbOpen,
            .Symbol = Me.msSymbol,
            .Country = Me.msCountry,
            .Exchange = Me.msExchange,
            .SymbolType = Me.mnSymbolType,
            .LegID = Me.mnLegID,
            .EntryPrice = Me.mfEntryPrice,
            .StockPriceAtEntry = Me.mfStockPriceAtEntry,
            .Quantity = Me.mfQuantity,
            .Ask = Me.mfAsk,
            .Bid = Me.mfBid,
            .Last = Me.mfLast,
            .Volume = Me.mfVolume,
            .IVActual = Me.mfIV,
            .Margin = Me.mdMargin,
            .Contract = Me.moContract,
            .TheoValueAdjustment = Me.mfTheoValueAdjustment,
            .OrderClass = Me.mnOrderClass,
            .OptionITM = Me.mbOptionITM,
            .OptionExpiration = Me.mnOptionExpiration,
            .OptionOffsetAmount = Me.mfOptionOffsetAmount,
            .OptionRoll = Me.mnOptionRoll}

        Return oClone
    End Function

    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property
    Public Property Exchange() As String
        Get
            Return msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property
    Public Property SymbolType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property

    Public Property LegID() As Integer
        Get
            Return mnLegID
        End Get
        Set(ByVal Value As Integer)
            mnLegID = Value
        End Set
    End Property
    Public Property Open() As Boolean
        Get
            Return mbOpen
        End Get
        Set(ByVal Value As Boolean)
            mbOpen = Value
        End Set
    End Property

    Public Property EntryPrice() As Single
        Get
            Return mfEntryPrice
        End Get
        Set(ByVal Value As Single)
            mfEntryPrice = Value
        End Set
    End Property

    Public Property StockPriceAtEntry() As Single
        Get
            Return mfStockPriceAtEntry
        End Get
        Set(ByVal Value As Single)
            mfStockPriceAtEntry = Value
        End Set
    End Property

    Public Property Quantity() As Single
        Get
            Return mfQuantity
        End Get
        Set(ByVal Value As Single)
            mfQuantity = Value
        End Set
    End Property

    Public Property Bid() As Single
        Get
            Return mfBid
        End Get
        Set(ByVal Value As Single)
            mfBid = Value
        End Set
    End Property
    Public Property Ask() As Single
        Get
            Return mfAsk
        End Get
        Set(ByVal Value As Single)
            mfAsk = Value
        End Set
    End Property
    Public Property Last() As Single
        Get
            Return mfLast
        End Get
        Set(ByVal Value As Single)
            mfLast = Value
        End Set
    End Property

    Public Property Volume() As Single
        Get
            Return mfVolume
        End Get
        Set(ByVal Value As Single)
            mfVolume = Value
        End Set
    End Property

    Public Property IVActual() As Single
        Get
            Return mfIV
        End Get
        Set(ByVal Value As Single)
            mfIV = Value
        End Set
    End Property

    ''' <summary>
    ''' Historical positions use the historical contract list. Returns 0 when no contract is found,
    ''' which is the default of a function that ends without Return.
    ''' </summary>
    Public Function OptionLast(ByVal nDailyRec As Integer) As Single
        Dim oContract As IOptionContract
        ' The contract is looked up again on every call and nothing is cached, so a new Symbol
        ' takes effect at the next call.
        If mbHistorical Then
            oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oContract = moDP.OptionData.GetOptionContract(msSymbol)
        End If
        If oContract Is Nothing = False Then
            ' nDailyRec is passed unchanged with the daily provider, so 0 is the first daily
            ' record and NumRec - 1 is the last.
            Return oContract.HistClose(moDP, nDailyRec)
        End If
    End Function

    ''' <summary>
    ''' Uses the caller's provider and record index as given, with no daily conversion.
    ''' </summary>
    Public Function OptionLast(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
        Dim oContract As IOptionContract
        If mbHistorical Then
            ' A provider with another periodicity is used as given, so nRec must index that
            ' provider's own records. The stored mbHistorical still picks which contract list is
            ' searched.
            oContract = oDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oContract = oDP.OptionData.GetOptionContract(msSymbol)
        End If
        If oContract Is Nothing = False Then
            Return oContract.HistClose(oDP, nRec)
        End If
    End Function

    Public Function IV(ByVal nDailyRec As Integer) As Single
        Dim oContract As IOptionContract
        If mbHistorical Then
            oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            ' For live positions, the last record returns the stored IVActual instead of the
            ' contract's history.
            If moDP.NumRec - 1 = nDailyRec Then
                Return IVActual
            Else
                ' For example, with 250 daily records, nDailyRec 249 takes the stored IVActual and
                ' 248 reaches this lookup.
                oContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If
        End If
        ' Returns 0 when no contract is found.
        If oContract Is Nothing = False Then
            ' Historical positions always come here, including on the last record, so IVActual
            ' plays no part for them.
            Return oContract.HistIV(moDP, nDailyRec)
        End If

    End Function

    ''' <summary>
    ''' Uses the stored daily provider, so the index is a daily record number. For example, with 250
    ''' records only nRec 249 gives True.
    ''' </summary>
    Public Function IsLastRec(ByVal nRec As Integer) As Boolean
        ' With an empty provider, only nRec = -1 matches.
        Return (nRec = moDP.NumRec - 1)
    End Function

    Public Function IsLastRecDate(ByVal dDate As Date) As Boolean

        ' This guard stops moDP.Date from being called with index -1 when the provider has no
        ' records.
        If moDP.NumRec = 0 Then
            Return False
        End If
        ' Uses exact DateTime equality, so the time of day must match too.
        Return (dDate = moDP.Date(moDP.NumRec - 1))
    End Function


    ''' <summary>
    ''' Returns 0 when no contract is found.
    ''' </summary>
    Public Function Interest(ByVal nDailyRec As Integer) As Single
        Dim oContract As IOptionContract
        If mbHistorical Then
            oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
        Else
            oContract = moDP.OptionData.GetOptionContract(msSymbol)
        End If
        If oContract Is Nothing = False Then
            ' Indexed the same way as HistClose in OptionLast, so the same daily record numbers
            ' apply.
            Return oContract.HistInterest(moDP, nDailyRec)
        End If
    End Function

    Public Property OrderClass() As IOrder.enuOrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal Value As IOrder.enuOrderClass)
            mnOrderClass = Value
        End Set
    End Property

    Public Property OptionExpiration() As Integer
        Get
            Return mnOptionExpiration
        End Get
        Set(ByVal Value As Integer)
            mnOptionExpiration = Value
        End Set
    End Property

    Public Property OptionITM() As Boolean
        Get
            Return mbOptionITM
        End Get
        Set(ByVal Value As Boolean)
            mbOptionITM = Value
        End Set
    End Property

    Public Property OptionOffsetAmount() As Single
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(ByVal Value As Single)
            mfOptionOffsetAmount = Value
        End Set
    End Property

    Public Property OptionRoll() As Integer
        Get
            Return mnOptionRoll
        End Get
        Set(ByVal Value As Integer)
            mnOptionRoll = Value
        End Set
    End Property
    Public Property Margin() As Double
        Get
            Return mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property

    Public Property TheoValueAdjustment() As Single
        Get
            Return mfTheoValueAdjustment
        End Get
        Set(ByVal Value As Single)
            mfTheoValueAdjustment = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a reference to the IOption, and Clone copies that reference. A change made to the
    ''' contract through one position therefore shows in its clone.
    ''' </summary>
    Public Property Contract() As IOption
        Get
            Return moContract
        End Get
        Set(ByVal Value As IOption)
            moContract = Value
        End Set
    End Property
End Class
