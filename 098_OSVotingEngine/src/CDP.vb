' Keeps one instrument's price bars as parallel arrays (open, high, low, close, volume, open
' interest, date, close date and TBO), where bar i sits at index i in every array and mlNumRec
' counts the filled bars. AddBar fills the arrays under moDataLock's writer lock and grows them
' through ResizeArrays. The Arr accessors hand out copies under the reader lock. Calculations are
' held in mcolCalculations under their UniqueID and are computed from record 0 when added; the ATR
' members look up a volatility calculation through GetDPCalculation. Every member wraps its work
' in a Try whose filtered Catch reports through LogError.
Imports EldeLin
Imports System.Threading
Imports System.Runtime.InteropServices
Imports EldeLin.Constants
Imports EldeLin.modGlobals
Imports OSUtility
Imports OSUtility.modUtility
Imports OSDataStoreAPI.dsEngine
Imports OSDataStoreAPI.modDSUtil

<Microsoft.VisualBasic.ComClass("8F1D24F1-0DAF-4D61-9539-A97E6D373E86", "4D30962F-C5C4-4BD4-BA32-BA14E304C2E7")>
Partial Public Class CDP

    Inherits COTDPBase
    Implements IDisposable

    ''' <summary>
    ''' DATE_SECOND is 1/86400, one second as a fraction of a day in Date arithmetic; DATE_EPSILON
    ''' is exactly half of it.
    ''' </summary>
    Private Const DATE_SECOND As Double = 1.1574074074074073E-05
    Private Const DATE_EPSILON As Double = 5.787037037037037E-06
    Private Const RANGELIMIT As Single = 0.5
    ''' <summary>
    ''' Milliseconds passed to every AcquireReaderLock and AcquireWriterLock call; ReaderWriterLock
    ''' throws an ApplicationException when the wait runs out.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000
    Private Const SPREAD_OP_NONE As Integer = 0
    Private Const SPREAD_OP_ADDAB As Integer = 1
    Private Const SPREAD_OP_SUBAB As Integer = 2
    Private Const SPREAD_OP_SUBBA As Integer = 3
    Private Const SPREAD_OP_MULTAB As Integer = 4
    Private Const SPREAD_OP_DIVAB As Integer = 5
    Private Const SPREAD_OP_DIVBA As Integer = 6
    Private Const DEF_CC_DP_SIZE As Integer = 200

    'Identifiers
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As EldeLin.enuSymbolType
    Private mdTickSize As Double
    Private mdMarketDate As Date
    Private msName As String
    Private msGroup As String
    Private mfCalcParam As Single 'the calc param is a numeric value like the ATR calc which would be stored as the ATR value in these properties.
    Private mnCalcParamUnit As enuPriceUnit
    Private mnCalcATRPeriods As Integer
    Private mfUserParam1 As Single 'used for whatever the end user wants

    'Control variable
    Private mbUpdateOnTicks As Boolean
    'Objects
    Private moPeriod As EldeLin.IPeriod
    Private moTradePeriodPC As EldeLin.INSTradePeriodPC

    Private moDPMgr As EldeLin.IOTDPMgr

    Private moCOTCmdtyData As EldeLin.CCOTCommodityDataBase

    Private moSeasonalityData As EldeLin.CSeasonalityBase
    Private moProfitData As EldeLin.IProfitData 'OPTIMIZER
    Private moOptionData As EldeLin.IOptionable
    Private mbOHLC As Boolean = True
    Private mbOHLCCalculated As Boolean
    Private mbCOTUpdate As Boolean

    'Arrays
    Private mnInitialSize As Integer = 100
    Private mbFilterBadTicks As Boolean
    Private mnNumTicks As Integer
    ''' <summary>
    ''' Guards the bar arrays and mlNumRec so that a reader never sees a count that disagrees with
    ''' the array contents; mcolCalculations is also changed under it.
    ''' </summary>
    Private moDataLock As System.Threading.ReaderWriterLock = New System.Threading.ReaderWriterLock

    ' Attributes
    Private mlNumRec As Integer
    Private mnCapacity As Integer

    ''' <summary>
    ''' Parallel bar arrays indexed from 0; the newest bar is always at mlNumRec - 1, and the
    ''' allocated length can be larger than the bar count.
    ''' </summary>
    Private mafOpen() As Single
    Private mafHigh() As Single
    Private mafLow() As Single
    Private mafClose() As Single
    Private mafVolume() As Single
    Private madDate() As Date
    Private madCloseDate() As Date
    Private mafOpenInt() As Single
    Private malTBO() As Integer

    Private mbDirty As Boolean

    'Calculations
    Private mcolCalculations As SortedList = New SortedList
    Private mdLastCalcDate As DateTime
    Private mdOpenCalcDate As DateTime
    Private mbUseOHLCForNTB As Boolean
    Private mbAdjustDailyData As Boolean
    Private mdLastUpdated As Date
    Private mdLastOptionChainSorted As Date

    Private mfOptionStrikeIncrement As Single
    Private mfLastOptionSortPrice As Single

    Private moDp1 As EldeLin.IOTDP
    Private moDP2 As EldeLin.IOTDP
    'This is no longer an array implementation. Data storage requirement for a pair dp is same as any other dp.
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single
    Private mafRatios() As Single
    Private mnSpreadoperator As enuSpreadOperation

    Private mbPairTrader As Boolean
    Private mcolChildDPs As Dictionary(Of String, CDP)
    Private mbVariableTickSize As Boolean

#Region " Public Properties"

#Region " Member functions"


    ''' <summary>
    ''' The tick size depends on the symbol type and, for variable tick sizes, on the most recent
    ''' close.
    ''' </summary>
    Public Overrides ReadOnly Property TickSize() As Double
        Get
            Dim sCaller As String = String.Empty

            Try
                ' Futures return the stored mdTickSize as is; every other type either gets a tier
                ' derived from the last close or defers to moTradePeriodPC.
                If mnSymbolType = enuSymbolType.enuSymbolTypeFuture OrElse mnSymbolType = enuSymbolType.enuSymbolTypeFuture OrElse mnSymbolType = enuSymbolType.enuSymbolTypeFuture Then
                    Return mdTickSize
                ElseIf mbVariableTickSize Then

                    ' The reader lock keeps mlNumRec and the last close consistent while the tier
                    ' is chosen.
                    moDataLock.AcquireReaderLock(TIMEOUT)

                    Try
                        If mlNumRec > 0 Then

                            ' Tiers go by the newest close: a close of 0.05 gives 0.001, a close
                            ' of 1.5 gives 0.005, and a close of 2 or above gives 0.01.
                            If mafClose(mlNumRec - 1) < 0.1 Then

                                Return 0.001
                            ElseIf mafClose(mlNumRec - 1) < 2 Then
                                Return 0.005
                            Else
                                Return 0.01
                            End If
                        Else
                            ' With no bars loaded there is no close to test, so the widest tier,
                            ' 0.01, is used.
                            Return 0.01
                        End If
                    Finally
                        moDataLock.ReleaseReaderLock()
                    End Try
                Else
                    Return moTradePeriodPC.TickSize
                End If

            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                ' If the filter catches an exception, the Get ends without a Return and the
                ' property yields the Double default of 0.
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try


        End Get

    End Property

    ''' <summary>
    ''' Replaces the held COT data reference without taking the data lock and raises mbCOTUpdate to
    ''' record that new data arrived.
    ''' </summary>
    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)

        Dim sCaller As String = String.Empty

        Try


            moCOTCmdtyData = oCOTData
            mbCOTUpdate = True
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Sub


    ''' <summary>
    ''' Appends a new bar, or with bLastBar overwrites the prices of the newest bar in place; the
    ''' date, TBO and close date of an existing bar are never changed by an update.
    ''' </summary>
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)

        Dim sCaller As String = String.Empty

        Try
            ' Every exit below, including the early Exit Sub calls, passes through the Finally, so
            ' the writer lock is always released.
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                ' With no bars this ReDim uses an upper bound of -1 and produces a zero-length
                ' array, so the index checks below work on an allocated array.
                If malTBO Is Nothing Then
                    ReDim malTBO(mlNumRec - 1)
                End If

                ' An update only applies when a bar exists and its TBO matches the caller's, so a
                ' late update for an older bar is dropped silently.
                If bLastBar Then
                    'ignore last bar if we have no bars
                    'ignore if last tbo is different than the one we want to replace.
                    If mlNumRec = 0 Then : Exit Sub : End If

                    If malTBO(mlNumRec - 1) <> lTBO Then : Exit Sub : End If
                Else
                    'Increase array size by 32
                    If mlNumRec > 0 Then
                        ' Growth happens only when the next index is past the end; for example,
                        ' with 100 slots (UBound 99) and mlNumRec = 100, the arrays are resized to
                        ' 132.
                        If mlNumRec > UBound(madDate) Then _
                            ResizeArrays(True, mlNumRec + 32)
                    Else
                        ' For the first bar the arrays are allocated at mnInitialSize, and False
                        ' is passed as the first argument because there is nothing to keep yet.
                        ResizeArrays(False, mnInitialSize)
                    End If

                    ' The count is raised before writing, so the new bar lands at mlNumRec - 1,
                    ' the same slot the shared writes below use for updates.
                    mlNumRec += 1

                    malTBO(mlNumRec - 1) = lTBO
                    madDate(mlNumRec - 1) = dDate

                    'If Period is initialized and it is calculated or not time based, CloseDate = date.
                    If Not moPeriod Is Nothing Then
                        ' The close date is filled in only for calculated or non time-based
                        ' periods; for time-based raw periods, and when moPeriod is Nothing, the
                        ' slot is left as it was.
                        If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then _
                            madCloseDate(mlNumRec - 1) = dDate
                    End If

                End If

                ' Both paths end here: an append fills the new slot, and an update rewrites the
                ' newest slot.
                mafOpen(mlNumRec - 1) = fOpen
                mafHigh(mlNumRec - 1) = fHigh
                mafLow(mlNumRec - 1) = fLow
                mafClose(mlNumRec - 1) = fClose
                mafVolume(mlNumRec - 1) = fVolume
                mafOpenInt(mlNumRec - 1) = fOpenInt
                mdLastUpdated = Date.Now
                ' Every added or updated bar resets the option chain sort timestamp to
                ' Date.MinValue.
                mdLastOptionChainSorted = Date.MinValue
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Sub


    ''' <summary>
    ''' Registers a calculation under its UniqueID and computes it at once.
    ''' </summary>
    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireWriterLock(TIMEOUT)

            Try
                ' SortedList.Add throws on a duplicate UniqueID, so a second registration under
                ' the same ID never reaches Calculate.
                mcolCalculations.Add(oCalculation.UniqueID, oCalculation)
                ' Calculate starts at record 0 while the writer lock is still held. A thread that
                ' holds the writer lock may also take the reader lock, so reads of this object
                ' from the same thread during Calculate can go ahead, but other threads wait.
                oCalculation.Calculate(Me, 0)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Sub

#End Region

#Region " Member attributes"
    ''' <summary>
    ''' Returns a copy made under the reader lock, so later AddBar calls do not change what the
    ''' caller holds. The copy has the backing array's full length, so callers should bound loops by
    ''' the bar count, not by the length.
    ''' </summary>
    Public Overrides Function ArrClose() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafClose Is Nothing Then Return Nothing
                Return mafClose.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Uses the same copy-out pattern for the pair ratio series, and returns Nothing while
    ''' mafRatios has not been allocated.
    ''' </summary>
    Public Overrides Function ArrPairRatio() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafRatios Is Nothing Then Return Nothing
                Return mafRatios.Clone
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Copies the bar open dates, in the same order as the price arrays.
    ''' </summary>
    Public Overrides Function ArrDate() As Date()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If madDate Is Nothing Then Return Nothing
                Return madDate.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Same copy-out as ArrClose, for the high prices.
    ''' </summary>
    Public Overrides Function ArrHigh() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafHigh Is Nothing Then Return Nothing
                Return mafHigh.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Same copy-out as ArrClose, for the low prices.
    ''' </summary>
    Public Overrides Function ArrLow() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafLow Is Nothing Then Return Nothing
                Return mafLow.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Same copy-out as ArrClose, for the open prices.
    ''' </summary>
    Public Overrides Function ArrOpen() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafOpen Is Nothing Then Return Nothing
                Return mafOpen.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function

    ''' <summary>
    ''' Open interest, copied out the same way; it is exposed as a property rather than a function.
    ''' </summary>
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Dim sCaller As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)

                Try
                    If mafOpenInt Is Nothing Then Return Nothing
                    Return mafOpenInt.Clone()
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' TBO values, copied the same way; AddBar compares them to decide whether a last-bar update
    ''' applies.
    ''' </summary>
    Public Overrides ReadOnly Property ArrTBO() As Integer()


        Get

            Dim sCaller As String = String.Empty

            Try


                moDataLock.AcquireReaderLock(TIMEOUT)

                Try
                    If malTBO Is Nothing Then Return Nothing
                    Return malTBO.Clone()
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get

    End Property

    ''' <summary>
    ''' Same copy-out as ArrClose, for the volume values.
    ''' </summary>
    Public Overrides Function ArrVolume() As Single()
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                If mafVolume Is Nothing Then Return Nothing
                Return mafVolume.Clone()
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function


    ''' <summary>
    ''' Gives the ATR at one record using a fixed 14-period parameter, by looking up the medium-term
    ''' volatility calculation and reading series 0 at nRec. It takes no data lock of its own.
    ''' </summary>
    Public Overrides ReadOnly Property ATR(ByVal nRec As Integer) As Single

        Get
            Dim sCaller As String = String.Empty

            Try
                Return GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermMedium, New Single() {14}).SingleData(0, nRec)
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get

    End Property

    ''' <summary>
    ''' Gives the whole series 0 of that 14-period volatility calculation instead of a single
    ''' record.
    ''' </summary>
    Public ReadOnly Property ArrATR() As Single()

        Get
            Dim sCaller As String = String.Empty

            Try
                Return GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermMedium, New Single() {14}).ArraySingleData(0)
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get

    End Property


    ''' <summary>
    ''' Works like ATR but uses the caller's period count, widened to Single as the only calculation
    ''' parameter, so each distinct lPeriods names its own calculation.
    ''' </summary>
    Public Overrides ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single

        Get
            Dim sCaller As String = String.Empty

            Try
                Return GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermMedium, New Single() {lPeriods}).SingleData(0, nRec)
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Passes the live date array together with mlNumRec to the manager while the reader lock is
    ''' held, so the dates and the count cannot change during the call.
    ''' </summary>
    Public Overrides Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()

        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                Return moDPMgr.GetFundamentalsSingle(msSymbol, _
                                                     msCountry, _
                                                     msExchange, _
                                                     mnSymbolType, _
                                                     nFundamental, _
                                                     madDate, _
                                                     mlNumRec, _
                                                     nQuartersBack)

            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function


    ''' <summary>
    ''' Takes the same locked hand-off of dates and bar count as ArrFundamentalsSingle, but without
    ''' a quarters-back argument.
    ''' </summary>
    Public Overrides Function ArrFundamentalsDate(ByVal nFundamental As enuFundamentalHistoricalField) As Date()
        Dim sCaller As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                Return moDPMgr.GetFundamentalsDate(msSymbol, _
                                                   msCountry, _
                                                   msExchange, _
                                                   mnSymbolType, _
                                                   nFundamental, _
                                                   madDate, _
                                                   mlNumRec)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function


    ''' <summary>
    ''' Looks up the identifier in the same key space that AddCalculation fills from UniqueID.
    ''' </summary>
    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Dim sCaller As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)

            Try
                Return mcolCalculations.ContainsKey(sIdentifier)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
            LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

        End Try

    End Function


