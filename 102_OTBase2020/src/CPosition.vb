' Holds one trading position for a manager and account: its symbol and underlyer details,
' quantities, prices, profit and loss figures, an optional option contract and a list of
' transactions sorted by date. The implementing properties are private, so outside this class
' callers reach them only through the IPosition interface. Transactions enter through
' AddTransaction, and Clone, CopyProperties and FromBinary all reuse it, so transactions added on
' those paths are re-sorted by date as they go in. ToBinary and FromBinary are a matched pair that
' write and read the fields in one fixed order, appending the option contract only for option
' positions. TotalValue also records the price it is given as the last price.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Inheriting MarshalByRefObject lets instances be used across application domain boundaries by
''' reference instead of being copied.
''' </summary>
Public Class CPosition
    Inherits MarshalByRefObject
    Implements IPosition

    ''' <summary>
    ''' Manager and account are the first two keys in CompareTo and the first two strings in the
    ''' binary record.
    ''' </summary>
    Private msManagerID As String
    Private msAccountName As String

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    ''' <summary>
    ''' The symbol type picks the multiplier in TotalValue and decides whether the option contract
    ''' is cloned, copied, written or read.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private msUnderlyerSymbol As String
    Private msUnderlyerCountry As String
    Private msUnderlyerExchange As String
    Private mnUnderlyerSymbolType As enuSymbolType
    Private mdPriceFactor As Double
    Private mdMargin As Double
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Clone and ToBinary call into this contract whenever the symbol type is option, so option
    ''' positions need it set.
    ''' </summary>
    Private moOption As IOption
    Private msMemo As String
    Private mnAdvisor As Integer
    Private mdEntryDate As Date
    Private mdExitDate As Date
    ''' <summary>
    ''' Bar dates go through CleanDate when set through the BarEntryDate and BarExitDate setters,
    ''' but FromBinary assigns these fields directly.
    ''' </summary>
    Private mdBarEntryDate As Date
    Private mdBarExitDate As Date
    ''' <summary>
    ''' The aggregate is set independently of the closeable and pending quantities, except in
    ''' FromBinary, which rebuilds it from them.
    ''' </summary>
    Private mfAggregateQuantity As Single
    Private mfCloseableQuantity As Single
    Private mdEntryPrice As Double
    Private mdExitPrice As Double
    Private mdStrikePrice As Double
    ''' <summary>
    ''' TotalValue overwrites this with the price it is given, so valuing a position also changes
    ''' the last price that CompareTo, Clone and ToBinary use.
    ''' </summary>
    Private mdLastPrice As Double
    Private mfPendingBuyQuantity As Single
    Private mfPendingSellQuantity As Single
	Private mdCurrentPL As Double
    Private mdCurrentPLPercent As Double
	Private mdInvestment As Double
    Private mdRealizedPL As Double
    Private mdCurrentCommission As Double
    Private mnBarsInTrade As Integer
    Private mdOptionChainLastUpdated As Date
    ''' <summary>
    ''' Kept in ascending date order after each add or edit, so an index into it refers to date
    ''' order and can shift after any change.
    ''' </summary>
    Private matTransactions As IPosition.TypePositionTransaction()

	' ===================================================================================
    '   CPosition.TotalValue()
    '
    '   Description: Return the total value of the position
	'   Called    by: OpenTrader
	' ===================================================================================
    Public Function TotalValue(ByVal dLastPrice As Double) As Double
        Dim sNativeInfo As String = String.Empty

        Try

            ' The price is stored before the branch, so this side effect happens for every symbol
            ' type.
            mdLastPrice = dLastPrice

            If mnSymbolType = enuSymbolType.enuSymbolTypeStock Then
                ' AggregateQuantity and LastPrice SHOULD always have the same sign
                ' Therefore, Position value is ALWAYS +ve
                ' REMOVED 05/02/05 results in -ve Gross and so CurrentPL is negative or smaller than it should be
                ' from formula : CurrentPL = TotalValue - Investment - Fees
                ' When prices FELL BELOW the buy in price! 
                ' Therefore ensure that TotalValue is ALWAYS +ve
                Return dLastPrice * mfAggregateQuantity
            ElseIf mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
                ' Option positions are multiplied by 100: a price of 2.5 on a quantity of 3 gives
                ' 2.5 * 3 * 100 = 750, whereas 10 shares of stock at 12 give 120.
                Return dLastPrice * mfAggregateQuantity * 100
            Else
                ' Every other symbol type is valued the same way as a stock, price times aggregate
                ' quantity.
                Return dLastPrice * mfAggregateQuantity
            End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			' When the filter accepts the exception, it is logged with the native details the
			' filter produced, and the function returns the Double default of 0. If the filter
			' returns false, the exception propagates to the caller.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

    End Function

	' ===================================================================================
	'   CPosition.CompareTo()
	'   Description: Compare the given object field by field
	'                   and return  0 if equal
	'                              -1 if less
	'                               1 if higher
	'   Called    by: *both clients
	' ===================================================================================
	Public Function CompareTo(ByVal oObject As Object) As Integer _
		Implements System.IComparable.CompareTo
		Dim sNativeInfo As String = String.Empty

		Dim nComparison As Integer
        Dim i As IPosition

        Try
			' if uninitialized return less than
			If oObject Is Nothing Then
				' A null argument yields -1, the same result as an argument that does not
				' implement IPosition.
				nComparison = -1
				GoTo CompareToExit
			End If

			If Not TypeOf oObject Is IPosition Then
                nComparison = -1
                GoTo CompareToExit
            End If

            ' The argument is read only through IPosition, so it may be any implementation, not
            ' just a CPosition.
            i = DirectCast(oObject, IPosition)

            ' Each field is compared as the argument's value against this instance's value, and
            ' the first nonzero result is returned. With an argument ManagerID of "B" and this one
            ' "A", String.CompareTo gives 1 and no later field is examined.
            nComparison = i.ManagerID.CompareTo(msManagerID)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.AccountName.CompareTo(msAccountName)
			If nComparison <> 0 Then GoTo CompareToExit

            ' Numeric and date fields use their own CompareTo, so quantities, money and dates
            ' order numerically. Every field must tie before the option contracts are looked at.
            nComparison = i.AggregateQuantity.CompareTo(mfAggregateQuantity)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.BarEntryDate.CompareTo(mdBarEntryDate)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.BarExitDate.CompareTo(mdBarExitDate)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.BarsInTrade.CompareTo(mnBarsInTrade)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.CloseableQuantity.CompareTo(mfCloseableQuantity)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Compression.CompareTo(mnCompression)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Country.CompareTo(msCountry)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.CurrentCommission.CompareTo(mdCurrentCommission)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.CurrentPL.CompareTo(mdCurrentPL)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.CurrentPLPercent.CompareTo(mdCurrentPLPercent)
            If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Investment.CompareTo(mdInvestment)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.EntryDate.CompareTo(mdEntryDate)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.EntryPrice.CompareTo(mdEntryPrice)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Exchange.CompareTo(msExchange)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.ExitDate.CompareTo(mdExitDate)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.ExitPrice.CompareTo(mdExitPrice)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.LastPrice.CompareTo(mdLastPrice)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Margin.CompareTo(mdMargin)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Memo.CompareTo(msMemo)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Advisor.CompareTo(mnAdvisor)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.PendingBuyQuantity.CompareTo(mfPendingBuyQuantity)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.PendingSellQuantity.CompareTo(mfPendingSellQuantity)
			If nComparison <> 0 Then GoTo CompareToExit

            ' Enum fields compare by their underlying numeric values, not by name.
            nComparison = i.Periodicity.CompareTo(mnPeriodicity)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.PriceFactor.CompareTo(mdPriceFactor)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.RealizedPL.CompareTo(mdRealizedPL)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.Symbol.CompareTo(msSymbol)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.SymbolType.CompareTo(mnSymbolType)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.UnderlyerCountry.CompareTo(msUnderlyerCountry)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.UnderlyerExchange.CompareTo(msUnderlyerExchange)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.UnderlyerSymbol.CompareTo(msUnderlyerSymbol)
			If nComparison <> 0 Then GoTo CompareToExit

            nComparison = i.UnderlyerSymbolType.CompareTo(mnUnderlyerSymbolType)
			If nComparison <> 0 Then GoTo CompareToExit

			' The contracts themselves are compared only when both exist, and the ordering between
			' them is left to the IOption implementation.
			If Not i.OptionContract Is Nothing AndAlso Not moOption Is Nothing Then
                nComparison = i.OptionContract.CompareTo(moOption)
                If nComparison <> 0 Then GoTo CompareToExit
            End If

            ' When only oObject holds a contract, the result is 1. When only this position holds
            ' one, the result is -1.
            If Not i.OptionContract Is Nothing AndAlso moOption Is Nothing Then ' 1st is Option, 2nd is stock
                nComparison = 1
                GoTo CompareToExit
            ElseIf Not moOption Is Nothing AndAlso i.OptionContract Is Nothing Then    ' 1st is stock, 2nd is Option
                nComparison = -1
                GoTo CompareToExit
            End If

CompareToExit:
            ' Reached both by the GoTo jumps and by falling through when every field ties, in
            ' which case nComparison is still 0.
            CompareTo = nComparison

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			' A logged exception leaves the Integer result at its default of 0, so the two
			' positions then read as equal.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Function

	' ===================================================================================
	'   CPosition.Clone
	'   Description: clone a CPosition object
	'	Called by  : OpenTrader.GetAllPositionsAsOf()
	' ===================================================================================
	Private Function Clone() As IPosition Implements IPosition.Clone
		Dim oTransaction As IPosition.TypePositionTransaction
        Dim oPosition As CPosition

        ' Builds a separate position by assigning each field through the new instance's
        ' properties. Private members of another instance of the same class are accessible from
        ' here.
        oPosition = New CPosition

        oPosition.ManagerID = msManagerID
        oPosition.AccountName = msAccountName
        oPosition.Symbol = msSymbol
        oPosition.Country = msCountry
        oPosition.Exchange = msExchange
        oPosition.SymbolType = mnSymbolType
        oPosition.UnderlyerSymbol = msUnderlyerSymbol
        oPosition.UnderlyerCountry = msUnderlyerCountry
        oPosition.UnderlyerExchange = msUnderlyerExchange
        oPosition.UnderlyerSymbolType = mnUnderlyerSymbolType
        oPosition.PriceFactor = mdPriceFactor
        oPosition.Margin = mdMargin
        oPosition.Memo = msMemo
        oPosition.Advisor = mnAdvisor

        oPosition.Periodicity = mnPeriodicity
        oPosition.Compression = mnCompression
        oPosition.BarsInTrade = mnBarsInTrade

        oPosition.AggregateQuantity = mfAggregateQuantity
        oPosition.CloseableQuantity = mfCloseableQuantity
        oPosition.CurrentPL = mdCurrentPL
        oPosition.CurrentPLPercent = mdCurrentPLPercent
        oPosition.Investment = mdInvestment

        ' Going through the BarEntryDate and BarExitDate setters runs CleanDate on the copied
        ' dates.
        oPosition.BarEntryDate = mdBarEntryDate
        oPosition.BarExitDate = mdBarExitDate
        oPosition.EntryDate = mdEntryDate
        oPosition.EntryPrice = mdEntryPrice
        oPosition.ExitDate = mdExitDate
        oPosition.ExitPrice = mdExitPrice
        oPosition.LastPrice = mdLastPrice
        oPosition.PendingBuyQuantity = mfPendingBuyQuantity
        oPosition.PendingSellQuantity = mfPendingSellQuantity
        oPosition.RealizedPL = mdRealizedPL
        oPosition.CurrentCommission = mdCurrentCommission


        ' Transactions are replayed through AddTransaction instead of sharing the array. A blank
        ' order number entry whose date equals the entry before it is therefore stored one second
        ' later in the clone.
        If Not (matTransactions Is Nothing) AndAlso (matTransactions.Length > 0) Then
            For Each oTransaction In matTransactions
                oPosition.AddTransaction(oTransaction.sOrderNumber, _
                                            oTransaction.dTransDate, _
                                            oTransaction.nOrderAction, _
                                            oTransaction.nOrderType, _
                                            oTransaction.bMultiLeg, _
                                            oTransaction.fQuantity, _
                                            oTransaction.dPrice, _
                                            oTransaction.dCommission, _
                                            oTransaction.dFees, _
                                            oTransaction.dAmount)
            Next
        End If

        ' For option positions moOption must be non-null here, and the clone receives whatever
        ' moOption.Clone returns.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            oPosition.OptionContract = moOption.Clone()
        End If

        ' OptionChainLastUpdated is not among the assigned fields, so the clone keeps the default
        ' date for it.
        Return oPosition

    End Function

    ' ===================================================================================
    '   CPosition.CopyProperties
    '   Description: copy all proeprties of CPosition
    '	Called by  : OpenTrader.GetAllPositionsAsOf()
    ' ===================================================================================
    Private Sub CopyProperties(ByVal oPositionSource As IPosition) Implements IPosition.CopyProperties
        Dim oTransaction As IPosition.TypePositionTransaction

        ' Overwrites this instance in place from any IPosition, the reverse direction of Clone,
        ' reading each value through the source's interface properties.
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
        ' Emptying the array to zero length before the replay makes this a replacement rather than
        ' a merge. It also gives AddTransaction a non-null array whose Length it can read.
        ReDim matTransactions(-1)

        ' Each source transaction is re-added, so the list is re-sorted, and blank order number
        ' entries that share the preceding date move forward one second.
        If oPositionSource.NumTransactions > 0 Then
            For Each oTransaction In oPositionSource.Transactions
                AddTransaction(oTransaction.sOrderNumber, oTransaction.dTransDate, oTransaction.nOrderAction, oTransaction.nOrderType, oTransaction.bMultiLeg, oTransaction.fQuantity, oTransaction.dPrice, oTransaction.dCommission, oTransaction.dFees, oTransaction.dAmount)
            Next
        End If

        ' An existing contract object is reused and filled in place. For sources that are not
        ' options, the current moOption is left as it is.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            If moOption Is Nothing Then
                moOption = New COption
            End If
            moOption.CopyProperties(oPositionSource.OptionContract)
        End If

    End Sub


    ' ===================================================================================
    '   CPosition.ToBinary()
    '   Description: write CPosition to the binary
    '	Called by  : OpenTrader.GetAllPositionsAsOf()
    '                OpenTrader.SetAccountPositions
    ' ===================================================================================
    Private Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IPosition.ToBinary
        Dim i As Integer

		' The order of the writes here is the stream format and must match FromBinary exactly;
		' inserting, removing or retyping any write shifts every field read after it.
		CBinaryUtils.StringToBinary(msManagerID, oWriter)
		CBinaryUtils.StringToBinary(msAccountName, oWriter)

		CBinaryUtils.StringToBinary(msSymbol, oWriter)
		CBinaryUtils.StringToBinary(msCountry, oWriter)
		CBinaryUtils.StringToBinary(msExchange, oWriter)
		' Enums and the compression value are narrowed to Int16, and FromBinary reads them back
		' with ReadInt16.
		oWriter.Write(CShort(mnSymbolType))
		CBinaryUtils.StringToBinary(msUnderlyerSymbol, oWriter)
		CBinaryUtils.StringToBinary(msUnderlyerCountry, oWriter)
		CBinaryUtils.StringToBinary(msUnderlyerExchange, oWriter)
		oWriter.Write(CShort(mnUnderlyerSymbolType))
		oWriter.Write(CShort(mnPeriodicity))
		oWriter.Write(CShort(mnCompression))

		' Dates are written as OLE Automation doubles via ToOADate and rebuilt with
		' Date.FromOADate on read.
		oWriter.Write(CDbl(mdBarEntryDate.ToOADate()))
		oWriter.Write(CDbl(mdBarExitDate.ToOADate()))
		oWriter.Write(mdEntryDate.ToOADate)
        oWriter.Write(mdExitDate.ToOADate)

		' Only the closeable and pending quantities are written. FromBinary rebuilds the aggregate
		' from these three. CurrentPLPercent, Investment and BarsInTrade have no slot in the
		' record.
		oWriter.Write(CSng(mfCloseableQuantity))
        oWriter.Write(CSng(mfPendingBuyQuantity))
        oWriter.Write(CSng(mfPendingSellQuantity))
        oWriter.Write(CDbl(mdPriceFactor))
		oWriter.Write(CDbl(mdMargin))
		oWriter.Write(CDbl(mdEntryPrice))
		oWriter.Write(CDbl(mdExitPrice))
		oWriter.Write(CDbl(mdCurrentPL))
		oWriter.Write(CDbl(mdRealizedPL))
		oWriter.Write(CDbl(mdCurrentCommission))
		oWriter.Write(CDbl(mdLastPrice))
		oWriter.Write(CInt(mnAdvisor))

		CBinaryUtils.StringToBinary(msMemo, oWriter)

		' The count is written as Int32 before the records so the reader knows how many follow.
		' Each record holds order number, date, action, type, quantity, price, commission, amount
		' and the multi-leg flag, in that order.
		oWriter.Write(matTransactions.Length)
		For i = 0 To matTransactions.Length - 1
			With matTransactions(i)
				CBinaryUtils.StringToBinary(.sOrderNumber, oWriter)
				oWriter.Write(CDbl(.dTransDate.ToOADate))
				oWriter.Write(CShort(.nOrderAction))
				oWriter.Write(CShort(.nOrderType))
				oWriter.Write(CSng(.fQuantity))
				oWriter.Write(CDbl(.dPrice))
				oWriter.Write(CDbl(.dCommission))
				oWriter.Write(CDbl(.dAmount))
				oWriter.Write(CBool(.bMultiLeg))
			End With
		Next

		' The contract is written last and only for option positions, so the reader decides from
		' the symbol type it has already read whether to expect it.
		If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
			moOption.ToBinary(oWriter)
		End If

	End Sub

    ' ===================================================================================
    '   CPosition.FromBinary()
    '   Description: Read CPosition from the stream 
    '	Called by  : ModModuleOpenTrader.ReadAllPositionsHistory()
    ' ===================================================================================
    Private Sub FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IPosition.FromBinary
        Dim i As Integer
        Dim nNum As Integer
        Dim oTransaction As IPosition.TypePositionTransaction

        ' Reads the record written by ToBinary into this instance, field for field in the same
        ' order.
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
        ' For example, a closeable quantity of 100 with 20 pending to buy and 50 pending to sell
        ' gives an aggregate of 100 + 20 - 50 = 70.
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

		' The records read here are added to whatever the array already holds, since it is not
		' cleared first.
		nNum = oReader.ReadInt32
		For i = 0 To nNum - 1
			With oTransaction
				.sOrderNumber = CBinaryUtils.StringFromBinary(oReader)
				.dTransDate = Date.FromOADate(oReader.ReadDouble)
				.nOrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
				.nOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
				.fQuantity = oReader.ReadSingle
				.dPrice = oReader.ReadDouble
				.dCommission = oReader.ReadDouble
				.dAmount = oReader.ReadDouble
				.bMultiLeg = oReader.ReadBoolean

				' A position's entry date should be 1st transaction date
                ' EXCEPTION: APE-883 Entry date for backoffice positions should equal 1st transaction date. 
                If (i = 0) Then
                    ' When CleanDate maps the stored entry date and the first transaction's date
                    ' to the same value, the entry date takes the transaction's exact timestamp.
                    ' Otherwise the stored entry date is kept.
                    If (CleanDate(mdEntryDate) = CleanDate(oTransaction.dTransDate)) Then
                        If (mdEntryDate <> (oTransaction.dTransDate)) Then
                            mdEntryDate = oTransaction.dTransDate
                        End If
                    End If
                ElseIf (i = (nNum - 1)) Then
                    ' The exit date is matched against the last transaction in the same way, but
                    ' only when there are at least two records, because with one record index 0
                    ' takes the first branch.
                    If (CleanDate(mdExitDate) = CleanDate(oTransaction.dTransDate)) Then
                        If (mdExitDate <> oTransaction.dTransDate) Then
                            mdExitDate = oTransaction.dTransDate
                        End If
                    End If
                End If

                ' Each record goes through AddTransaction, so the loaded list ends up sorted and
                ' may have blank order number dates moved forward as described there.
                AddTransaction(oTransaction.sOrderNumber, oTransaction.dTransDate, oTransaction.nOrderAction, oTransaction.nOrderType, oTransaction.bMultiLeg, oTransaction.fQuantity, oTransaction.dPrice, oTransaction.dCommission, oTransaction.dFees, oTransaction.dAmount)
			End With
		Next

        ' A new contract object is created and filled from the stream for option positions,
        ' replacing any earlier reference.
        If mnSymbolType = enuSymbolType.enuSymbolTypeOption Then
            moOption = New COption
            moOption.FromBinary(oReader)
        End If

    End Sub

    ' ===================================================================================
    '   CPosition.AddTransaction
    '   Description: Add the transaction to the transaction array
	'	Called by  : CPosition.CopyProperties
	'                ModModuleOpenTrader.AddClientPositionTransaction
    '                ModMidOpenTrader.ClosePosition
    '                ModMidOpenTrader.AddClientOpenPosition
	'                ModMidOpenTrader.UpdateClientOpenPosition
    ' ===================================================================================
    Private Sub AddTransaction(ByVal sOrderNumber As String, _
                       ByVal dTransDate As Date, _
                       ByVal nOrderAction As IOrder.enuOrderAction, _
                       ByVal nOrderType As IOrder.enuOrderType, _
                       ByVal bMultiLeg As Boolean, _
                       ByVal fQuantity As Single, _
                       ByVal dPrice As Double, _
                       ByVal dCommission As Double, _
                       ByVal dFees As Double, _
                       ByVal dAmount As Double) Implements IPosition.AddTransaction

		Dim oTransaction As IPosition.TypePositionTransaction

		oTransaction = New IPosition.TypePositionTransaction
		' A null order number is stored as an empty string, so the Length check below and ToBinary
		' can use it.
		If sOrderNumber Is Nothing Then
			oTransaction.sOrderNumber = ""
		Else
			oTransaction.sOrderNumber = sOrderNumber
		End If
		oTransaction.dTransDate = dTransDate
		oTransaction.nOrderAction = nOrderAction
		oTransaction.nOrderType = nOrderType
		oTransaction.bMultiLeg = bMultiLeg
        oTransaction.fQuantity = fQuantity
        oTransaction.dPrice = dPrice
		oTransaction.dCommission = dCommission
		oTransaction.dFees = dFees
        oTransaction.dAmount = dAmount

        ' Only entries without an order number are moved, and only when they match the last
        ' element, which after the previous sort holds the latest date. A new blank entry at
        ' 10:00:00 after an existing 10:00:00 entry is stored at 10:00:01. A match with an earlier
        ' element leaves the date as it is.
        If (oTransaction.sOrderNumber.Length = 0) Then
            If (matTransactions.Length > 0) Then
                If (matTransactions(matTransactions.Length - 1).dTransDate = oTransaction.dTransDate) Then
                    oTransaction.dTransDate = dTransDate.AddSeconds(1.0#)
                End If
            End If
        End If

		' Using the current length as the new upper bound grows the array by exactly one slot,
		' which the next line fills.
		ReDim Preserve matTransactions(matTransactions.Length)
		matTransactions(matTransactions.Length - 1) = oTransaction
		' Re-sorting after every append keeps dates ascending. Array.Sort is not stable, so
		' entries with equal dates may change their relative order.
		Array.Sort(matTransactions, AddressOf SortByDateAsc)

	End Sub

	' ===================================================================================
	'   CPosition.EditTransaction
	'	   Called     by: Client.InfragisticsNETProject
	' ===================================================================================
	Private Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
					ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double) Implements IPosition.EditTransaction
		Dim oTransaction As IPosition.TypePositionTransaction

		' The entry at nTransNumber is replaced by a fresh record, so bMultiLeg and dFees, which
		' this method does not take, go back to their defaults.
		oTransaction = New IPosition.TypePositionTransaction
		If sOrderNumber Is Nothing Then
			oTransaction.sOrderNumber = ""
		Else
			oTransaction.sOrderNumber = sOrderNumber
		End If
		oTransaction.dTransDate = dTransDate
		oTransaction.nOrderAction = nOrderAction
		oTransaction.nOrderType = nOrderType
        oTransaction.fQuantity = fQuantity
        oTransaction.dPrice = dPrice
        oTransaction.dCommission = dCommission
        oTransaction.dAmount = dAmount

        ' An index outside the array raises IndexOutOfRangeException. No blank order number date
        ' adjustment is made here, unlike in AddTransaction.
        matTransactions(nTransNumber) = oTransaction
		' After the sort, the edited record may sit at a different index, so indices taken before
		' the edit can point at other transactions.
		Array.Sort(matTransactions, AddressOf SortByDateAsc)

	End Sub


	' ===================================================================================
	'   CPosition.DeleteTransaction()
	'   Description: Remove a transaction from the transaction list 
	' ===================================================================================
	Private Sub DeleteTransaction(ByVal nTransNumber As Integer) Implements IPosition.DeleteTransaction
		Dim i As Integer

		' Shifts each later entry down by one, overwriting the deleted slot. With four entries and
		' index 1, entries 2 and 3 move to slots 1 and 2.
		For i = nTransNumber To matTransactions.Length - 2
			matTransactions(i) = matTransactions(i + 1)
		Next

		' An upper bound of Length - 2 drops the now duplicated last slot, leaving three entries
		' in that example. Order is preserved, so no re-sort is needed.
		ReDim Preserve matTransactions(matTransactions.Length - 2)

	End Sub


	' ===================================================================================
	'   CPosition.Property
	' ===================================================================================
	Private Property ManagerID() As String Implements IPosition.ManagerID
		Get
			' These accessors store and return their values with no checks, except Memo and the
			' two bar dates below.
			Return msManagerID
		End Get
		Set(ByVal Value As String)
			msManagerID = Value
		End Set
	End Property
	Private Property AccountName() As String Implements IPosition.AccountName
		Get
			Return msAccountName
		End Get
		Set(ByVal Value As String)
			msAccountName = Value
		End Set
	End Property
	Private Property Symbol() As String Implements IPosition.Symbol
		Get
			Return msSymbol
		End Get
		Set(ByVal Value As String)
			msSymbol = Value
		End Set
	End Property
	Private Property Country() As String Implements IPosition.Country
		Get
			Return msCountry
		End Get
		Set(ByVal Value As String)
			msCountry = Value
		End Set
	End Property
	Private Property Exchange() As String Implements IPosition.Exchange
		Get
			Return msExchange
		End Get
		Set(ByVal Value As String)
			msExchange = Value
		End Set
	End Property
    ''' <summary>
    ''' Setting the type to option makes Clone and ToBinary call into OptionContract, which must
    ''' then hold a contract.
    ''' </summary>
    Private Property SymbolType() As enuSymbolType Implements IPosition.SymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnSymbolType = Value
        End Set
    End Property
    Private Property UnderlyerSymbol() As String Implements IPosition.UnderlyerSymbol
        Get
            Return msUnderlyerSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyerSymbol = Value
        End Set
    End Property
    Private Property UnderlyerCountry() As String Implements IPosition.UnderlyerCountry
        Get
            Return msUnderlyerCountry
        End Get
        Set(ByVal Value As String)
            msUnderlyerCountry = Value
        End Set
    End Property
    Private Property UnderlyerExchange() As String Implements IPosition.UnderlyerExchange
        Get
            Return msUnderlyerExchange
        End Get
        Set(ByVal Value As String)
            msUnderlyerExchange = Value
        End Set
    End Property
    Private Property UnderlyerSymbolType() As enuSymbolType Implements IPosition.UnderlyerSymbolType
        Get
            Return mnUnderlyerSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnUnderlyerSymbolType = Value
        End Set
    End Property
	Private Property PriceFactor() As Double Implements IPosition.PriceFactor
		Get
			Return mdPriceFactor
		End Get
		Set(ByVal Value As Double)
			mdPriceFactor = Value
		End Set
	End Property
    Private Property Margin() As Double Implements IPosition.Margin
        Get
            Return mdMargin
        End Get
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
    End Property
    Private Property Periodicity() As enuPeriodicity Implements IPosition.Periodicity
        Get
            Return mnPeriodicity
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property
    Private Property Compression() As Short Implements IPosition.Compression
        Get
            Return mnCompression
        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property
    Private Property OptionContract() As IOption Implements IPosition.OptionContract
        Get
            Return moOption
        End Get
        Set(ByVal Value As IOption)
            ' The setter stores the reference it is given without copying it.
            moOption = Value
        End Set
    End Property
    Private Property Memo() As String Implements IPosition.Memo
		Get
			Return msMemo
		End Get
		Set(ByVal Value As String)
            ' A null memo is stored as an empty string, so this setter never leaves the field null
            ' for ToBinary and CompareTo.
            If Not Value Is Nothing Then
                msMemo = Value
            Else
                msMemo = ""
            End If
		End Set
	End Property
	Private Property Advisor() As Integer Implements IPosition.Advisor
		Get
			Return mnAdvisor
		End Get
		Set(ByVal Value As Integer)
			mnAdvisor = Value
		End Set
	End Property
	Private Property EntryDate() As Date Implements IPosition.EntryDate
		Get
			Return mdEntryDate
		End Get
		Set(ByVal Value As Date)
			mdEntryDate = Value
		End Set
	End Property
	Private Property ExitDate() As Date Implements IPosition.ExitDate
		Get
			Return mdExitDate
		End Get
		Set(ByVal Value As Date)
			mdExitDate = Value
		End Set
	End Property
	Private Property BarEntryDate() As Date Implements IPosition.BarEntryDate
		Get
			Return mdBarEntryDate
		End Get
		Set(ByVal Value As Date)
			' Bar dates pass through CleanDate on every set, the same helper FromBinary uses when
			' it matches transaction days.
			mdBarEntryDate = CleanDate(Value)
		End Set
	End Property
	Private Property BarExitDate() As Date Implements IPosition.BarExitDate
		Get
			Return mdBarExitDate
		End Get
		Set(ByVal Value As Date)
			mdBarExitDate = CleanDate(Value)
		End Set
	End Property
	Private Property AggregateQuantity() As Single Implements IPosition.AggregateQuantity
		Get
			Return mfAggregateQuantity
		End Get
		Set(ByVal Value As Single)
			' Stored as given; nothing here keeps it equal to the closeable quantity plus pending
			' buys minus pending sells.
			mfAggregateQuantity = Value
		End Set
	End Property
	Private Property CloseableQuantity() As Single Implements IPosition.CloseableQuantity
		Get
			Return mfCloseableQuantity
		End Get
		Set(ByVal Value As Single)
			mfCloseableQuantity = Value
		End Set
	End Property
	Private Property EntryPrice() As Double Implements IPosition.EntryPrice
		Get
			Return mdEntryPrice
		End Get
		Set(ByVal Value As Double)
			mdEntryPrice = Value
		End Set
	End Property
	Private Property ExitPrice() As Double Implements IPosition.ExitPrice
		Get
			Return mdExitPrice
		End Get
		Set(ByVal Value As Double)
			mdExitPrice = Value
		End Set
	End Property
	Private Property LastPrice() As Double Implements IPosition.LastPrice
		Get
			Return mdLastPrice
		End Get
		Set(ByVal Value As Double)
			mdLastPrice = Value
		End Set
	End Property
	Private Property PendingBuyQuantity() As Single Implements IPosition.PendingBuyQuantity
		Get
			Return mfPendingBuyQuantity
		End Get
		Set(ByVal Value As Single)
			mfPendingBuyQuantity = Value
		End Set
    End Property
    Private Property PendingSellQuantity() As Single Implements IPosition.PendingSellQuantity
        Get
            Return mfPendingSellQuantity
        End Get
        Set(ByVal Value As Single)
            mfPendingSellQuantity = Value
        End Set
    End Property
    Private Property BarsInTrade() As Integer Implements IPosition.BarsInTrade
        Get
            Return mnBarsInTrade
        End Get
        Set(ByVal Value As Integer)
            mnBarsInTrade = Value
        End Set
    End Property
	Private Property CurrentPL() As Double Implements IPosition.CurrentPL
		Get
			Return mdCurrentPL
		End Get
		Set(ByVal Value As Double)
			mdCurrentPL = Value
		End Set
    End Property
    Private Property CurrentPLPercent() As Double Implements IPosition.CurrentPLPercent
        Get
            Return mdCurrentPLPercent
        End Get
        Set(ByVal Value As Double)
            mdCurrentPLPercent = Value
        End Set
    End Property
	Private Property Investment() As Double Implements IPosition.Investment
		Get
			Return mdInvestment
		End Get
		Set(ByVal Value As Double)
			mdInvestment = Value
		End Set
	End Property
	Private Property RealizedPL() As Double Implements IPosition.RealizedPL
		Get
			Return mdRealizedPL
		End Get
		Set(ByVal Value As Double)
			mdRealizedPL = Value
		End Set
	End Property
	Private Property CurrentCommission() As Double Implements IPosition.CurrentCommission
		Get
			Return mdCurrentCommission
		End Get
		Set(ByVal Value As Double)
			mdCurrentCommission = Value
		End Set
    End Property
    Private ReadOnly Property NumTransactions() As Integer Implements IPosition.NumTransactions
        Get
            ' Reads Length directly, so the array must be non-null when this is called.
            Return matTransactions.Length
        End Get
    End Property
    Private ReadOnly Property Transactions(ByVal nIndex As Integer) As IPosition.TypePositionTransaction Implements IPosition.Transactions
        Get
            ' Indexes into the sorted array, so a given index refers to date order and can name a
            ' different transaction after any add or edit.
            Return matTransactions(nIndex)
        End Get
    End Property
    Private ReadOnly Property Transactions As IPosition.TypePositionTransaction() Implements IPosition.Transactions
        Get
            ' Returns the field itself, not a copy, so changes a caller makes to elements of the
            ' returned array change this position's transactions.
            Return matTransactions
        End Get
    End Property


    ''' <summary>
    ''' Public and not part of IPosition. None of Clone, CopyProperties, ToBinary or FromBinary
    ''' carry this value.
    ''' </summary>
    Public Property OptionChainLastUpdated() As Date
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' On a logged exception the getter returns the default Date value.
                Return mdOptionChainLastUpdated
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dValue As Date)
            mdOptionChainLastUpdated = dValue
        End Set
    End Property


    ' ===================================================================================
    ' Privates
    ' ===================================================================================

    ' ===================================================================================
    '   CPosition.SortBy
    '   Description: Assist sorting position transactions by date in ascending order
    ' ===================================================================================
    Private Shared Function SortByDateAsc(ByVal oX As IPosition.TypePositionTransaction, ByVal oY As IPosition.TypePositionTransaction) As Integer
        ' Serves as the Comparison delegate for Array.Sort, ordering by transaction date only.
        ' Ties return 0 and no other field breaks them.
        Return oX.dTransDate.CompareTo(oY.dTransDate)
    End Function

End Class
