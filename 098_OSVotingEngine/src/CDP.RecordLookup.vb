' Implements the record-lookup side of the CDP data provider: converting dates to TBO values and
' back through a trade period, finding record indexes by date, close date or TBO, reading per-bar
' open, high, low, close and volume, and handing out calculation objects and other data providers
' obtained through the shared manager moDPMgr. The open/high/low/close/volume arrays, the record
' count, the dirty flag and the calculation collection are read under moDataLock's reader lock.
' GetDPCalculation takes the writer lock because it may add or replace entries in mcolCalculations
' and clears mbCOTUpdate. Every member wraps its work in a Catch filtered by
' FilterNativeException. When that filter accepts an exception, it is logged with the native stack
' text and a function or property returns its type's default value instead of throwing; when the
' filter rejects it, the exception propagates to the caller.
Imports EldeLin
Imports System.Threading

Partial Public Class CDP
    Inherits COTDPBase

    ''' <summary>
    ''' Chooses which trade period performs the conversion, then delegates to that trade period's
    ''' ConvertDateToTBO. The instance's own moTradePeriodPC is reused when it already matches the
    ''' requested periodicity and compression; otherwise the manager supplies one for the same
    ''' symbol, country and exchange.
    ''' </summary>
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Integer

        Dim oTradePeriod As EldeLin.INSTradePeriodPC
        Dim sStack As String = String.Empty

        Try
            ' Either of these two values in nPeriodicity is replaced by the current period's
            ' periodicity before any comparison. nCompression is left as passed, so the match
            ' below still needs the caller's compression to equal moTradePeriodPC.Compression.
            If (nPeriodicity = -100) Or (nPeriodicity = 255) Then
                nPeriodicity = Me.moPeriod.Periodicity
            End If

            With Me.moTradePeriodPC
                ' Both comparisons are joined with And, so both are always evaluated; a match
                ' avoids a manager lookup entirely.
                If (.Periodicity = nPeriodicity) And (.Compression = nCompression) Then
                    oTradePeriod = Me.moTradePeriodPC
                Else
                    ' A periodicity that is both calculated and time-based gets the trade period
                    ' for moPeriod's base periodicity and base compression, and nCompression is
                    ' ignored. For example, any compression requested for such a periodicity
                    ' yields the same base trade period.
                    If OSUtility.CPeriod.IsCalculated(nPeriodicity) AndAlso ( _
                        OSUtility.CPeriod.IsTimeBased(nPeriodicity)) Then
                        oTradePeriod = Me.moDPMgr.GetTradePeriod( _
                            .Symbol, .Country, .Exchange, Me.moPeriod.BasePeriodicity, Me.moPeriod.BaseCompression)
                    Else
                        ' Any other mismatch asks the manager for exactly the requested
                        ' periodicity and compression.
                        oTradePeriod = Me.moDPMgr.GetTradePeriod( _
                            .Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                    End If
                End If
            End With

            ' The conversion itself belongs to the selected trade period; this method contributes
            ' only the selection.
            Return oTradePeriod.ConvertDateToTBO(dDate)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Inverse of ConvertDateToTBO with the same trade-period selection. A TBO produced there
    ''' therefore converts back through the same trade period when both calls pass identical
    ''' periodicity and compression.
    ''' </summary>
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Date

        Dim oTradePeriod As EldeLin.INSTradePeriodPC
        Dim sStack As String = String.Empty

        Try
            ' Same substitution of the two special periodicity values as in ConvertDateToTBO. The
            ' two selection blocks must stay in step, or a date-to-TBO-to-date round trip would go
            ' through different trade periods.
            If (nPeriodicity = -100) Or (nPeriodicity = 255) Then
                nPeriodicity = Me.moPeriod.Periodicity
            End If

            With Me.moTradePeriodPC
                If (.Periodicity = nPeriodicity) And (.Compression = nCompression) Then
                    oTradePeriod = Me.moTradePeriodPC
                Else
                    If OSUtility.CPeriod.IsCalculated(nPeriodicity) AndAlso ( _
                        OSUtility.CPeriod.IsTimeBased(nPeriodicity)) Then
                        oTradePeriod = Me.moDPMgr.GetTradePeriod( _
                            .Symbol, .Country, .Exchange, Me.moPeriod.BasePeriodicity, Me.moPeriod.BaseCompression)
                    Else
                        oTradePeriod = Me.moDPMgr.GetTradePeriod( _
                            .Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                    End If
                End If
            End With

            Return oTradePeriod.ConvertTBOToDate(lTBO)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the trade period chosen by the same rules as the two conversion functions, except
    ''' that nPeriodicity is compared exactly as passed: the -100/255 substitution is not applied
    ''' here.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriod( _
        ByVal nPeriodicity As EldeLin.enuPeriodicity, _
        ByVal nCompression As Short) As EldeLin.INSTradePeriodPC
        Get
            Dim sStack As String = String.Empty

            Try
                With Me.moTradePeriodPC
                    If (.Periodicity = nPeriodicity) And (.Compression = nCompression) Then
                        TradePeriod = Me.moTradePeriodPC
                    Else
                        If (OSUtility.CPeriod.IsCalculated(nPeriodicity)) AndAlso ( _
                            OSUtility.CPeriod.IsTimeBased(nPeriodicity)) Then
                            ' Calculated time-based periodicities resolve to the base periodicity
                            ' and compression of moPeriod, just as in the conversions.
                            TradePeriod = Me.moDPMgr.GetTradePeriod( _
                                .Symbol, .Country, .Exchange, Me.moPeriod.BasePeriodicity, Me.moPeriod.BaseCompression)
                        Else
                            TradePeriod = Me.moDPMgr.GetTradePeriod( _
                                .Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                        End If
                    End If
                End With

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Plain read of msCountry; no data lock is taken.
    ''' </summary>
    Public Overrides ReadOnly Property Country() As String
        Get
            Dim sStack As String = String.Empty

            Try
                Country = Me.msCountry

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                ' Acquiring the lock outside the inner Try means a timeout in AcquireReaderLock
                ' throws before that Try is entered. As a result, ReleaseReaderLock runs only for
                ' a lock that is actually held.
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Dirty = Me.mbDirty
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Lazily computes the OHLC flag: CalculateOHLC runs only while mbOHLCCalculated is False.
    ''' Unlike Dirty and NumRec, no data lock is taken here.
    ''' </summary>
    Public Overrides ReadOnly Property OHLC() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                'we don't want to calculate the OHLC unless it is requested...
                If Not Me.mbOHLCCalculated Then CalculateOHLC()

                OHLC = Me.mbOHLC

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same unlocked field read as Country, over msExchange.
    ''' </summary>
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Dim sStack As String = String.Empty

            Try
                Exchange = Me.msExchange

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Finds the record index for dDate by searching madDate with FindDate. madDate is handed over
    ''' without this method taking moDataLock.
    ''' </summary>
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer

        Dim sStack As String = String.Empty

        Try
            FindRecordByDate = FindDate(Me.madDate, dDate)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Same search as FindRecordByDate, but over madCloseDate.
    ''' </summary>
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer

        Dim sStack As String = String.Empty

        Try
            ' Close-bar dates are refused only for a period that is time-based and not calculated;
            ' a calculated period, or one that is not time-based, goes straight to the search. The
            ' thrown ApplicationException passes through the same filtered Catch as any other
            ' error.
            If (Not Me.moPeriod.Calculated) Then
                If Me.moPeriod.TimeBased Then
                    Throw New ApplicationException("FindRecordByCloseDate: Close bar date not valid for time-based timeframes.")
                End If
            End If
            FindRecordByCloseDate = FindDate(Me.madCloseDate, dDate)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the TBO-to-record search entirely to FindTBO.
    ''' </summary>
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer

        Dim sStack As String = String.Empty

        Try
            FindRecordByTBO = FindTBO(lTBO)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Fetches a calculation already stored in mcolCalculations under sIdentifier and casts it to
    ''' CCalculationsBase, reading under the reader lock. Unlike GetDPCalculation, it never creates
    ''' or replaces an entry.
    ''' </summary>
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As EldeLin.CCalculationsBase

        Dim sStack As String = String.Empty

        Try
            Me.moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                GetCalculation = CType(Me.mcolCalculations.Item(sIdentifier), EldeLin.CCalculationsBase)
            Finally
                Me.moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    'Get a confirming symbol
    Public Overrides Function GetDP( _
    ByVal nType As EldeLin.enuDPConfirmation, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As EldeLin.CNSDPBase

        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nType_ As EldeLin.enuSymbolType
        Dim sStack As String = String.Empty

        Try
            'check if basic request...
            If (nType = enuDPConfirmation.enuDPConfirmationTimeFrame) Then
                ' A time-frame confirmation whose periodicity and compression equal this
                ' instance's period needs no lookup, so the instance itself is returned.
                If ((Me.moPeriod.Periodicity = nPeriodicity) AndAlso (Me.moPeriod.Compression = nCompression)) Then
                    GetDP = Me
                    Exit Function
                End If
            End If

            ' Other requests resolve the confirming symbol's identity into these locals. They
            ' start uninitialized, so a symbol left unset remains Nothing.
            GetConfirmingSymbolOT(nType, sSymbol, sCountry, sExchange, nType_)

            ' Len gives 0 for both Nothing and an empty string, so the absence of a confirming
            ' symbol yields Nothing without a manager call. Otherwise the provider is fetched
            ' through GetDPExEx with bKeepReference False.
            If (Len(sSymbol) > 0) Then
                GetDP = GetDPExEx(sSymbol, sCountry, sExchange, nType_, nPeriodicity, nCompression, False)
            Else
                GetDP = Nothing
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a calculation of the requested type, applies nTerm and the parameters, then returns
    ''' either a cached instance with the same UniqueID or the new object after adding it. The whole
    ''' body runs under the writer lock because it reads and changes mcolCalculations and
    ''' mbCOTUpdate. The Finally releases that lock even on the Exit Function taken for an unknown
    ''' type.
    ''' </summary>
    Public Overrides Function GetDPCalculation(ByVal nType As EldeLin.enuDPCalculationType, ByVal nTerm As EldeLin.enuTerm, ByRef afParam() As Single) As EldeLin.CCalculationsBase

        Dim oCalc As EldeLin.CCalculationsBase
        Dim sUID As String
        Dim nPGIdx As Integer
        Dim sStack As String = String.Empty

        Try
            Me.moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Maps each supported calculation type to its OSIndi class. An unknown type is
                ' logged and returns Nothing without touching the collection or mbCOTUpdate.
                Select Case nType
                    Case enuDPCalculationType.enuDPCalculationTypeVolatility
                        oCalc = New OSIndi.CCalc_DPVolatility
                    Case enuDPCalculationType.enuDPCalculationTypeTrendLines
                        oCalc = New OSIndi.CCalc_DPTrendLines
                    Case enuDPCalculationType.enuDPCalculationTypePivotPoints
                        oCalc = New OSIndi.CCalc_DPZigZags
                    Case enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg
                        oCalc = New OSIndi.CCalc_SimpleMovAvg
                    Case enuDPCalculationType.enuDPCalculationTypeMedian
                        oCalc = New OSIndi.CCalc_DPMedian
                    Case enuDPCalculationType.enuDPCalculationTypeCOTNetLongData
                        oCalc = New OSIndi.CCalc_DPCOTData
                    Case enuDPCalculationType.enuDPCalculationTypePointAndFigure
                        oCalc = New OSIndi.CCalc_PointAndFigure
                    Case enuDPCalculationType.enuDPCalculationSWLevels
                        oCalc = New OSIndi.CCalc_DPSWLevels
                    Case enuDPCalculationType.enuDPCalculationEquityCurve
                        oCalc = New OSIndi.CCalc_EquityCurve
                    Case enuDPCalculationType.enuDPCalculationOptionPLCurve
                        oCalc = New OSIndi.CCalc_OptionP_LCurves
                    Case enuDPCalculationType.enuDPCalculationWildersPivots
                        oCalc = New OSIndi.CCalc_WildersPivots
                    Case enuDPCalculationType.enuDPCalculationDynamicTarget
                        oCalc = New OSIndi.CCalc_DynamicTarget
                    Case Else
                        EldeLin.modOTError.Log("GetDPCalculation: Unknown calculation type: " & CStr(nType))
                        GetDPCalculation = Nothing
                        Exit Function
                End Select
                oCalc.Term = nTerm

                ' When afParam is given, its first NumParameters entries are copied in order, so
                ' the array must hold at least that many. GetValue throws for a shorter array, and
                ' the filtered Catch then handles it. A Nothing array leaves the parameters as the
                ' new object has them.
                If Not afParam Is Nothing Then
                    For nPGIdx = 0 To oCalc.NumParameters - 1
                        oCalc.ParameterValue(nPGIdx) = CSng(afParam.GetValue(nPGIdx))
                    Next nPGIdx
                End If
                ' UniqueID is read only after Term and the parameters are set, so the cache key
                ' comes from the fully configured object.
                sUID = oCalc.UniqueID
                ' A cached entry wins unless mbCOTUpdate is set; in that case the newly built
                ' oCalc is simply dropped and the stored instance is returned.
                If Me.mcolCalculations.ContainsKey(sUID) AndAlso Not Me.mbCOTUpdate Then
                    GetDPCalculation = CType(Me.mcolCalculations.Item(sUID), EldeLin.CCalculationsBase)

                Else
                    ' With mbCOTUpdate set, any stored entry under the same key is removed first,
                    ' so the new object takes its place.
                    If (Me.mbCOTUpdate) Then
                        If (Me.mcolCalculations.ContainsKey(sUID)) Then
                            Me.mcolCalculations.Remove(sUID)
                        End If
                    End If
                    AddCalculation(oCalc)
                    GetDPCalculation = oCalc
                End If
                ' The flag is consumed by the first call that reaches this point. After it is set,
                ' only that next request gets a rebuilt calculation, and later calls return the
                ' cached one again.
                Me.mbCOTUpdate = False
            Finally
                Me.moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Asks the manager whether the given symbol identity belongs to the list named VTFocusList.
    ''' </summary>
    Public Function IsSymbolInVTFocusList( _
        ByVal sSymbol As String, _
        ByVal sCountry As String, _
        ByVal sExchange As String, _
        ByVal nSymbolType As enuSymbolType) As Boolean

        Dim sStack As String = String.Empty

        Try
            IsSymbolInVTFocusList = Me.moDPMgr.InList("VTFocusList", sSymbol, sCountry, sExchange, nSymbolType)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Shorthand for GetDPExEx that always passes bKeepReference as False.
    ''' </summary>
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, _
    ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase

        Dim sStack As String = String.Empty

        Try
            'get the pointer
            GetDPEx = GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    'Get a new data array (could be a confirming symbol...)
    Public Overrides Function GetDPExEx( _
    ByVal sSymbol As String, _
    ByVal sCountry As String, _
    ByVal sExchange As String, _
    ByVal nSymbolType As enuSymbolType, _
    ByVal nPeriodicity As enuPeriodicity, _
    ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase

        Dim sStack As String = String.Empty

        Try
            Dim bNonPureSymbol As Boolean
            Dim oTestSymbol As EldeLin.tSymbol

            ' True only when the requested symbol, country and exchange equal this instance's
            ' under case-insensitive vbTextCompare and the symbol type is identical. For example,
            ' a request for "abc" from an instance holding "ABC", with the same country, exchange
            ' and type, sets it True. And evaluates all four comparisons.
            bNonPureSymbol = ((StrComp(sSymbol, Me.msSymbol, vbTextCompare) = 0) And _
                              (StrComp(sCountry, Me.msCountry, vbTextCompare) = 0) And _
                              (StrComp(sExchange, Me.msExchange, vbTextCompare) = 0) And _
                              (nSymbolType = Me.mnSymbolType))

            ' oTestSymbol always carries this instance's own identity, never the requested one,
            ' and is passed to the manager alongside the requested values.
            With oTestSymbol
                .sSymbol = Me.msSymbol
                .sCountry = Me.msCountry
                .sExchange = Me.msExchange
                .nSymbolType = mnSymbolType
            End With
            ' The manager's result is cast to CNSDPBase, so a result of any other type makes CType
            ' throw into the filtered Catch.
            GetDPExEx = CType(Me.moDPMgr.GetDPExEx( _
                sSymbol, sCountry, sExchange, nSymbolType, oTestSymbol, _
                nPeriodicity, nCompression, bNonPureSymbol, bKeepReference), CNSDPBase)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Forces mbAdjustDailyData to True before InitializeInternal runs, so the shared
    ''' initialization sees it set on every call through this method. All other arguments are passed
    ''' through unchanged.
    ''' </summary>
    Public Overrides Sub Initialize( _
    ByVal sSymbol As String, _
    ByVal sCountry As String, _
    ByVal sExchange As String, _
    ByVal nSymbolType As EldeLin.enuSymbolType, _
    ByVal dTickSize As Double, _
    ByVal oPeriod As EldeLin.IPeriod, _
    ByVal oTradePeriod As EldeLin.INSTradePeriodPC, _
    ByVal oDPMgr As EldeLin.IOTDPMgr, _
    ByVal oCOTCmdtyData As CCOTCommodityDataBase, _
    ByVal oSeasonalityData As EldeLin.CSeasonalityBase, _
    ByVal bSetTradePeriodDP As Boolean)

        Dim sStack As String = String.Empty

        Try
            Me.mbAdjustDailyData = True

            InitializeInternal(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, _
                               oPeriod, oTradePeriod, oDPMgr, oCOTCmdtyData, oSeasonalityData, bSetTradePeriodDP)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
            modOTError.LogError( _
                ex, Err.Number, _
                Err.Description, _
                ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads mlNumRec under the reader lock, so the value is never read while a writer holds
    ''' moDataLock.
    ''' </summary>
    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    NumRec = Me.mlNumRec
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Each bar accessor reads one element of its array under the reader lock, and nRec indexes the
    ''' array directly. An index outside the array throws inside the inner Try; the Finally still
    ''' releases the lock, and the filtered Catch may turn the error into a 0 result.
    ''' </summary>
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Open = Me.mafOpen(nRec)
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafHigh.
    ''' </summary>
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    High = Me.mafHigh(nRec)
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafLow.
    ''' </summary>
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Low = Me.mafLow(nRec)
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafClose.
    ''' </summary>
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Close = Me.mafClose(nRec)
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafVolume.
    ''' </summary>
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Dim sStack As String = String.Empty

            Try
                Me.moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Volume = Me.mafVolume(nRec)
                Finally
                    Me.moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStack)
                modOTError.LogError( _
                    ex, Err.Number, _
                    Err.Description, _
                    ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sStack, False)
            End Try
        End Get
    End Property

End Class