#End Region

#End Region

    ''' <summary>
    ''' Reads the value straight from moPeriod without the data lock; if moPeriod is Nothing, the
    ''' resulting exception goes to the filtered Catch.
    ''' </summary>
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Dim sCaller As String = String.Empty

            Try


                Return moPeriod.Compression
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Stamped by AddBar with Date.Now on every append or update; it is read without the lock.
    ''' </summary>
    Public Overrides ReadOnly Property LastUpdated() As Date

        Get
            Dim sCaller As String = String.Empty

            Try

                Return mdLastUpdated
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get

    End Property

    ''' <summary>
    ''' AddBar reads this only when it allocates for the first bar, so a change made after bars
    ''' exist has no effect on the arrays.
    ''' </summary>
    Public Overrides Property InitialSize() As Integer
        Get
            Dim sCaller As String = String.Empty

            Try

                Return mnInitialSize
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get
        Set(ByVal Value As Integer)
            mnInitialSize = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the last value given to the setter; the growth done in AddBar does not
    ''' update mnCapacity.
    ''' </summary>
    Public Property Capacity() As Integer
        Get
            Dim sCaller As String = String.Empty

            Try

                'attribute size of record array
                Return mnCapacity
            Catch sngException As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCaller)
                LogError(sngException, Err.Number, Err.Description, sngException.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCaller, False)

            End Try

        End Get
        Set(ByVal Value As Integer)
            'Set the capacity
            ResizeArrays(mlNumRec > 0, Value)
            ' ResizeArrays is called first with mlNumRec > 0 as its first argument, the same flag
            ' AddBar passes (True when bars exist), and the requested size is recorded afterwards;
            ' the data lock is not taken here.
            mnCapacity = Value

        End Set

    End Property
End Class
