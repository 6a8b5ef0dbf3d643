' Holds one trading position: who owns it, the instrument and its underlyer, quantities, prices,
' dates, profit and loss figures, an optional option contract, and a list of transactions kept
' sorted by date. Most members are IPosition implementations declared Private, so callers reach
' them through the interface. Because the class inherits MarshalByRefObject, callers in another
' AppDomain reach it by reference. AddTransaction appends and re-sorts the list, and Clone,
' CopyProperties and FromBinary all rebuild the list by calling it, so its sorting and its
' one-second shift for blank order numbers apply on each of those paths. ToBinary and FromBinary
' must write and read the same field sequence, with the option contract's own block last and only
' for option-type positions. CompareTo orders positions field by field, and TotalValue turns a
' last price into a market value.
Option Strict On
Option Explicit On

''' <summary>
''' Contains information on a single position.
''' </summary>
Public Class CPosition
    Inherits MarshalByRefObject
    Implements IPosition, IComparable

    ''' <summary>
    ''' First key in CompareTo's ordering and the first string ToBinary writes.
    ''' </summary>
    Private msManagerID As String
    Private msAccountName As String
    ''' <summary>
    ''' ContractId is held only for its property: CompareTo, Clone, CopyProperties, ToBinary and
    ''' FromBinary all leave it out, so a cloned or reloaded position has 0 here.
    ''' </summary>
    Private mnContractId As Integer
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    ''' <summary>
    ''' Picks the multiplier in TotalValue, and decides whether Clone, CopyProperties, ToBinary and
    ''' FromBinary also handle moOption.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String
    Private msUnderlyerCountry As String
    Private msUnderlyerExchange As String
    ''' <summary>
    ''' Stored in the binary stream as an Int16, the same as mnSymbolType, and read back with a cast
    ''' to enuSymbolType.
    ''' </summary>
    Private mnUnderlyerSymbolType As enuSymbolType
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mnPeriodicity As enuPeriodicity
    ''' <summary>
    ''' Kept as Short so that ToBinary can write it directly and FromBinary can read it back with
    ''' ReadInt16.
    ''' </summary>
    Private mnCompression As Short
    ''' <summary>
    ''' Clone and ToBinary call into this object whenever mnSymbolType is the option type, so it is
    ''' expected to be set for option positions. FromBinary always replaces it with a new COption
    ''' for such positions, while CopyProperties creates one only if none exists.
    ''' </summary>
    Private moOption As IOption
    ''' <summary>
    ''' The Memo setter turns Nothing into an empty string. CopyProperties and FromBinary assign
    ''' this field directly and do not pass through that setter.
    ''' </summary>
    Private msMemo As String
    Private mnAdvisor As Integer
    ''' <summary>
    ''' EntryDate and ExitDate keep full timestamps. FromBinary can replace them with the exact time
    ''' of the first or the last transaction.
    ''' </summary>
    Private mdEntryDate As Date
    Private mdExitDate As Date
    ''' <summary>
    ''' The bar dates are passed through CleanDate only by their property setters, which Clone uses.
    ''' CopyProperties and FromBinary store them as given.
    ''' </summary>
    Private mdBarEntryDate As Date
    Private mdBarExitDate As Date
    ''' <summary>
    ''' ToBinary does not write this value. FromBinary recomputes it from the closeable, pending buy
    ''' and pending sell quantities, while the property setter, Clone and CopyProperties store it as
    ''' given. TotalValue multiplies by it.
    ''' </summary>
    Private mfAggregateQuantity As Single
    Private mfCloseableQuantity As Single
    Private mdEntryPrice As Double
    Private mdExitPrice As Double
    Private mdStrikePrice As Double
    ''' <summary>
    ''' Overwritten by every call to TotalValue as well as by the LastPrice setter.
    ''' </summary>
    Private mdLastPrice As Double
    Private mfPendingBuyQuantity As Single
    Private mfPendingSellQuantity As Single
    Private mdCurrentPL As Double
    ''' <summary>
    ''' CurrentPLPercent, Investment and BarsInTrade are carried by Clone and CopyProperties but are
    ''' not part of the ToBinary/FromBinary format. A position read from a stream keeps whatever
    ''' values the object already had in them, which is zero for a new one.
    ''' </summary>
    Private mdCurrentPLPercent As Double
    Private mdInvestment As Double
    Private mdRealizedPL As Double
    Private mdCurrentCommission As Double
    Private mnBarsInTrade As Integer
    ''' <summary>
    ''' Reached only through the public OptionChainLastUpdated property. CompareTo, Clone,
    ''' CopyProperties and the binary format do not touch it.
    ''' </summary>
    Private mdOptionChainLastUpdated As DateTime
    ''' <summary>
    ''' After construction this array is never Nothing. AddTransaction and EditTransaction re-sort
    ''' it ascending by dTransDate, so the indexes used by Transaction, EditTransaction and
    ''' DeleteTransaction refer to date order, with index 0 the earliest.
    ''' </summary>
    Private matTransactions() As IPosition.TypePositionTransaction

    Public Sub New()
        ' Creates a zero-length array rather than leaving it Nothing. AddTransaction,
        ' NumTransactions and ToBinary read .Length directly, and ReDim Preserve can then grow the
        ' array one slot at a time.
        ReDim matTransactions(-1)
    End Sub

    '
    '========================================================================================================
    ' POSITION ROUTINES
    '========================================================================================================
    '
    ''' <summary>
    ''' Given the last price for this symbol, return the total market value of the position.
    ''' </summary>
    ''' <param name="dLastPrice">Required.</param>
    Public Function TotalValue(ByVal dLastPrice As Double) As Double
        Const sPROC As String = "TotalValue"

        Dim dValue As Double
        Dim sEx As String = ""

        Try

            ' The price is stored as a side effect, so LastPrice reflects the most recent
            ' TotalValue call even if the caller never set it.
            mdLastPrice = dLastPrice
            ' Stocks and all other types use price times quantity, and options also multiply by
            ' 100. Example: 200 shares at 12.50 give 2500, and 3 option contracts at 1.20 give 3 ×
            ' 1.20 × 100 = 360. A negative quantity gives a negative value.
            If mnSymbolType = enuSymbolType.enuSymbolTypeStock Then
                dValue = dLastPrice * mfAggregateQuantity
            ElseIf mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
                dValue = dLastPrice * mfAggregateQuantity * 100
            Else
                dValue = dLastPrice * mfAggregateQuantity
            End If

            TotalValue = dValue

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Function
    '
    ''' <summary>
    ''' Compares this position with the passed one to determine if they are higher, lower, or equal.
    ''' </summary>
    ''' <param name="oObject">Required. Must be type IPosition.</param>
    ''' <returns>Less than 0 if this one is less, 0 if they are equal, greater than 0 if this one is greater.</returns>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Const sPROC As String = "IComparable_CompareTo"

        Dim oPos As IPosition
        Dim nComp As Integer
        Dim sEx As String = ""

        ' Fields are compared in the fixed order below, each as this position against the passed
        ' one, and the first nonzero result is returned; transactions and OptionChainLastUpdated
        ' never take part.
        Try

            ' null check
            If oObject Is Nothing = True Then
                ' Nothing sorts after every position, since -1 means this instance is the smaller
                ' one.
                CompareTo = -1
                Exit Function
            Else
                ' type compare
                If TypeOf oObject Is IPosition = False Then
                    ' An object that is not an IPosition is treated the same way as Nothing and
                    ' also returns -1.
                    CompareTo = -1
                    Exit Function
                End If
            End If

            ' cast
            oPos = CType(oObject, IPosition)

            ' manager
            nComp = msManagerID.CompareTo(oPos.ManagerID)
            ' String keys use String.CompareTo, which is culture-sensitive and also tells case
            ' apart, and which ranks any string above Nothing. Example: ManagerID "M1" against
            ' "M2" returns a negative value here, and no later field is examined.
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' account name
            nComp = msAccountName.CompareTo(oPos.AccountName)
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' aggregate quantity
            nComp = mfAggregateQuantity.CompareTo(oPos.AggregateQuantity)
            ' Numeric keys use their own CompareTo and return a negative value, zero or a positive
            ' value. Example: with equal manager IDs and account names, quantity 50 against 100 is
            ' negative, so the 50-lot sorts first.
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' bar entry date
            nComp = (mdBarEntryDate.CompareTo(oPos.BarEntryDate))
            ' The bar dates are compared as they are stored, which after the setters means after
            ' CleanDate, so two positions set from different raw times can still match here.
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' bar exit date
            nComp = (mdBarExitDate.CompareTo(oPos.BarExitDate))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' bars in trade
            nComp = (mnBarsInTrade.CompareTo(oPos.BarsInTrade))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' closeable quantity
            nComp = (mfCloseableQuantity.CompareTo(oPos.CloseableQuantity))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' chart
            nComp = (mnCompression.CompareTo(oPos.Compression))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' country
            nComp = (msCountry.CompareTo(oPos.Country))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' current commission
            nComp = (mdCurrentCommission.CompareTo(oPos.CurrentCommission))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' current p/l
            nComp = (mdCurrentPL.CompareTo(oPos.CurrentPL))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' current p/l percent
            nComp = (mdCurrentPLPercent.CompareTo(oPos.CurrentPLPercent))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' investment
            nComp = (mdInvestment.CompareTo(oPos.Investment))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' entry date
            nComp = (mdEntryDate.CompareTo(oPos.EntryDate))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' entry price
            nComp = (mdEntryPrice.CompareTo(oPos.EntryPrice))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' exchange
            nComp = (msExchange.CompareTo(oPos.Exchange))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' exit date
            nComp = (mdExitDate.CompareTo(oPos.ExitDate))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' exit price
            nComp = (mdExitPrice.CompareTo(oPos.ExitPrice))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' last price
            nComp = (mdLastPrice.CompareTo(oPos.LastPrice))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' margin
            nComp = (mdMargin.CompareTo(oPos.Margin))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' memo
            nComp = (msMemo.CompareTo(oPos.Memo))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' method
            nComp = (mnAdvisor.CompareTo(oPos.Advisor))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' pending buy quantity
            nComp = (mfPendingBuyQuantity.CompareTo(oPos.PendingBuyQuantity))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' pending sell quantity
            nComp = (mfPendingSellQuantity.CompareTo(oPos.PendingSellQuantity))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' periodicity
            nComp = (mnPeriodicity.CompareTo(oPos.Periodicity))
            ' Enum keys compare by their underlying numeric values, not by their names.
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' price factor
            nComp = (mdPriceFactor.CompareTo(oPos.PriceFactor))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' realized p/l
            nComp = (mdRealizedPL.CompareTo(oPos.RealizedPL))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' symbol
            nComp = (msSymbol.CompareTo(oPos.Symbol))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' symbol type
            nComp = (mnSymbolType.CompareTo(oPos.SymbolType))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' underlyer country
            nComp = (msUnderlyerCountry.CompareTo(oPos.UnderlyerCountry))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' underlyer exchange
            nComp = (msUnderlyerExchange.CompareTo(oPos.UnderlyerExchange))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' underlyer symbol
            nComp = (msUnderlyerSymbol.CompareTo(oPos.UnderlyerSymbol))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' underlyer symbol type
            nComp = (mnUnderlyerSymbolType.CompareTo(oPos.UnderlyerSymbolType))
            If nComp <> 0 Then
                CompareTo = nComp
                Exit Function
            End If

            ' option if present
            If oPos.OptionContract Is Nothing = False AndAlso moOption Is Nothing = False Then
                ' When both positions have a contract, the order is left to IOption.CompareTo.
                nComp = (moOption.CompareTo(oPos.OptionContract))
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If
            End If
            ' If exactly one side has an option contract, the side without one sorts first.
            If (oPos.OptionContract Is Nothing = False AndAlso moOption Is Nothing = True) OrElse (moOption Is Nothing = False AndAlso oPos.OptionContract Is Nothing = True) Then
                ' This overwrites the 0 left by the underlyer symbol type check. Example: this
                ' position has an option and the other does not, so the result is 1.
                nComp = If(moOption Is Nothing, -1, 1)
            End If

            ' With both contracts absent, or both present and equal, this returns the 0 from the
            ' last check, so positions that differ only in ContractId compare as equal.
            CompareTo = nComp

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Function
    '
    Private Function IPosition_Clone() As IPosition Implements IPosition.Clone
        Const sPROC As String = "IPosition_Clone"

        Dim oClone As IPosition
        Dim sTransaction As IPosition.TypePositionTransaction
        Dim sEx As String = ""

        Try

            ' The copy is filled through its IPosition setters rather than field by field.
            ' BarEntryDate and BarExitDate therefore pass through CleanDate again, and a Nothing
            ' memo becomes an empty string. ContractId and OptionChainLastUpdated are not set and
            ' keep their defaults.
            oClone = New CPosition

            oClone.ManagerID = msManagerID
            oClone.AccountName = msAccountName
            oClone.Symbol = msSymbol
            oClone.Country = msCountry
            oClone.Exchange = msExchange
            oClone.SymbolType = mnSymbolType
            oClone.UnderlyerSymbol = msUnderlyerSymbol
            oClone.UnderlyerCountry = msUnderlyerCountry
            oClone.UnderlyerExchange = msUnderlyerExchange
            oClone.UnderlyerSymbolType = mnUnderlyerSymbolType
            oClone.PriceFactor = mdPriceFactor
            oClone.Margin = mdMargin
            oClone.Memo = msMemo
            oClone.Advisor = mnAdvisor
            oClone.Periodicity = mnPeriodicity
            oClone.Compression = mnCompression
            oClone.BarsInTrade = mnBarsInTrade
            ' Copied as stored, unlike FromBinary, which recomputes this value from the three
            ' component quantities.
            oClone.AggregateQuantity = mfAggregateQuantity
            oClone.CloseableQuantity = mfCloseableQuantity
            oClone.CurrentPL = mdCurrentPL
            oClone.CurrentPLPercent = mdCurrentPLPercent
            oClone.Investment = mdInvestment
            oClone.BarEntryDate = mdBarEntryDate
            oClone.BarExitDate = mdBarExitDate
            oClone.EntryDate = mdEntryDate
            oClone.EntryPrice = mdEntryPrice
            oClone.ExitDate = mdExitDate
            oClone.ExitPrice = mdExitPrice
            oClone.LastPrice = mdLastPrice
            oClone.PendingBuyQuantity = mfPendingBuyQuantity
            oClone.PendingSellQuantity = mfPendingSellQuantity
            oClone.RealizedPL = mdRealizedPL
            ' After the transactions, an option position's contract is cloned with IOption.Clone,
            ' so the copy gets its own contract object. For other types the copy's OptionContract
            ' stays as New CPosition left it, which is Nothing.
            oClone.CurrentCommission = mdCurrentCommission

            ' copy transactions
            If matTransactions Is Nothing = False AndAlso matTransactions.Length > 0 Then
                For Each sTransaction In matTransactions
                    ' Each transaction is replayed through the clone's AddTransaction, so the
                    ' clone has its own sorted array. A blank-order-number entry whose time equals
                    ' the clone's latest entry at that moment is moved one second later.
                    oClone.AddTransaction(sTransaction.sOrderNumber, sTransaction.dTransDate, sTransaction.nOrderAction, sTransaction.nOrderType, sTransaction.bMultiLeg, sTransaction.fQuantity, sTransaction.dPrice, sTransaction.dCommission, sTransaction.dFees, sTransaction.dAmount)
                Next sTransaction
            End If

            ' clone option if present
            If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then oClone.OptionContract = moOption.Clone

            ' assign
            IPosition_Clone = oClone

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            ' A caught exception leaves IPosition_Clone unassigned, so the caller receives
            ' Nothing.
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Function
    '
    Private Sub IPosition_CopyProperties(ByVal oPositionSource As IPosition) Implements IPosition.CopyProperties
        Const sPROC As String = "IPosition_CopyProperties"

        Dim oTrans As IPosition.TypePositionTransaction
        Dim sEx As String = ""

        Try

            ' Fields are assigned directly, bypassing the setters. The source's bar dates arrive
            ' exactly as it holds them, a Nothing memo is not turned into an empty string, and
            ' this object's ContractId and OptionChainLastUpdated are left unchanged.
            msManagerID = oPositionSource.ManagerID
            msAccountName = oPositionSource.AccountName
            msSymbol = oPositionSource.Symbol
            msCountry = oPositionSource.Country
            msExchange = oPositionSource.Exchange
            mnSymbolType = oPositionSource.SymbolType
            msUnderlyerSymbol = oPositionSource.UnderlyerSymbol
            msUnderlyerCountry = oPositionSource.UnderlyerCountry
            msUnderlyerExchange = oPositionSource.UnderlyerExchange
            mnUnderlyerSymbolType = oPositionSource.UnderlyerSymbolType
            mdPriceFactor = oPositionSource.PriceFactor
            mdMargin = oPositionSource.Margin
            msMemo = oPositionSource.Memo
            mnAdvisor = oPositionSource.Advisor
            mnPeriodicity = oPositionSource.Periodicity
            mnCompression = oPositionSource.Compression
            ' All quantities are copied as they stand, including AggregateQuantity, without
            ' recomputing it.
            mfAggregateQuantity = oPositionSource.AggregateQuantity
            mfCloseableQuantity = oPositionSource.CloseableQuantity
            mfPendingBuyQuantity = oPositionSource.PendingBuyQuantity
            mfPendingSellQuantity = oPositionSource.PendingSellQuantity
            mdBarEntryDate = oPositionSource.BarEntryDate
            mdBarExitDate = oPositionSource.BarExitDate
            mdEntryDate = oPositionSource.EntryDate
            mdEntryPrice = oPositionSource.EntryPrice
            mdExitDate = oPositionSource.ExitDate
            mdExitPrice = oPositionSource.ExitPrice
            mdLastPrice = oPositionSource.LastPrice
            mnBarsInTrade = oPositionSource.BarsInTrade
            mdRealizedPL = oPositionSource.RealizedPL
            mdCurrentPL = oPositionSource.CurrentPL
            mdCurrentPLPercent = oPositionSource.CurrentPLPercent
            mdInvestment = oPositionSource.Investment
            mdCurrentCommission = oPositionSource.CurrentCommission

            ' transactions
            ReDim matTransactions(-1)
            ' The list has just been emptied, so whatever transactions this object held before are
            ' discarded. The source's list is then replayed through AddTransaction, which re-sorts
            ' it and can apply the one-second shift to blank order numbers.
            If oPositionSource.NumTransactions > 0 Then
                For Each oTrans In oPositionSource.Transactions
                    IPosition_AddTransaction(oTrans.sOrderNumber, oTrans.dTransDate, oTrans.nOrderAction, oTrans.nOrderType, oTrans.bMultiLeg, oTrans.fQuantity, oTrans.dPrice, oTrans.dCommission, oTrans.dFees, oTrans.dAmount)
                Next oTrans
            End If

            ' options
            If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
                ' because something messy is happening in here, occasionally the source is just going where it should not
                ' try to diagnose the problem - BEGIN
                If moOption Is Nothing Then moOption = New COption
                ' try to diagnose the problem - END
                moOption.CopyProperties(oPositionSource.OptionContract)
            End If

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            ' For option positions, an existing moOption is reused and filled by
            ' IOption.CopyProperties, so this position never shares the source's contract object.
            ' If an exception is caught part way through, fields assigned before it hold the
            ' source's values and the rest keep their old ones.
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Sub
    '
    Private Sub IPosition_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IPosition.ToBinary
        Const sPROC As String = "IPosition_ToBinary"

        Dim nIndex As Integer
        Dim sTrans As IPosition.TypePositionTransaction

        ' The layout must match FromBinary field for field: strings go through
        ' CBinaryUtils.StringToBinary, enums and Compression as Int16, dates as OLE Automation
        ' doubles, quantities as Single, prices and money as Double, and Advisor as Int32. There
        ' is no Try block here, so writer errors reach the caller.
        CBinaryUtils.StringToBinary(msManagerID, oWriter)
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msSymbol, oWriter)
        CBinaryUtils.StringToBinary(msCountry, oWriter)
        CBinaryUtils.StringToBinary(msExchange, oWriter)
        oWriter.Write(CShort(mnSymbolType))
        CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
        CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
        oWriter.Write(CType(mnUnderlyerSymbolType, Short))
        oWriter.Write(CType(mnPeriodicity, Short))
        oWriter.Write(mnCompression)
        ' ToOADate keeps roughly millisecond precision, so ticks finer than that are lost when the
        ' value is read back.
        oWriter.Write(mdBarEntryDate.ToOADate)
        oWriter.Write(mdBarExitDate.ToOADate)
        oWriter.Write(mdEntryDate.ToOADate)
        oWriter.Write(mdExitDate.ToOADate)
        ' AggregateQuantity is not among these values. FromBinary rebuilds it from the three
        ' quantities written here.
        oWriter.Write(mfCloseableQuantity)
        oWriter.Write(mfPendingBuyQuantity)
        oWriter.Write(mfPendingSellQuantity)
        oWriter.Write(mdPriceFactor)
        oWriter.Write(mdMargin)
        oWriter.Write(mdEntryPrice)
        oWriter.Write(mdExitPrice)
        oWriter.Write(mdCurrentPL)
        oWriter.Write(mdRealizedPL)
        oWriter.Write(mdCurrentCommission)
        oWriter.Write(mdLastPrice)
        oWriter.Write(mnAdvisor)
        CBinaryUtils.StringToBinary(msMemo, oWriter)

        ' write the transactions
        oWriter.Write(matTransactions.Length)
        ' An Int32 count precedes the records. Each record is then written in array (date) order
        ' as order number, date, action and type as Int16, quantity, price, commission, amount and
        ' the multi-leg flag.
        For nIndex = 0 To matTransactions.Length - 1
            sTrans = matTransactions(nIndex)
            CBinaryUtils.StringToBinary(sTrans.sOrderNumber, oWriter)
            oWriter.Write(sTrans.dTransDate.ToOADate)
            oWriter.Write(CType(sTrans.nOrderAction, Short))
            oWriter.Write(CType(sTrans.nOrderType, Short))
            oWriter.Write(sTrans.fQuantity)
            oWriter.Write(sTrans.dPrice)
            oWriter.Write(sTrans.dCommission)
            oWriter.Write(sTrans.dAmount)
            oWriter.Write(sTrans.bMultiLeg)
        Next nIndex

        ' The option block comes last. FromBinary reads it only when the symbol type it read
        ' earlier is the option type, which matches this condition, and moOption must be set for
        ' option positions.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then moOption.ToBinary(oWriter)

    End Sub
    '
    Private Sub IPosition_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IPosition.FromBinary
        Const sPROC As String = "IPosition_FromBinary"

        Dim sTrans As IPosition.TypePositionTransaction
        Dim nIndex As Integer
        Dim nTransCount As Integer
        Dim sEx As String = ""

        Try

            ' Reads in exactly the order ToBinary writes. Adding, removing or reordering a field
            ' on one side without the other makes every later read start at the wrong offset.
            msManagerID = CBinaryUtils.StringFromBinary(oReader)
            msAccountName = CBinaryUtils.StringFromBinary(oReader)
            msSymbol = CBinaryUtils.StringFromBinary(oReader)
            msCountry = CBinaryUtils.StringFromBinary(oReader)
            msExchange = CBinaryUtils.StringFromBinary(oReader)
            mnSymbolType = CType(oReader.ReadInt16, enuSymbolType)
            msUnderlyerSymbol = CBinaryUtils.StringFromBinary(oReader)
            msUnderlyerCountry = CBinaryUtils.StringFromBinary(oReader)
            msUnderlyerExchange = CBinaryUtils.StringFromBinary(oReader)
            mnUnderlyerSymbolType = CType(oReader.ReadInt16, enuSymbolType)
            mnPeriodicity = CType(oReader.ReadInt16, enuPeriodicity)
            mnCompression = oReader.ReadInt16
            mdBarEntryDate = Date.FromOADate(oReader.ReadDouble)
            mdBarExitDate = Date.FromOADate(oReader.ReadDouble)
            mdEntryDate = Date.FromOADate(oReader.ReadDouble)
            mdExitDate = Date.FromOADate(oReader.ReadDouble)
            mfCloseableQuantity = oReader.ReadSingle
            mfPendingBuyQuantity = oReader.ReadSingle
            mfPendingSellQuantity = oReader.ReadSingle
            ' Example: closeable 100, pending buy 50 and pending sell 20 give an aggregate of 100
            ' + 50 − 20 = 130.
            mfAggregateQuantity = mfCloseableQuantity + mfPendingBuyQuantity - mfPendingSellQuantity
            mdPriceFactor = oReader.ReadDouble
            mdMargin = oReader.ReadDouble
            mdEntryPrice = oReader.ReadDouble
            mdExitPrice = oReader.ReadDouble
            mdCurrentPL = oReader.ReadDouble
            mdRealizedPL = oReader.ReadDouble
            mdCurrentCommission = oReader.ReadDouble
            mdLastPrice = oReader.ReadDouble
            mnAdvisor = oReader.ReadInt32
            msMemo = CBinaryUtils.StringFromBinary(oReader)

            ' The list is emptied next, so a count of zero or less skips the loop and leaves no
            ' transactions.
            nTransCount = oReader.ReadInt32
            ReDim matTransactions(-1)
            ' sTrans is declared outside the loop, and each pass overwrites the fields that
            ' ToBinary wrote before the record is added.
            For nIndex = 0 To nTransCount - 1
                sTrans.sOrderNumber = CBinaryUtils.StringFromBinary(oReader)
                sTrans.dTransDate = Date.FromOADate(oReader.ReadDouble)
                sTrans.nOrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
                sTrans.nOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
                sTrans.fQuantity = oReader.ReadSingle
                sTrans.dPrice = oReader.ReadDouble
                sTrans.dCommission = oReader.ReadDouble
                sTrans.dAmount = oReader.ReadDouble
                sTrans.bMultiLeg = oReader.ReadBoolean

                ' clean entry/exit date at the same time if they are the same
                ' theoreticially zero trans would be the buy and final would be the sell
                If nIndex = 0 AndAlso CleanDate(mdEntryDate) = CleanDate(sTrans.dTransDate) AndAlso mdEntryDate <> sTrans.dTransDate Then
                    mdEntryDate = sTrans.dTransDate
                ElseIf nIndex = nTransCount - 1 AndAlso CleanDate(mdExitDate) = CleanDate(sTrans.dTransDate) AndAlso mdExitDate <> sTrans.dTransDate Then
                    mdExitDate = sTrans.dTransDate
                End If

                ' Loaded transactions are added to the array cleared above and re-sorted;
                ' blank-order-number entries can be shifted by one second here.
                IPosition_AddTransaction(sTrans.sOrderNumber, sTrans.dTransDate, sTrans.nOrderAction, sTrans.nOrderType, sTrans.bMultiLeg, sTrans.fQuantity, sTrans.dPrice, sTrans.dCommission, sTrans.dFees, sTrans.dAmount)
            Next nIndex

            ' if an option symbol, get the option information for it
            If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
                ' A new COption is created on every load and replaces any contract the object
                ' already held, then reads its own block from the stream.
                moOption = New COption
                moOption.FromBinary(oReader)
            End If

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
            ' A caught exception leaves the fields read so far in place and the reader positioned
            ' inside the record.
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
        End Try

    End Sub
    '
    ''' <summary>
    ''' Add transaction.
    ''' </summary>
    ''' <param name="sOrderNumber">Required.</param>
    ''' <param name="dTransDate">Required.</param>
    ''' <param name="nOrderAction">Required.</param>
    ''' <param name="nOrderType">Required.</param>
    ''' <param name="bMultiLeg">Required.</param>
    ''' <param name="fQuantity">Required.</param>
    ''' <param name="dPrice">Required.</param>
    ''' <param name="dCommission">Required.</param>
    ''' <param name="dFees">Required.</param>
    ''' <param name="dAmount">Required.</param>
    Private Sub IPosition_AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, _
                                ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
                                ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, _
                                ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double) Implements IPosition.AddTransaction
        Const sPROC As String = "IPosition_AddTransaction"

        Dim typeTransaction As IPosition.TypePositionTransaction

        typeTransaction = New IPosition.TypePositionTransaction

        ' A Nothing order number is stored as an empty string, so the blank check below and later
        ' serialization always see a string.
        If sOrderNumber Is Nothing = True Then
            typeTransaction.sOrderNumber = ""
        Else
            typeTransaction.sOrderNumber = sOrderNumber
        End If
        typeTransaction.dTransDate = dTransDate
        typeTransaction.nOrderAction = nOrderAction
        typeTransaction.nOrderType = nOrderType
        typeTransaction.bMultiLeg = bMultiLeg
        typeTransaction.fQuantity = fQuantity
        typeTransaction.dPrice = dPrice
        typeTransaction.dCommission = dCommission
        typeTransaction.dFees = dFees
        typeTransaction.dAmount = dAmount

        ' the only time order number may not be present is for baseline creation - in that event, we are guaranteeded
        ' the proper sequence of events, so make sure we do not have two transactions that occur on the EXACT same
        ' time
        If typeTransaction.sOrderNumber.Length = 0 AndAlso matTransactions.Length > 0 Then
            ' Only the latest entry, the last element of the sorted array, is checked. Example: a
            ' blank-order-number entry at 09:30:00 when the latest is also 09:30:00 becomes
            ' 09:30:01. If the latest is 09:31:00, nothing shifts even when an earlier entry is at
            ' 09:30:00. The shifted time is not checked again.
            If matTransactions(matTransactions.Length - 1).dTransDate = typeTransaction.dTransDate Then
                typeTransaction.dTransDate = dTransDate.AddSeconds(1)
            End If
        End If

        ' add new transaction to the list and resort
        ReDim Preserve matTransactions(matTransactions.Length)
        matTransactions(matTransactions.Length - 1) = typeTransaction
        Array.Sort(matTransactions, AddressOf SortByDateAsc)

    End Sub
    '
    ''' <summary>
    ''' Edits the indicated transaction.
    ''' </summary>
    ''' <param name="nTransNumber">Required. Zero-based.</param>
    ''' <param name="sOrderNumber">Required.</param>
    ''' <param name="dTransDate">Required.</param>
    ''' <param name="nOrderAction">Required.</param>
    ''' <param name="nOrderType">Required.</param>
    ''' <param name="fQuantity">Required.</param>
    ''' <param name="dPrice">Required.</param>
    ''' <param name="dCommission">Required.</param>
    ''' <param name="dAmount">Required.</param>
    Private Sub IPosition_EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, _
                                ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
                                ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) Implements IPosition.EditTransaction
        Const sPROC As String = "IPosition_EditTransaction"

        Dim typeTransaction As IPosition.TypePositionTransaction

        ' bMultiLeg and dFees are not parameters, so an edited transaction keeps its existing
        ' bMultiLeg and dFees values.
        typeTransaction = matTransactions(nTransNumber)

        ' nTransNumber indexes the current date order and must be between 0 and NumTransactions −
        ' 1. Unlike AddTransaction, a blank order number here gets no one-second shift.
        If sOrderNumber Is Nothing = True Then
            typeTransaction.sOrderNumber = ""
        Else
            typeTransaction.sOrderNumber = sOrderNumber
        End If
        typeTransaction.dTransDate = dTransDate
        typeTransaction.nOrderAction = nOrderAction
        typeTransaction.nOrderType = nOrderType
        typeTransaction.fQuantity = fQuantity
        typeTransaction.dPrice = dPrice
        typeTransaction.dCommission = dCommission
        typeTransaction.dAmount = dAmount

        ' replace the transaction in the list and resort
        matTransactions(nTransNumber) = typeTransaction
        ' After this sort the edited entry may sit at a different index. Example: editing index 0
        ' to a date later than all others moves it to the last index, so callers must not reuse
        ' nTransNumber afterwards.
        Array.Sort(matTransactions, AddressOf SortByDateAsc)

    End Sub
    '
    ''' <summary>
    ''' Deletes the indicated transaction.
    ''' </summary>
    Private Sub IPosition_DeleteTransaction(ByVal nTransNumber As Integer) Implements IPosition.DeleteTransaction
        Const sPROC As String = "IPosition_DeleteTransaction"

        ' nTransNumber must be a valid index in date order. Later entries shift down one place and
        ' the last slot is then dropped, so the order stays sorted without a new sort. Example:
        ' deleting index 1 of [A, B, C] copies C over B and trims the array to [A, C].
        Dim nTrans As Integer

        ' move all transactions after this one down a row
        For nTrans = nTransNumber To matTransactions.Length - 2
            matTransactions(nTrans) = matTransactions(nTrans + 1)
        Next nTrans

        ' cut off the last transaction in the list
        ReDim Preserve matTransactions(matTransactions.Length - 2)

    End Sub
    '
    '========================================================================================================
    ' PROPERTIES
    '========================================================================================================
    '
    Private Property IPosition_ManagerID() As String Implements IPosition.ManagerID
        Get
            IPosition_ManagerID = msManagerID
        End Get
        Set(ByVal Value As String)
            msManagerID = Value
        End Set
    End Property
    '
    Private Property IPosition_AccountName() As String Implements IPosition.AccountName
        Get
            IPosition_AccountName = msAccountName
        End Get
        Set(ByVal Value As String)
            msAccountName = Value
        End Set
    End Property
    '
    Private Property IPosition_ContractId() As Integer Implements IPosition.ContractId
        Get
            IPosition_ContractId = mnContractId
        End Get
        Set(ByVal Value As Integer)
            mnContractId = Value
        End Set
    End Property
    '
    Private Property IPosition_Symbol() As String Implements IPosition.Symbol
        Get
            IPosition_Symbol = msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property
    '
    Private Property IPosition_Country() As String Implements IPosition.Country
        Get
            IPosition_Country = msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property
    '
    Private Property IPosition_Exchange() As String Implements IPosition.Exchange
        Get
            IPosition_Exchange = msExchange
        End Get
        Set(ByVal Value As String)
            msExchange = Value
        End Set
    End Property
    '
    Private Property IPosition_SymbolType() As enuSymbolType Implements IPosition.SymbolType
        Get
            IPosition_SymbolType = mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property
    '
    Private Property IPosition_UnderlyerSymbol() As String Implements IPosition.UnderlyerSymbol
        Get
            IPosition_UnderlyerSymbol = msUnderlyerSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyerSymbol = Value
        End Set
    End Property
    '
    Private Property IPosition_UnderlyerCountry() As String Implements IPosition.UnderlyerCountry
        Get
            IPosition_UnderlyerCountry = msUnderlyerCountry
        End Get
        Set(ByVal Value As String)
            msUnderlyerCountry = Value
        End Set
    End Property
    '
    Private Property IPosition_UnderlyerExchange() As String Implements IPosition.UnderlyerExchange
        Get
            IPosition_UnderlyerExchange = msUnderlyerExchange
        End Get
        Set(ByVal Value As String)
            msUnderlyerExchange = Value
        End Set
    End Property
    '
    Private Property IPosition_UnderlyerSymbolType() As enuSymbolType Implements IPosition.UnderlyerSymbolType
        Get
            IPosition_UnderlyerSymbolType = mnUnderlyerSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnUnderlyerSymbolType = Value
        End Set
    End Property
    '
    Private Property IPosition_PriceFactor() As Double Implements IPosition.PriceFactor
        Get
            IPosition_PriceFactor = mdPriceFactor
        End Get
        Set(ByVal Value As Double)
            mdPriceFactor = Value
        End Set
    End Property
    '
    Private Property IPosition_Margin() As Double Implements IPosition.Margin
        Get
            IPosition_Margin = mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property
    '
    Private Property IPosition_Periodicity() As enuPeriodicity Implements IPosition.Periodicity
        Get
            IPosition_Periodicity = mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property
    '
    Private Property IPosition_Compression() As Short Implements IPosition.Compression
        Get
            IPosition_Compression = mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property
    '
    Private Property IPosition_OptionContract() As IOption Implements IPosition.OptionContract
        Get
            ' The getter and setter pass the contract reference straight through, so the caller
            ' and this position share one IOption object. Clone and CopyProperties are the paths
            ' that give a position its own contract object.
            IPosition_OptionContract = moOption
        End Get
        Set(ByVal Value As IOption)
            moOption = Value
        End Set
    End Property
    '
    Private Property IPosition_Memo() As String Implements IPosition.Memo
        Get
            IPosition_Memo = msMemo
        End Get
        Set(ByVal Value As String)
            ' Nothing is stored as an empty string, so a memo set through this property is never
            ' Nothing.
            If Value Is Nothing = False Then
                msMemo = Value
            Else
                msMemo = ""
            End If
        End Set
    End Property
    '
    Private Property IPosition_Advisor() As Integer Implements IPosition.Advisor
        Get
            IPosition_Advisor = mnAdvisor
        End Get
        Set(ByVal Value As Integer)
            mnAdvisor = Value
        End Set
    End Property
    '
    Private Property IPosition_EntryDate() As Date Implements IPosition.EntryDate
        Get
            IPosition_EntryDate = mdEntryDate
        End Get
        Set(ByVal Value As Date)
            mdEntryDate = Value
        End Set
    End Property
    '
    Private Property IPosition_ExitDate() As Date Implements IPosition.ExitDate
        Get
            IPosition_ExitDate = mdExitDate
        End Get
        Set(ByVal Value As Date)
            mdExitDate = Value
        End Set
    End Property
    '
    Private Property IPosition_BarEntryDate() As Date Implements IPosition.BarEntryDate
        Get
            IPosition_BarEntryDate = mdBarEntryDate
        End Get
        Set(ByVal Value As Date)
            ' The getter returns the value as CleanDate produced it, which can differ from what
            ' was assigned. CopyProperties and FromBinary assign the field without this step.
            mdBarEntryDate = CleanDate(Value)
        End Set
    End Property
    '
    Private Property IPosition_BarExitDate() As Date Implements IPosition.BarExitDate
        Get
            IPosition_BarExitDate = mdBarExitDate
        End Get
        Set(ByVal Value As Date)
            mdBarExitDate = CleanDate(Value)
        End Set
    End Property
    '
    Private Property IPosition_AggregateQuantity() As Single Implements IPosition.AggregateQuantity
        Get
            IPosition_AggregateQuantity = mfAggregateQuantity
        End Get
        Set(ByVal Value As Single)
            ' Stored as given. The closeable and pending quantities are not updated to match it,
            ' nor is it recalculated from them.
            mfAggregateQuantity = Value
        End Set
    End Property
    '
    Private Property IPosition_CloseableQuantity() As Single Implements IPosition.CloseableQuantity
        Get
            IPosition_CloseableQuantity = mfCloseableQuantity
        End Get
        Set(ByVal Value As Single)
            mfCloseableQuantity = Value
        End Set
    End Property
    '
    Private Property IPosition_EntryPrice() As Double Implements IPosition.EntryPrice
        Get
            IPosition_EntryPrice = mdEntryPrice
        End Get
        Set(ByVal Value As Double)
            mdEntryPrice = Value
        End Set
    End Property
    '
    Private Property IPosition_ExitPrice() As Double Implements IPosition.ExitPrice
        Get
            IPosition_ExitPrice = mdExitPrice
        End Get
        Set(ByVal Value As Double)
            mdExitPrice = Value
        End Set
    End Property
    '
    Private Property IPosition_LastPrice() As Double Implements IPosition.LastPrice
        Get
            IPosition_LastPrice = mdLastPrice
        End Get
        Set(ByVal Value As Double)
            ' TotalValue also writes this field, so a later TotalValue call replaces whatever was
            ' set here.
            mdLastPrice = Value
        End Set
    End Property
    '
    Private Property IPosition_PendingBuyQuantity() As Single Implements IPosition.PendingBuyQuantity
        Get
            IPosition_PendingBuyQuantity = mfPendingBuyQuantity
        End Get
        Set(ByVal Value As Single)
            mfPendingBuyQuantity = Value
        End Set
    End Property
    '
    Private Property IPosition_PendingSellQuantity() As Single Implements IPosition.PendingSellQuantity
        Get
            IPosition_PendingSellQuantity = mfPendingSellQuantity
        End Get
        Set(ByVal Value As Single)
            mfPendingSellQuantity = Value
        End Set
    End Property
    '
    Private Property IPosition_BarsInTrade() As Integer Implements IPosition.BarsInTrade
        Get
            IPosition_BarsInTrade = mnBarsInTrade
        End Get
        Set(ByVal Value As Integer)
            mnBarsInTrade = Value
        End Set
    End Property
    '
    Private Property IPosition_CurrentPL() As Double Implements IPosition.CurrentPL
        Get
            IPosition_CurrentPL = mdCurrentPL
        End Get
        Set(ByVal Value As Double)
            mdCurrentPL = Value
        End Set
    End Property
    '
    Private Property IPosition_CurrentPLPercent() As Double Implements IPosition.CurrentPLPercent
        Get
            IPosition_CurrentPLPercent = mdCurrentPLPercent
        End Get
        Set(ByVal Value As Double)
            mdCurrentPLPercent = Value
        End Set
    End Property
    '
    Private Property IPosition_Investment() As Double Implements IPosition.Investment
        Get
            IPosition_Investment = mdInvestment
        End Get
        Set(ByVal Value As Double)
            mdInvestment = Value
        End Set
    End Property
    '
    Private Property IPosition_RealizedPL() As Double Implements IPosition.RealizedPL
        Get
            IPosition_RealizedPL = mdRealizedPL
        End Get
        Set(ByVal Value As Double)
            mdRealizedPL = Value
        End Set
    End Property
    '
    Private Property IPosition_CurrentCommission() As Double Implements IPosition.CurrentCommission
        Get
            IPosition_CurrentCommission = mdCurrentCommission
        End Get
        Set(ByVal Value As Double)
            mdCurrentCommission = Value
        End Set
    End Property
    '
    Private ReadOnly Property IPosition_NumTransactions() As Integer Implements IPosition.NumTransactions
        Get
            ' Always a count of at least zero, since the array is created empty in the constructor
            ' and refilled rather than set to Nothing.
            IPosition_NumTransactions = matTransactions.Length
        End Get
    End Property
    '
    Private ReadOnly Property IPosition_Transactions(ByVal nIndex As Integer) As IPosition.TypePositionTransaction Implements IPosition.Transaction
        Get
            ' Indexes the sorted array, so index 0 is the earliest transaction and NumTransactions
            ' − 1 the latest.
            IPosition_Transactions = matTransactions(nIndex)
        End Get
    End Property
    '
    Private ReadOnly Property IPosition_Transactions() As IPosition.TypePositionTransaction() Implements IPosition.Transactions
        Get
            ' Returns the array itself rather than a copy. Changes made through it bypass the
            ' sorting that AddTransaction and EditTransaction perform.
            IPosition_Transactions = matTransactions
        End Get
    End Property
    '
    Public Property OptionChainLastUpdated() As DateTime
        Get
            Const sPROC As String = "OptionChainLastUpdated.GET"

            Dim sEx As String = ""

            Try

                ' Only exceptions accepted by FilterNativeException are logged here. The setter
                ' below has no such handling.
                OptionChainLastUpdated = mdOptionChainLastUpdated

            Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sEx)
                LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEx, False)
            End Try

        End Get
        '
        Set(ByVal value As DateTime)
            Const sPROC As String = "OptionChainLastUpdated.SET"

            mdOptionChainLastUpdated = value

        End Set
    End Property
    '
    '========================================================================================================
    ' PRIVATE STUFF
    '========================================================================================================
    '
    Private Shared Function SortByDateAsc(ByVal oX As IPosition.TypePositionTransaction, ByVal oY As IPosition.TypePositionTransaction) As Integer
        Const sPROC As String = "SortByDateAsc"

        Dim nReturn As Integer

        ' Shared and without instance state, so it serves as the Comparison delegate for
        ' Array.Sort. Only dTransDate is compared, so entries with equal times compare equal
        ' whatever their order number or action. Because Array.Sort is not stable, such entries
        ' may come out in either order after each sort.
        nReturn = oX.dTransDate.CompareTo(oY.dTransDate)

        SortByDateAsc = nReturn

    End Function

End Class
