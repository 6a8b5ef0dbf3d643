Imports EldeLin.modOTError
Imports OSUtility.CPeriod
Imports OSUtility.modUtility

Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class CDP
    Inherits EldeLin.COTDPBase
    Implements IDisposable

    ' Array holding the close date

    ' Indicators and other calculations

    '
    ' .NET Spread DP implementation
    '


    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        Dim sNATIVE_STACK As String, nCalc As EldeLin.INSCalculations, sKey As String, colKeys As Collections.Specialized.StringCollection
        Dim Calculations As IEnumerator

        sNATIVE_STACK = String.Empty
        Try
            colKeys = New Collections.Specialized.StringCollection

            ' Requires a writer lock because of calculations update on date update
            Me.moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Collect all keys
                Calculations = mcolCalculations.Values.GetEnumerator
                While Calculations.MoveNext()
                    nCalc = Calculations.Current

                    ' If we aren't including native, or this isn't a native, process it
                    If bIncludeNative = True OrElse Not (TypeOf (nCalc) Is OSIndi.CCalc_DPZigZags OrElse TypeOf (nCalc) Is OSIndi.CCalc_DPTrendLines) Then
                        colKeys.Add(nCalc.UniqueID)
                        If TypeOf (nCalc) Is IDisposable Then DirectCast(nCalc, IDisposable).Dispose()
                    End If
                End While
                If bIncludeNative = True Then
                    mcolCalculations.Clear()
                Else
                    ' Remove Calculations from sorted list
                    With colKeys.GetEnumerator
                        While .MoveNext
                            sKey = .Current
                            mcolCalculations.Remove(sKey)
                        End While
                    End With
                End If
            Finally
                Me.moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNATIVE_STACK As String

        sNATIVE_STACK = String.Empty
        Try
            Me.moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Reset everything
                mlNumRec = 0

                mafOpen = Nothing
                ' Each array is left at zero length rather than Nothing, so later Length and
                ' UBound reads give 0 and -1 instead of failing.
                ReDim mafOpen(-1)
                mafHigh = Nothing
                ReDim mafHigh(-1)
                mafLow = Nothing
                ReDim mafLow(-1)
                mafClose = Nothing
                ReDim mafClose(-1)
                mafVolume = Nothing
                ReDim mafVolume(-1)
                madDate = Nothing
                ReDim madDate(-1)
                ' Close dates are kept for time-based periods that are not calculated, and also
                ' when no period is set. All other arrays are always cleared.
                If Not moPeriod Is Nothing Then
                    If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                        madCloseDate = Nothing
                        ReDim madCloseDate(-1)
                    End If
                End If
                mafOpenInt = Nothing
                ReDim mafOpenInt(-1)
                malTBO = Nothing
                ReDim malTBO(-1)

                ' Remove all calculations
                RemoveCalculations(True)

                ' After a reset the series is treated as OHLC with nothing calculated yet.
                mbOHLC = True
                mbOHLCCalculated = False

            Finally
                Me.moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try
    End Sub

    '
    ' VB.NET Compatible Functions
    '

    Public Function CreateSpreadDpVB60(ByVal oDP1 As EldeLin.IOTDP, ByVal oDP2 As EldeLin.IOTDP, ByVal sSymbol As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal nPeriod As EldeLin.enuPeriodicity, ByVal nOperator As Integer, ByVal fWeight1 As Single, ByVal fWeight2 As Single, ByVal oDPMgr As EldeLin.IOTDPMgr) As EldeLin.IOTDP
        Dim sNATIVE_STACK As String

        sNATIVE_STACK = String.Empty
        Try
            ' Instance wrapper around the Shared builder. It returns Nothing when the builder
            ' rejects its inputs or when an exception is logged.
            Return CreateSpreadDP(oDP1, oDP2, sSymbol, nSymbolType, nPeriod, nOperator, fWeight1, fWeight2, oDPMgr)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try
    End Function


    ' =============================================================================
    '  FUNCTION      :   CreateSpreadDP
    ' -----------------------------------------------------------------------------
    '  DESCRIPTION   :   Create a DP that is the spread (product) of two DP's.
    ' -----------------------------------------------------------------------------
    '  CHANGES       :
    ' -----------------------------------------------------------------------------
    'This function will only return DPs with a periodicity of 2 (WEEKLY) or 3 (MONTHLY). Will do daily in the future.
    Public Overloads Shared Function CreateSpreadDP( _
         ByVal oDP1 As EldeLin.IOTDP, _
         ByVal oDP2 As EldeLin.IOTDP, _
         ByVal sSymbol As String, _
         ByVal nSymbolType As EldeLin.enuSymbolType, _
         ByVal nPeriod As EldeLin.enuPeriodicity, _
         ByVal nOperator As Integer, _
         ByVal fWeight1 As Single, _
         ByVal fWeight2 As Single, _
         ByVal oDPMgr As EldeLin.IOTDPMgr _
         ) As EldeLin.IOTDP
        Dim oReturnDP As CDP, fOpen As Single, fClose As Single, _
             nDP1Date As Integer, nDP2Date As Integer, nDP1DateMax As Integer, _
             nDP2DateMax As Integer, nDP1DateMin As Integer, nDP2DateMin As Integer, _
             nReturnDPRec As Integer, fLow As Single, fHigh As Single, _
             fVolume As Single

        Dim sNATIVE_STACK As String

        sNATIVE_STACK = String.Empty
        Try
            oReturnDP = New CDP

            ' Defaults
            nDP1Date = 0
            nDP2Date = 0

            nReturnDPRec = 0

            'Calculate the Tick size to be used.  Tick size is the minimal allowable price change.
            Dim dTickSize As Double = 0

            ' Only weekly and monthly DPs are supported
            If nPeriod <> EldeLin.enuPeriodicity.enuPeriodWeekly AndAlso nPeriod <> EldeLin.enuPeriodicity.enuPeriodMonthly Then Return Nothing

            ' Both DPs must contain data
            If oDP1.NumRec < 1 OrElse oDP2.NumRec < 1 Then Return Nothing

            ' Both DPs must have the requested periodicity
            If oDP1.Periodicity <> nPeriod OrElse oDP2.Periodicity <> nPeriod Then Return Nothing

            ' Only futures take a tick size from DP1. For any other symbol type the spread is
            ' initialized with 0.
            If oDP1.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeFuture Then
                dTickSize = oDP1.TickSize
            End If

            'Determine the first valid date in the returning spread DP
            'that is the latest date one at which both will have valid data.
            Dim dStartingDate As Date
            ' These start and end bounds are not used by the merge below; the matching loops set
            ' the working range.
            dStartingDate = TIIf((oDP1.Date(0) > oDP2.Date(0)), oDP1.Date(0), oDP2.Date(0))
            'Determine the last valid date of the returning dp.  In this
            'case it will be the earliest date (last data point) of either DP
            Dim dEndingDate As Date
            dEndingDate = TIIf((oDP1.Date(oDP1.NumRec - 1) < oDP2.Date(oDP2.NumRec - 1)), oDP1.Date(oDP1.NumRec - 1), oDP2.Date(oDP2.NumRec - 1))

            ' Initialize
            oReturnDP.Initialize(sSymbol, oDP1.Country, oDP1.Exchange, nSymbolType, dTickSize, _
                 New OSUtility.CPeriod(nPeriod, oDP1.Compression), oDP1.TradePeriodPC, oDPMgr, _
               Nothing, Nothing, True)

            oReturnDP.IsPairTrader = False


            'Find the first date at which both DPs contain data.
            While nDP1Date < oDP1.NumRec AndAlso nDP2Date < oDP2.NumRec AndAlso oDP1.Date(nDP1Date) <> oDP2.Date(nDP2Date)
                If oDP1.Date(nDP1Date) < oDP2.Date(nDP2Date) Then
                    nDP1Date = nDP1Date + 1
                Else
                    nDP2Date = nDP2Date + 1
                End If
            End While

            'If an appropriate starting date has been found
            If nDP1Date < oDP1.NumRec AndAlso nDP2Date < oDP2.NumRec AndAlso oDP1.Date(nDP1Date) = oDP2.Date(nDP2Date) Then
                'Store the either of the dps' first record
                nDP1DateMin = nDP1Date
                nDP2DateMin = nDP2Date
            Else
                'No data found to match return no spread.
                Return Nothing
            End If

            nDP1Date = oDP1.NumRec - 1
            nDP2Date = oDP2.NumRec - 1

            'Find the ending date in the DPs that contains both
            'DPs contain data.
            While nDP1Date >= 0 AndAlso nDP1Date >= nDP1DateMin AndAlso _
                 nDP2Date >= 0 AndAlso nDP2Date >= nDP2DateMin AndAlso _
                 oDP1.Date(nDP1Date) <> oDP2.Date(nDP2Date)
                If oDP1.Date(nDP1Date) > oDP2.Date(nDP2Date) Then
                    nDP1Date = nDP1Date - 1
                Else
                    nDP2Date = nDP2Date - 1
                End If
            End While

            'If both dates have data, then find the first records in the New DP.
            If nDP1Date >= 0 Then
            End If

            ' Returns Nothing unless a shared end date was found at or after the shared start in
            ' both legs.
            If oDP1.Date(nDP1Date) = oDP2.Date(nDP2Date) AndAlso _
                 nDP1Date >= nDP1DateMin AndAlso nDP2Date >= nDP2DateMin Then
                'Store the either of the dps' last record
                nDP1DateMax = nDP1Date
                nDP2DateMax = nDP2Date
            Else
                'No contiguous data
                Return Nothing
            End If

            'Set the number of records in the New DP.
            oReturnDP.SetNumRec(Math.Min(nDP2DateMax - nDP2DateMin, nDP1DateMax - nDP1DateMin) + 1)

            ' Make sure there is data.
            If oReturnDP.NumRec <= 0 Then
                'No Contiguous data.
                Return Nothing
            End If

            'Set the spread operation of the New DP.
            oReturnDP.SpreadOperation = nOperator

            'Set these to the earliest contiguous points so then when
            'these earliest dates are equel the indicies will start on
            'these positions
            nDP1Date = nDP1DateMin
            nDP2Date = nDP2DateMin

            'Loop through all dates in all dps.  If there is a date
            'which only one of the DPs contains, set the value of the
            'missing date to that of the previous day.

            If nDP1Date >= 0 AndAlso nDP2Date < 0 Then

                'Go get the second DP's earliest date
            End If

            'Loop as long as both indicies are less than the number of records
            'in their respective DPs.

            While nDP1Date <= nDP1DateMax AndAlso nDP2Date <= nDP2DateMax
                'If the dates of each DP are the same, add this record
                'through the spread operation.
                If oDP1.Date(nDP1Date) = oDP2.Date(nDP2Date) Then

                Else
                    'If DP1 is after DP2, increment DP2
                    If oDP1.Date(nDP1Date) > oDP2.Date(nDP2Date) Then
                        While oDP1.Date(nDP1Date) > oDP2.Date(nDP2Date) AndAlso nDP2Date <= nDP2DateMax
                            nDP2Date = nDP2Date + 1
                        End While
                    ElseIf oDP1.Date(nDP1Date) < oDP2.Date(nDP2Date) Then
                        'ElseIf DP1 is before DP2, increment DP1.
                        While oDP1.Date(nDP1Date) < oDP2.Date(nDP2Date) AndAlso nDP1Date <= nDP1DateMax
                            nDP1Date = nDP1Date + 1
                        End While
                    End If
                End If
                'Now both DPs should contain data on the same date.
                Select Case nOperator
                    Case EldeLin.enuSpreadOperation.Addition
                        'Open and close of DP1 + Open and close of DP2
                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP1.ArrDate(nDP1Date))
                            fOpen = oDP1.Open(nDP1Date) * fWeight1 + oDP2.Open(nDP2Date) * fWeight2
                            fClose = oDP1.Close(nDP1Date) * fWeight1 + oDP2.Close(nDP2Date) * fWeight2
                        End If

                    Case EldeLin.enuSpreadOperation.SubtractionAB
                        'Open and close of DP1 - Open and close of DP2

                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP1.Date(nDP1Date))
                            fOpen = oDP1.Open(nDP1Date) * fWeight1 - oDP2.Open(nDP2Date) * fWeight2
                            fClose = oDP1.Close(nDP1Date) * fWeight1 - oDP2.Close(nDP2Date) * fWeight2
                        End If

                    Case EldeLin.enuSpreadOperation.SubtractionBA
                        'Open and close of DP2 - Open and close of DP1
                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP2.ArrDate(nDP2Date))
                            ' The leg order is reversed: with weights 1 and 1, DP1 = 100 and DP2 =
                            ' 120 gives +20 here and -20 under Subtract.
                            fOpen = oDP2.Open(nDP2Date) * fWeight2 - oDP1.Open(nDP1Date) * fWeight1
                            fClose = oDP2.Close(nDP2Date) * fWeight2 - oDP1.Close(nDP1Date) * fWeight1
                        End If

                    Case EldeLin.enuSpreadOperation.Multiplication
                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP1.ArrDate(nDP1Date))
                            'Open and close of DP1 * Open and close of DP2
                            fOpen = oDP1.Open(nDP1Date) * fWeight1 * oDP2.Open(nDP2Date) * fWeight2
                            fClose = oDP1.Close(nDP1Date) * fWeight1 * oDP2.Close(nDP2Date) * fWeight2
                        End If
                    Case EldeLin.enuSpreadOperation.DivisionAB
                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP1.ArrDate(nDP1Date))
                            'Open and close of DP1 / Open and close of DP2
                            fOpen = oDP1.Open(nDP1Date) * fWeight1 / oDP2.Open(nDP2Date) * fWeight2
                            fClose = oDP1.Close(nDP1Date) * fWeight1 / oDP2.Close(nDP2Date) * fWeight2
                        End If

                    Case EldeLin.enuSpreadOperation.DivisionBA
                        If nReturnDPRec < oReturnDP.NumRec Then
                            oReturnDP.SetDate(nReturnDPRec, oDP2.ArrDate(nDP2Date))
                            'Open and close of DP2 / Open and close of DP1
                            fOpen = oDP2.Open(nDP2Date) * fWeight2 / oDP1.Open(nDP1Date) * fWeight1
                            fClose = oDP2.Close(nDP2Date) * fWeight2 / oDP1.Close(nDP1Date) * fWeight1
                        End If
                End Select

                'Determine the high and low  of the record then set the record.
                'Calculate the high and low.
                fVolume = (oDP1.Volume(nDP1Date) + oDP2.Volume(nDP2Date)) / 2
                fHigh = Math.Max(fOpen, fClose)
                fLow = Math.Min(fOpen, fClose)
                oReturnDP.SetPrice(nReturnDPRec, fOpen, fHigh, fLow, fClose, fVolume, 0)

                'Increment everything
                nReturnDPRec = nReturnDPRec + 1
                nDP1Date = nDP1Date + 1
                nDP2Date = nDP2Date + 1
            End While

            'Save pair trader variables
            oReturnDP.RightEdgePairWeight1 = fWeight1
            oReturnDP.RightEdgePairWeight2 = fWeight2
            ' PairPrice1 and PairPrice2 read from these stored legs, not from the DPs passed in.
            oReturnDP.PairDP1 = oDP1.Copy
            oReturnDP.PairDP2 = oDP2.Copy

            'Initialize the 'old' ratio array (for backward compatibility)
            Dim afRatios(oReturnDP.NumRec - 1) As Single
            oReturnDP.SetArrPairRatio(afRatios)

            oReturnDP.ProcessDP(True, True, 0, False)

            'Function successfully performed.
            Return oReturnDP

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try
    End Function

    Public Function CreateCCDPVB60(ByVal sSymbol As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal oTP As EldeLin.INSTradePeriodPC, ByVal nPeriod As EldeLin.enuPeriodicity, ByRef atContracts() As EldeLin.TypeCCSymbol, _
     ByVal nMethod As Integer, ByVal oDPMgr As EldeLin.IOTDPMgr) As EldeLin.IOTDP
        Dim sNATIVE_STACK As String

        sNATIVE_STACK = String.Empty
        Try
            ' atContracts is received ByRef but passed ByVal, so the callee cannot replace the
            ' caller's array reference.
            Return CreateCCDP(sSymbol, nSymbolType, oTP, nPeriod, atContracts, nMethod, oDPMgr)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try
    End Function

    ' Creates a continuous contract for the given array
    Public Shared Function CreateCCDP(ByVal sSymbol As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal oTP As EldeLin.INSTradePeriodPC, ByVal nPeriod As EldeLin.enuPeriodicity, ByVal atContracts() As EldeLin.TypeCCSymbol, _
     ByVal nMethod As Integer, ByVal oDPMgr As EldeLin.IOTDPMgr) As EldeLin.IOTDP
        Dim oCCDP As CDP, nContract As Integer, nDPDate As Integer, dContinuousDate As Date, fOffset As Single
        Dim nCCDPIndex As Integer
        Dim sNATIVE_STACK As String

        sNATIVE_STACK = String.Empty
        Try
            ' Create a new DP
            oCCDP = New CDP

            ' Defaults
            nContract = 0

            ' Start with price point zero
            nCCDPIndex = 0

            ' Only allow weekly and monthly DPs
            If nPeriod <> EldeLin.enuPeriodicity.enuPeriodWeekly AndAlso nPeriod <> EldeLin.enuPeriodicity.enuPeriodMonthly Then Return Nothing

            ' Check all contracts are of the given compression
            Dim nSize As Integer, nIndex As Integer
            nSize = atContracts.Length - 1
            For nIndex = 0 To nSize
                ' Every contract must already have the requested periodicity; a single mismatch
                ' returns Nothing.
                If atContracts(nIndex).dp.Periodicity <> nPeriod Then
                    Return Nothing
                End If
            Next

            ' Initialize
            oCCDP.Initialize(sSymbol, atContracts(0).dp.Country, atContracts(0).dp.Exchange, nSymbolType, 0.0#, New OSUtility.CPeriod(nPeriod, 1), oTP, oDPMgr, Nothing, Nothing, True)
            oCCDP.SetNumRec(DEF_CC_DP_SIZE)

            Dim ltradesingle As EldeLin.TypeCCSymbol
            Dim lNumrec As Integer

            lNumrec = atContracts.Length - 1

            For nIndex = 0 To lNumrec
                ltradesingle = atContracts(nIndex)
                ' Look for data points in this symbol that are not later than the contract's date
                If ltradesingle.dp.NumRec > 0 Then
                    nDPDate = 0
                    ' Contracts are taken in array order. Each one supplies bars only up to its
                    ' own fnDate, and the loop assumes each contract's bars are in ascending date
                    ' order.
                    While nDPDate < ltradesingle.dp.NumRec AndAlso ltradesingle.dp.Date(nDPDate) <= ltradesingle.fnDate
                        ' If we have filled this buffer up, allocate more space
                        If nCCDPIndex >= oCCDP.NumRec Then oCCDP.SetNumRec(oCCDP.NumRec * 2)

                        ' Begin using the contract on its first active date, before its first presentation date
                        If dContinuousDate = Nothing AndAlso ltradesingle.dp.NumRec > 0 Then
                            dContinuousDate = ltradesingle.dp.Date(0)
                        End If

                        ' Add only dates greater than the last active date of the continuous contract
                        ' Add new data point
                        If nCCDPIndex = 0 OrElse ltradesingle.dp.Date(nDPDate) > dContinuousDate Then
                            oCCDP.SetDate(nCCDPIndex, ltradesingle.dp.Date(nDPDate))
                            oCCDP.SetPrice(nCCDPIndex, ltradesingle.dp.Open(nDPDate), ltradesingle.dp.High(nDPDate), ltradesingle.dp.Low(nDPDate), ltradesingle.dp.Close(nDPDate), ltradesingle.dp.Volume(nDPDate), ltradesingle.dp.OpenInt(nDPDate))
                            dContinuousDate = ltradesingle.dp.Date(nDPDate)

                            ' A roll is handled only on this contract's last bar on or before
                            ' fnDate, only when nMethod is not 0, and never for the last contract.
                            ' Only method 1 applies the offset; any other nonzero method computes
                            ' it and leaves prices unchanged.
                            If nDPDate < ltradesingle.dp.NumRec - 1 AndAlso ltradesingle.dp.Date(nDPDate + 1) > ltradesingle.fnDate AndAlso nMethod <> 0 AndAlso nIndex < lNumrec Then
                                ' This is the last tradeable day on this contract
                                ' Find the offset from this contract to the first day of the next contract
                                fOffset = 0
                                ' Scans the next contract for its last bar on or before this
                                ' contract's fnDate, meaning a bar whose following bar falls after
                                ' fnDate. If there is no such bar the offset stays 0 and nothing
                                ' is shifted.
                                For nContract = 0 To atContracts(nIndex + 1).dp.NumRec - 1

                                    If atContracts(nIndex + 1).dp.Date(nContract) <= ltradesingle.fnDate AndAlso nContract < atContracts(nIndex + 1).dp.NumRec - 1 AndAlso atContracts(nIndex + 1).dp.Date(nContract + 1) > ltradesingle.fnDate Then

                                        ' Found the first tradeable day in the next contract
                                        fOffset = atContracts(nIndex + 1).dp.Close(nContract) - ltradesingle.dp.Close(nDPDate)

                                        ' Found the next contract's first tradable day - jump to last day of contract
                                        nContract = atContracts(nIndex + 1).dp.NumRec + 1
                                    End If
                                Next

                                ' cc values are stitched methods
                                If nMethod = 1 Then
                                    ' Close is the value at which the new contract value starts
                                    ' We now have the difference between this contract's last tradeable day
                                    ' and the next contract's first tradeable day
                                    ' If close is 100 and the new close is 105
                                    ' then the OHLC for this contract should be increased by 5
                                    If fOffset <> 0 Then

                                        ' Offset all OHLC of this contract in DP by fOffset
                                        For nContract = 0 To nCCDPIndex
                                            oCCDP.SetPrice( _
                                             nContract, _
                                             oCCDP.Open(nContract) + fOffset, _
                                             oCCDP.High(nContract) + fOffset, _
                                             oCCDP.Low(nContract) + fOffset, _
                                             oCCDP.Close(nContract) + fOffset, _
                                             oCCDP.Volume(nContract), _
                                             oCCDP.OpenInt(nContract) _
                                             )
                                        Next
                                    End If
                                End If
                            End If

                            ' Increment DP size
                            nCCDPIndex = nCCDPIndex + 1
                        End If
                        nDPDate = nDPDate + 1
                    End While
                End If

            Next
            ' Resize to correct number of records
            oCCDP.SetNumRec(nCCDPIndex)

            oCCDP.ProcessDP(True, True, 0, False)

            Return oCCDP

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
        End Try

    End Function

    '
    ' VB.NET Properties
    '
#Region "Spread DP"

    Public Overrides Property IsPairTrader() As Boolean
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return mbPairTrader
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbPairTrader = Value
        End Set
    End Property

    Public Overrides Property SpreadOperation() As EldeLin.enuSpreadOperation
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return mnSpreadoperator
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuSpreadOperation)
            mnSpreadoperator = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 when the leg is Nothing, when no record has that date, or when the price type is
    ''' not listed. A real price of 0 therefore cannot be told apart from a missing one.
    ''' </summary>
    Private Function GetSpreadSymbolPriceDate(ByVal oDp As EldeLin.IOTDP, ByVal nPriceType As EldeLin.enuPrice, ByVal dDate As Date) As Single
        Dim nPosition As Integer
        If oDp Is Nothing Then Return 0

        nPosition = oDp.FindRecordByDate(dDate)
        If nPosition < 0 Then Return 0


        Select Case nPriceType
            Case EldeLin.enuPrice.enuClose
                Return oDp.Close(nPosition)

            Case EldeLin.enuPrice.enuHigh
                Return oDp.High(nPosition)

            Case EldeLin.enuPrice.enuLow
                Return oDp.Low(nPosition)

            Case EldeLin.enuPrice.enuOpen
                Return oDp.Open(nPosition)

            Case EldeLin.enuPrice.enuVolume
                Return oDp.Volume(nPosition)

            Case EldeLin.enuPrice.enuOpenInterest
                Return oDp.OpenInt(nPosition)

        End Select

    End Function

    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As EldeLin.enuPrice, ByVal dDate As Date) As Single
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return GetSpreadSymbolPriceDate(moDp1, nPriceType, dDate)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As EldeLin.enuPrice, ByVal dDate As Date) As Single

        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return GetSpreadSymbolPriceDate(moDP2, nPriceType, dDate)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
    End Property

    Public Overrides Property PairDP1() As EldeLin.IOTDP
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return moDp1
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.IOTDP)
            moDp1 = Value
        End Set
    End Property

    Public Overrides Property PairDP2() As EldeLin.IOTDP
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return moDP2
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get

        Set(ByVal Value As EldeLin.IOTDP)
            moDP2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 for a Nothing array or for nRec past the end of the array.
    ''' </summary>
    Private Function GetSpreadSymbolPrice(ByVal afValues As Single(), ByVal nRec As Integer) As Single

        Dim fMedian As Single
        fMedian = 0.0#

        If Not afValues Is Nothing Then
            If afValues.Length > nRec Then

                fMedian = (afValues(nRec))

            End If
        End If

        GetSpreadSymbolPrice = fMedian

    End Function

    Public Property RightEdgePairWeight1() As Single
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return mfPairWt1
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfPairWt1 = Value
        End Set
    End Property

    Public Property RightEdgePairWeight2() As Single
        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                Return mfPairWt2
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfPairWt2 = Value
        End Set
    End Property

    ''' <summary>
    ''' For a pair trader the weight is exactly 1 when the stored weight is 1. Otherwise it is the
    ''' negated ratio for that record, so a ratio of 0.75 gives -0.75, or 0 when no ratio exists for
    ''' nRec. For any other series the fixed weight is returned for every record.
    ''' </summary>
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single

        Get
            Dim sNATIVE_STACK As String

            sNATIVE_STACK = String.Empty
            Try
                If mbPairTrader = True Then
                    If mfPairWt1 = 1 Then
                        Return 1
                    ElseIf mafRatios Is Nothing OrElse mafRatios.Length <= nRec Then
                        Return 0
                    Else
                        Return -mafRatios(nRec)
                    End If

                Else
                    Return mfPairWt1
                End If
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNATIVE_STACK)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNATIVE_STACK, False)
            End Try
        End Get
    End Property

#End Region


End Class
