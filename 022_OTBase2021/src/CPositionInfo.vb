' Holds the state of one position leg: symbol, country and exchange, entry and quote prices,
' quantity, margin, an option contract, and option-selection settings, tied to one data provider
' and a historical-or-live flag. Option-derived values (OptionLast, IV, Interest) look up an
' option contract by the stored symbol in the provider's option data and read a value at a record
' index. The flag picks the historical or the live lookup. Every getter and function runs inside a
' Try whose filter passes the native exception pointers to FilterNativeException, then logs
' through LogError and returns the type's default. Setters store the value with no checks.
Imports System.Runtime.InteropServices

Partial Public Class CPositionInfo
    ''' <summary>
    ''' Data provider that the lookup methods read from: OptionData for contracts, NumRec for the
    ''' record count and Date for record dates. Clone passes the same reference to the copy, so both
    ''' objects read from one provider.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Chooses GetHistOptionContract over GetOptionContract in every contract lookup below. In IV
    ''' it also turns off the shortcut that returns the stored live IV on the last record.
    ''' </summary>
    Private mbHistorical As Boolean

    Private mbOpen As Boolean
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnLegID As Integer
    ''' <summary>
    ''' Stored as Single, so prices carry roughly seven significant digits.
    ''' </summary>
    Private mfEntryPrice As Single
    Private mfStockPriceAtEntry As Single
    ''' <summary>
    ''' A Single rather than an integer, so fractional quantities are kept as given.
    ''' </summary>
    Private mfQuantity As Single
    Private mfBid As Single
    Private mfAsk As Single
    Private mfLast As Single
    Private mfVolume As Single
    Private mfIV As Single
    Private mfTheoValueAdjustment As Single
    ''' <summary>
    ''' The only Double among the numeric fields; Margin exposes it at that precision.
    ''' </summary>
    Private mdMargin As Double
    ''' <summary>
    ''' Clone copies this reference rather than the contract, so changes made through one position's
    ''' contract show in the other.
    ''' </summary>
    Private moContract As IOption
    Private mnOrderClass As IOrder.enuOrderClass
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single  '-Distance from the ITM option where 0 == at the money, 1 means 1 strike ITM, -1 means 1
    Private mnOptionRoll As Integer  'number of months the position has been rolled

    'For pairs
    Private mfPairPrice1 As Single
    Private mfPairPrice2 As Single
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single

    ''' <summary>
    ''' Copies fields one by one through the property setters. The four pair fields are
    ''' not set here, so the copy holds zero for them. Contract is assigned as a reference, so both
    ''' objects point at the same option contract.
    ''' </summary>
    Public Function Clone() As CPositionInfo
        ' Filled, if at all, by the exception filter, and appended to the log text under the
        ' native-exception heading; it stays empty when there is no native information.
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            ' The setters run in the order listed. None of them has side effects, so the order
            ' does not matter. If anything throws and the filter accepts it, the function returns
            ' Nothing instead of a partial copy.
            Clone = New CPositionInfo(moDP, mbHistorical) With {
                .Open = mbOpen,
                .Symbol = msSymbol,
                .Country = msCountry,
                .Exchange = msExchange,
                .SymbolType = mnSymbolType,
                .LegID = mnLegID,
                .EntryPrice = mfEntryPrice,
                .StockPriceAtEntry = mfStockPriceAtEntry,
                .Quantity = mfQuantity,
                .Ask = mfAsk,
                .Bid = mfBid,
                .Last = mfLast,
                .Volume = mfVolume,
                .IVActual = mfIV,
                .Margin = mdMargin,
                .Contract = moContract,
                .TheoValueAdjustment = mfTheoValueAdjustment,
                .OrderClass = mnOrderClass,
                .OptionITM = mbOptionITM,
                .OptionExpiration = mnOptionExpiration,
                .OptionOffsetAmount = mfOptionOffsetAmount,
                .OptionRoll = mnOptionRoll
            }
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            ' Runs only when FilterNativeException returned True. Otherwise the exception passes
            ' to the caller without being logged here.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    Public Property Symbol() As String
        Get
            ' Same pattern as every getter below: the filter sees the exception before the stack
            ' unwinds. On a caught exception the getter returns the type's default (Nothing, 0 or
            ' False) instead of rethrowing.
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            ' A plain field read is wrapped in Try like the rest, so a getter never throws an
            ' exception that the filter accepts.
            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As String)
            ' Setters have no Try and no validation. Nothing and empty strings are stored as
            ' given, and the contract lookups later search on that value.
            msSymbol = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Country = msCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As String)
            msCountry = value
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Exchange = msExchange
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As String)
            msExchange = value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                SymbolType = mnSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property

    Public Property LegID() As Integer
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                LegID = mnLegID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Integer)
            mnLegID = value
        End Set
    End Property

    Public Property Open() As Boolean
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Open = mbOpen
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Boolean)
            mbOpen = value
        End Set
    End Property

    'Entry price is per share meaning price for 100 shares = 100*EntryPrice
    Public Property EntryPrice() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                EntryPrice = mfEntryPrice
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfEntryPrice = value
        End Set
    End Property

    ''' <summary>
    ''' Stored apart from EntryPrice, so the underlying's price when the position opened can be
    ''' compared with the option's own entry price.
    ''' </summary>
    Public Property StockPriceAtEntry() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                StockPriceAtEntry = mfStockPriceAtEntry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfStockPriceAtEntry = value
        End Set
    End Property

    Public Property Quantity() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Quantity = mfQuantity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfQuantity = value
        End Set
    End Property

    Public Property Bid() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Bid = mfBid
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfBid = value
        End Set
    End Property

    Public Property Ask() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Ask = mfAsk
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfAsk = value
        End Set
    End Property

    Public Property Last() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Last = mfLast
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfLast = value
        End Set
    End Property

    Public Property Volume() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Volume = mfVolume
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfVolume = value
        End Set
    End Property

    ''' <summary>
    ''' Backing value for the live implied volatility. IV returns it in place of a contract lookup
    ''' when the position is not historical and the requested record is the provider's last.
    ''' </summary>
    Public Property IVActual() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                IVActual = mfIV
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfIV = value
        End Set
    End Property

    ''' <summary>
    ''' Double precision, unlike the other numeric properties, which are Single.
    ''' </summary>
    Public Property Margin() As Double
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Margin = mdMargin
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Double)
            mdMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Kept and cloned as a plain number. Nothing in this class adds it to any computed value.
    ''' </summary>
    Public Property TheoValueAdjustment() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                TheoValueAdjustment = mfTheoValueAdjustment
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfTheoValueAdjustment = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the option's close at nDailyRec from the contract found by msSymbol, reading through
    ''' this object's own provider. It returns 0 when no contract matches or when an exception is
    ''' caught.
    ''' </summary>
    Public Function OptionLast(nDailyRec As Integer) As Single
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            ' Declared without a value. Both branches below assign it, so the Nothing test
            ' afterwards covers only a failed lookup.
            Dim oOptionContract As IOptionContract
            If mbHistorical Then
                oOptionContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oOptionContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If

            ' A missing contract leaves the return value at its Single default of 0, so callers
            ' cannot tell "no contract" apart from a close of 0.
            If oOptionContract Is Nothing = False Then
                OptionLast = oOptionContract.HistClose(moDP, nDailyRec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Overload that resolves the contract and reads the close through the given oDP instead of
    ''' moDP. mbHistorical still decides which lookup runs, so a live position queried against a
    ''' historical provider uses GetOptionContract.
    ''' </summary>
    Public Function OptionLast(oDP As CNSDPBase, nRec As Integer) As Single
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            Dim oOptionContract As IOptionContract
            If mbHistorical Then
                oOptionContract = oDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oOptionContract = oDP.OptionData.GetOptionContract(msSymbol)
            End If

            If oOptionContract Is Nothing = False Then
                ' The same provider is handed to HistClose, so nRec indexes that provider's
                ' records, not moDP's.
                OptionLast = oOptionContract.HistClose(oDP, nRec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the implied volatility at record nDailyRec. Example with moDP.NumRec = 250: for a
    ''' live position, nDailyRec 249 returns the stored IVActual, and 248 returns HistIV from the
    ''' contract. For a historical position, both go to HistIV.
    ''' </summary>
    Public Function IV(nDailyRec As Integer) As Single
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            Dim oOptionContract As IOptionContract
            If mbHistorical Then
                oOptionContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                ' The last record index is NumRec - 1. On the newest bar a live position reports
                ' the IV held in this object, not the contract's history.
                If moDP.NumRec - 1 = nDailyRec Then
                    ' The early exit skips the contract lookup entirely, so this path works even
                    ' when no contract exists for msSymbol.
                    IV = IVActual
                    Exit Function
                Else
                    oOptionContract = moDP.OptionData.GetOptionContract(msSymbol)
                End If

            End If
            ' Reached only after one of the two lookups has run. A missing contract returns 0.
            If oOptionContract Is Nothing = False Then
                IV = oOptionContract.HistIV(moDP, nDailyRec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' True when nRec is the provider's last index, NumRec - 1. Example: with 250 records, nRec 249
    ''' gives True. With 0 records the target is -1, so no index 0 or above matches.
    ''' </summary>
    Public Function IsLastRec(nRec As Integer) As Boolean
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            ' The first "=" assigns the result and the second compares, so this line sets
            ' IsLastRec to the outcome of nRec = NumRec - 1.
            IsLastRec = nRec = moDP.NumRec - 1
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares a date with the provider's last record date. It uses the Date type's equality, so
    ''' both the date and the time of day must match.
    ''' </summary>
    Public Function IsLastRecDate(dDate As Date) As Boolean
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            ' An empty provider answers False here instead of reading Date(-1).
            If moDP.NumRec = 0 Then Return False
            ' Reads the date at index NumRec - 1, the same last index that IsLastRec and IV use.
            IsLastRecDate = dDate = moDP.Date(moDP.NumRec - 1)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the interest rate at nDailyRec from the matched contract's HistInterest. Unlike IV,
    ''' it has no last-record shortcut, so live positions also read from the contract. With no
    ''' contract it returns 0.
    ''' </summary>
    Public Function Interest(nDailyRec As Integer) As Single
        Dim sPreviousNativeExceptionInfo As String = String.Empty
        Try
            Dim oOptionContract As IOptionContract
            If mbHistorical Then
                oOptionContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oOptionContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If
            ' The same Nothing guard as OptionLast. A missing contract leaves the result at 0.
            If oOptionContract Is Nothing = False Then
                Interest = oOptionContract.HistInterest(moDP, nDailyRec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stored and cloned unchanged. Nothing in this class branches on it.
    ''' </summary>
    Public Property OrderClass() As IOrder.enuOrderClass
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                OrderClass = mnOrderClass
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As IOrder.enuOrderClass)
            mnOrderClass = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as an Integer with no range check, and copied by Clone as is.
    ''' </summary>
    Public Property OptionExpiration() As Integer
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                OptionExpiration = mnOptionExpiration
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Integer)
            mnOptionExpiration = value
        End Set
    End Property

    Public Property OptionITM() As Boolean
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                OptionITM = mbOptionITM
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Boolean)
            mbOptionITM = value
        End Set
    End Property

    ''' <summary>
    ''' A Single, so fractional offsets pass through unchanged. No method in this class uses it.
    ''' </summary>
    Public Property OptionOffsetAmount() As Single
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                OptionOffsetAmount = mfOptionOffsetAmount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfOptionOffsetAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored and cloned here. The setter does not bound it.
    ''' </summary>
    Public Property OptionRoll() As Integer
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                OptionRoll = mnOptionRoll
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As Integer)
            mnOptionRoll = value
        End Set
    End Property

    ''' <summary>
    ''' Shares its reference with any clone made from this object. Assigning a new contract to one
    ''' position does not change the other, but changing the shared contract in place affects both.
    ''' </summary>
    Public Property Contract() As IOption
        Get
            Dim sPreviousNativeExceptionInfo As String = String.Empty
            Try
                Contract = moContract
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPreviousNativeExceptionInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPreviousNativeExceptionInfo, False)
            End Try
        End Get
        Set(value As IOption)
            ' Nothing is accepted. The contract lookup methods above use msSymbol and never read
            ' this property.
            moContract = value
        End Set
    End Property
End Class
