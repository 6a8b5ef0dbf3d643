' Loads exchange trading sessions and holidays from the exchange database into CTradePeriod
' objects keyed by country and exchange. It also hands out cached periodicity/compression views of
' those objects for date and bar arithmetic. InitializeADO must run first: it opens the
' connection, builds the time-zone manager, repairs inconsistent rows, loads periods and currency
' symbols, and only then marks the manager initialized. GetReferenceEx and the private
' GetTradePeriodPC share one cache keyed by KeyPC; FreeReference removes a view from that cache
' once its reference count falls below one. Separate DAO methods upgrade an older user database
' step by step, and forms for editing and selecting exchanges are opened from here.
Imports System.Runtime.InteropServices
Imports OSUtility
Imports EldeLin


<ComClass("B6A02E04-E6F6-47F2-8B9D-9514DC55335B", "87303512-92B2-4915-9641-27B5CDE235BA")> _
Partial Public Class CTradePeriodMgr
    Implements ITradePeriodMgr

    ''' <summary>
    ''' Loaded trade periods keyed by Key, for example "US;NYSE", compared case-insensitively. An
    ''' unfiltered LoadTradingPeriods rebuilds it and Terminate sets it to Nothing. While it is
    ''' Nothing the list properties read the database file directly.
    ''' </summary>
    Private mcolTradePeriods As SortedList

    ''' <summary>
    ''' Cache of periodicity/compression views keyed by KeyPC, compared with a case-insensitive
    ''' current-culture comparer. It is created in InitializeInternal, so it is Nothing before
    ''' initialization and after Terminate.
    ''' </summary>
    Private mcolTradePeriodsPC As SortedList(Of String, CTradePeriodPCBase)

    ''' <summary>
    ''' Currency symbol/name pairs filled by LoadCurrencySymbols from the CurrencySymbols table;
    ''' rebuilt as a new collection on each load.
    ''' </summary>
    Private mcolCurrencySymbols As CNSCollection

    ''' <summary>
    ''' Set True only after every step of InitializeInternal succeeds and cleared by Terminate.
    ''' UseExchangeTimeZone checks it so that no reload is attempted before the connection and
    ''' caches exist.
    ''' </summary>
    Private mbInitialized As Boolean

    ''' <summary>
    ''' Fallback pair used when a requested country/exchange is blank or not loaded.
    ''' LoadTradingPeriods overwrites both values when this pair is not among the loaded periods.
    ''' </summary>
    Private msDefCountry As String = String.Empty
    Private msDefExchange As String = String.Empty
    Private msSymbolsDBCountry As String = String.Empty
    ''' <summary>
    ''' Path of the exchange database passed to InitializeInternal. FixErrors compares this file's
    ''' last write time with the value saved in the settings file.
    ''' </summary>
    Private msExchageFile As String = String.Empty
    Private mbExchangeTimeZone As Boolean

#Region "Public Properties and Methods"
    Public Property FixedMarketDate() As Boolean Implements ITradePeriodMgr.FixedMarketDate
        Get
            Dim sNativeInfo As String = String.Empty
            ' The handler catches only exceptions that FilterNativeException accepts. After
            ' logging, the getter falls off its end and so returns False; Reset also sets this
            ' value to False.
            Try
                Return gbFixedMarketDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            gbFixedMarketDate = Value
        End Set
    End Property

    Public Property MarketDate() As Date Implements ITradePeriodMgr.MarketDate
        Get
            Dim sNativeInfo As String = String.Empty
            ' On a filtered exception the getter logs and returns the default Date value instead
            ' of the stored market date.
            Try
                Return gdMarketDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            gdMarketDate = Value
        End Set
    End Property

    Public ReadOnly Property TimeZoneMgr() As INSTimeZoneMgr Implements ITradePeriodMgr.TimeZoneMgr
        Get
            Dim sNativeInfo As String = String.Empty
            ' Returns the time-zone manager assigned in InitializeInternal, so it is Nothing until
            ' initialization has reached that step.
            Try
                Return goTZManager
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the preferred country for the symbols database when different symbols
    ''' on different exchanges have the same symbol.
    ''' </summary>
    Public Property SymbolsDBCountry() As String Implements ITradePeriodMgr.SymbolsDBCountry
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msSymbolsDBCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSymbolsDBCountry = Value
        End Set

    End Property

    Public Property DefaultCountry() As String Implements ITradePeriodMgr.DefaultCountry
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msDefCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msDefCountry = Value
        End Set
    End Property

    Public Property DefaultExchange() As String Implements ITradePeriodMgr.DefaultExchange
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msDefExchange
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msDefExchange = Value
        End Set
    End Property

    Public Function GetExchangeCountry(ByVal sExchange As String) As String Implements ITradePeriodMgr.GetExchangeCountry
        ' Scans the loaded periods in key order ("Country;Exchange", case-insensitive), so when
        ' two countries list the same exchange name, the alphabetically first country wins. For
        ' example, "CA;XYZ" is returned before "US;XYZ". Exchange names are compared ignoring
        ' case, and the empty string is returned when nothing matches.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPeriod As CTradePeriod
            For Each oPeriod In mcolTradePeriods.Values
                If String.Compare(oPeriod.Exchange, sExchange, True) = 0 Then
                    Return oPeriod.Country
                End If
            Next
            Return String.Empty
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public ReadOnly Property ExchageFile() As String Implements ITradePeriodMgr.ExchageFile
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msExchageFile
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property SystemTimeZone() As enuNSTimeZone Implements ITradePeriodMgr.SystemTimeZone
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Delegates to the time-zone manager, so the result depends on the manager built
                ' during initialization.
                Return goTZManager.SystemTimeZone
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property UseExchangeTimeZone() As Boolean Implements ITradePeriodMgr.UseExchangeTimeZone
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbExchangeTimeZone
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Acts only on a real change. Once initialized, it reloads every trade period through
            ' Refresh so that the existing views are re-pointed. Before initialization the value
            ' is only stored.
            If mbExchangeTimeZone <> Value Then
                mbExchangeTimeZone = Value
                If mbInitialized Then Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the default trade period.
    ''' </summary>
    Public ReadOnly Property DefaultTP(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements ITradePeriodMgr.DefaultTP
        Get
            Dim nBasePer As enuPeriodicity
            Dim nBaseComp As Short
            Dim oPeriod As CPeriod
            Dim sNativeInfo As String = String.Empty

            ' Calculated periodicities take their base periodicity/compression from the profile's
            ' period definition. When the profile has none, they fall back to one-minute bars
            ' (Minutes/1). All other periodicities serve as their own base. Both paths use the
            ' default country and exchange.
            Try
                If CPeriod.IsCalculated(nPeriodicity) Then
                    oPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)
                    If oPeriod Is Nothing Then
                        nBasePer = enuPeriodicity.enuPeriodMinutes
                        nBaseComp = 1
                    Else
                        nBasePer = oPeriod.BasePeriodicity
                        nBaseComp = oPeriod.BaseCompression
                    End If

                    Return Me.GetTradePeriodPC(msDefCountry, msDefExchange, nPeriodicity, nCompression, nBasePer, nBaseComp)
                Else
                    Return Me.GetTradePeriodPC(msDefCountry, msDefExchange, nPeriodicity, nCompression, nPeriodicity, nCompression)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property CurrencySymbols() As INSCollection Implements ITradePeriodMgr.CurrencySymbols
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mcolCurrencySymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Sub InitializeADO(ByVal sExcInfoDb As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Terminate runs first so that a repeated initialization closes the previous
            ' connection and settings file and drops both caches before reloading.
            Me.Terminate()

            Me.InitializeInternal(sExcInfoDb)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub InitializeADO(ByVal sSettingsFile As String, ByVal sExcInfoDb As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Stores the settings path before initializing, because InitializeInternal opens the
            ' settings file only when this path is non-empty.
            gsSettingsFile = sSettingsFile
            Me.InitializeADO(sExcInfoDb)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub Terminate()
        Dim sNativeInfo As String = String.Empty
        Try
            ' Releases the connection and settings file, then drops this manager's references to
            ' both caches. Views handed out earlier are not destroyed here.
            If gdbExchanges IsNot Nothing Then
                gdbExchanges.Close()
                gdbExchanges = Nothing
            End If

            If goIni IsNot Nothing Then
                goIni.Dispose()
                goIni = Nothing
            End If

            mcolTradePeriods = Nothing

            mcolTradePeriodsPC = Nothing

            mbInitialized = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Public Function CheckDatabaseVersion(ByVal sUserDb As String, ByVal sInstallDb As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim sVersionNumber As String
            Dim dbUser As dao.Database
            Dim oDBEngine As dao.DBEngine
            Dim bChanged As Boolean

            ' Opens the user database through DAO and applies the version upgrades in a chain. The
            ' function returns True when a conversion ran or when the install copy carries newer
            ' content. If an exception is caught, nothing is assigned and the result is False.
            oDBEngine = New dao.DBEngine

            Try
                goProcess.ProcessMajor = "Converting ExchangeInfo database..."
                bChanged = False
                dbUser = oDBEngine.OpenDatabase(sUserDb, True)
                sVersionNumber = modDBUtils.GetVersionNumber(dbUser)
                ' Each step assigns the new version to sVersionNumber and writes it back, so the
                ' following If sees it. A 2007PR4D database therefore passes through all three
                ' conversions in one call, while a 2008PR3C database runs only the last one.
                If UCase$(sVersionNumber) = DBExInfoVersion2007PR4D Then
                    ConvertExchangeInfoDB2007PR4DTo2008PR2D(dbUser)
                    bChanged = True
                    sVersionNumber = DBExInfoVersion2008PR2D
                    SetVersionNumber(dbUser, sVersionNumber)
                End If

                If UCase$(sVersionNumber) = DBExInfoVersion2008PR2D Then
                    ConvertExchangeInfoDB2008PR2DTo2008PR3C(dbUser)
                    bChanged = True
                    sVersionNumber = DBExInfoVersion2008PR3C
                    SetVersionNumber(dbUser, sVersionNumber)
                End If

                If UCase$(sVersionNumber) = DBExInfoVersion2008PR3C Then
                    ConvertExchangeInfoDB2008PR3CTo2008PR3E(dbUser)
                    bChanged = True
                    sVersionNumber = "OT2008 PR3E"
                    SetVersionNumber(dbUser, sVersionNumber)
                End If

                'Check other changes between these versions
                If Not bChanged Then
                    Dim dbInstall As dao.Database
                    dbInstall = oDBEngine.OpenDatabase(sInstallDb)
                    Try
                        ' No schema conversion ran, so only content numbers are compared. For
                        ' example, install 12 against user 10 returns True, while equal numbers
                        ' return False. The install database is closed in Finally even if reading
                        ' its number throws.
                        bChanged = GetContentNumber(dbInstall) > GetContentNumber(dbUser)
                    Finally
                        dbInstall.Close()
                    End Try
                End If

                dbUser.Close()
                dbUser = Nothing

                goProcess.ProcessMajor = ""
                CheckDatabaseVersion = bChanged

            Catch ex As Exception
                ' Application.Exit only asks the message loop to end and returns normally.
                ' Execution therefore continues to log the error and close the user database, and
                ' the function returns False.
                If Err.Number = 3045 Then
                    'this error means the file is locked
                    MsgBox("The ExchangeInfo database cannot be opened. You might be running another copy" & vbCrLf & _
                               " of CysaTro. Please shutdown the other application and try again.", MsgBoxStyle.Exclamation, "The ExchangeInfo database is locked")
                    Log("ExchangeInfo database is in use. Exiting ...")
                    System.Windows.Forms.Application.Exit()
                End If
                LogError(ex, Err.Number, Err.Description, False)
                If dbUser IsNot Nothing Then
                    dbUser.Close()
                End If
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    '* Procedure: Reset
    '* This procedure will reset the exchange info to do the replays.
    '********************************************************************************
    Public Sub Reset()
        Dim oItem As CTradePeriodPCBase
        Dim sNativeInfo As String = String.Empty

        Try
            ' Resets every cached view, including those built by the date helpers without
            ' reference counting, and then clears the fixed-market-date flag so it is False after
            ' each reset.
            For Each oItem In mcolTradePeriodsPC.Values
                oItem.Reset()
            Next

            gbFixedMarketDate = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Friend Function TradePeriodExists(ByVal sCountry As String, ByVal sExchange As String) As Boolean
        ' Uses the same "Country;Exchange" key as the loader, so the lookup ignores case.
        Return Me.mcolTradePeriods.Contains(Me.Key(sCountry, sExchange))
    End Function

    Friend Sub LoadTradingPeriod(ByVal sCountry As String, ByVal sExchange As String)
        Dim sKey As String

        sKey = Me.Key(sCountry, sExchange)

        ' The cached period is removed first so that the filtered reload inserts a fresh object.
        ' Views already built on the old object keep pointing to it.
        If Me.mcolTradePeriods.Contains(sKey) Then
            Me.mcolTradePeriods.Remove(sKey)
        End If

        Me.LoadTradingPeriods(sCountry, sExchange)
    End Sub

    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC Implements ITradePeriodMgr.GetReference
        Dim sNativeInfo As String = String.Empty
        Try
            ' Equivalent to GetReferenceEx with no base PC, zero offset, an invalid offset
            ' periodicity and holidays honoured. Each result must later go to FreeReference
            ' together with the same notify object.
            Return Me.GetReferenceEx(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 0, nTimeZone, 0, enuPeriodicity.enuPeriodInvalid, False, oNotify)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' NoInlining keeps this method as its own frame in the stack traces that its handler logs.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)> _
    Public Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal nOffset As Integer, ByVal nOffsetPeriodicity As enuPeriodicity, ByVal bIgnoreHolidays As Boolean, ByVal oNotify As ITradePeriodNotify) As INSTradePeriodPC Implements ITradePeriodMgr.GetReferenceEx
        Dim sKey As String
        Dim sKeyPC As String
        Dim oTradePeriodPC As CTradePeriodPCBase
        Dim oTP As CTradePeriod
        Dim nPos As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Blank input is only logged. The key lookups below then miss, and the request falls
            ' through to the default country/exchange.
            If Len(sCountry) = 0 Or Len(sExchange) = 0 Then
                Log("CTradePeriodMgr.GetReference: Invalid exchange/country requested. Default country/exchange will be used.")
            End If

            ' Rejects a compression of zero or less, and any periodicity that is neither
            ' time-based nor non-time-based. For example, periodicity 5 with compression 0 raises
            ' vbObjectError+1000 with the text "Invalid PC: 5/0".
            If nCompression <= 0 OrElse (Not CPeriod.IsTimeBased(nPeriodicity) AndAlso Not CPeriod.IsNonTimeBased(nPeriodicity)) Then
                Err.Raise(vbObjectError + 1000, "CTradePeriodMgr.GetReference", "Invalid PC: " & CInt(nPeriodicity) & "/" & CInt(nCompression))
            End If

            'Get the trade period first
            sKeyPC = Me.KeyPC(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, nTimeZone, nOffset, nOffsetPeriodicity, bIgnoreHolidays)

            'If the trade period pc already exists, the get the reference
            If mcolTradePeriodsPC.ContainsKey(sKeyPC) Then

                ' An existing view is reused as it is. Its time zone, offset and holiday settings
                ' already match because they are part of the key.
                oTradePeriodPC = mcolTradePeriodsPC(sKeyPC)

            Else

                sKey = Me.Key(sCountry, sExchange)
                If Me.mcolTradePeriods.Contains(sKey) Then
                    oTP = Me.mcolTradePeriods(sKey)
                Else
                    ' Sub-exchange fallback: for "NYSE-ARCA", InStr returns 5, so the key becomes
                    ' "Country;NYSE". A leading hyphen (position 1) or no hyphen (0) skips this
                    ' step.
                    nPos = InStr(1, sExchange, "-")
                    If nPos > 1 Then
                        sKey = Me.Key(sCountry, Left(sExchange, nPos - 1))
                        If Me.mcolTradePeriods.Contains(sKey) Then
                            oTP = Me.mcolTradePeriods(sKey)
                        End If
                    End If
                End If

                If oTP Is Nothing Then
                    Log("CTradePeriodMgr.GetReference: Trade period not found: " & sCountry & ", " & sExchange)
                    ' Last resort is the default pair, after logging the miss. The default is kept
                    ' loadable by the checks at the end of LoadTradingPeriods.
                    sKey = Me.Key(msDefCountry, msDefExchange)
                    oTP = CType(Me.mcolTradePeriods(sKey), CTradePeriod)
                End If

                ' The loaded period is converted only when its calculated zone differs from the
                ' requested one. The converted period is used for this view alone and is not
                ' stored in mcolTradePeriods.
                If oTP.CalculatedTimeZone <> nTimeZone Then
                    oTP = oTP.GetForTimezone(nTimeZone)
                End If

                ' Time-based periodicities get CTradePeriodPC and all others CTradePeriodPCNT.
                ' Offset and holiday settings are assigned before Initialize so that they are
                ' already in place when it runs.
                If CPeriod.IsTimeBased(nPeriodicity) Then
                    oTradePeriodPC = New CTradePeriodPC
                Else
                    oTradePeriodPC = New CTradePeriodPCNT
                End If

                oTradePeriodPC.Offset = nOffset
                oTradePeriodPC.OffsetPeriodicity = nOffsetPeriodicity
                oTradePeriodPC.IgnoreHolidays = bIgnoreHolidays

                oTradePeriodPC.Initialize(oTP, nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression)
                ' Stored under the key computed before the lookup, so later calls with identical
                ' arguments reuse this object.
                mcolTradePeriodsPC.Add(sKeyPC, oTradePeriodPC)

            End If

            ' Runs for both new and cached views. Each successful call therefore needs a matching
            ' FreeReference with the same notify object.
            oTradePeriodPC.AddReference(oNotify)

            Return oTradePeriodPC
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub FreeReference(ByVal oTradePeriodPC As INSTradePeriodPC, ByVal oNotify As ITradePeriodNotify)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodTradePeriodPC As CTradePeriodPCBase

            ' The cast succeeds only for views created by this manager. Freeing on the view drops
            ' this notify object's registration before the count is checked.
            oTradePeriodTradePeriodPC = CType(oTradePeriodPC, CTradePeriodPCBase)
            oTradePeriodTradePeriodPC.FreeReference(oNotify)

            ' Below one reference, the view is removed from the cache and destroyed. A later
            ' GetReferenceEx with the same arguments then builds a new view.
            If oTradePeriodTradePeriodPC.ReferenceCount < 1 Then
                ' Found by the object itself, as the key rebuilt from its properties may no longer
                ' be the one it was cached under.
                Dim nIndex As Integer = mcolTradePeriodsPC.IndexOfValue(oTradePeriodTradePeriodPC)
                If nIndex >= 0 Then mcolTradePeriodsPC.RemoveAt(nIndex)
                oTradePeriodTradePeriodPC.Destroy()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function MakeTradeDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements ITradePeriodMgr.MakeTradeDate
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            ' The base periodicity passed is invalid. A calculated periodicity therefore makes
            ' GetTradePeriodPC throw, so this helper and the four below handle only non-calculated
            ' periodicities. The view comes from the shared cache without a reference being added.
            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                MakeTradeDate = Date.FromOADate(0)
            End If

            Return oTradePeriodPC.MakeTradeDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertTBOToDate(ByVal sCountry As String, ByVal sExchange As String, ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                ConvertTBOToDate = Date.FromOADate(0)
            End If

            ' Converts a bar offset (TBO) to a date through the same cached, unreferenced view
            ' that the other date helpers use.
            Return oTradePeriodPC.ConvertTBOToDate(lTBO)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertDateToTBO(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                ConvertDateToTBO = -1
            End If

            ' Inverse of ConvertTBOToDate, using the cached view for this country, exchange,
            ' periodicity and compression.
            Return oTradePeriodPC.ConvertDateToTBO(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function DateBarsAfter(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal lNumBars As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                DateBarsAfter = Date.FromOADate(0)
            End If

            ' Moves lNumBars trading bars from dDate using the exchange's sessions and holidays
            ' held by the cached view.
            Return oTradePeriodPC.DateBarsAfter(dDate, lNumBars)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function NumTradeBarsBetween(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate1 As Date, ByVal dDate2 As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                NumTradeBarsBetween = -1
            End If

            ' Counts trading bars between the two dates with the cached view; the arguments are
            ' passed through unchanged.
            Return oTradePeriodPC.NumTradeBarsBetween(dDate1, dDate2)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function IsValidDate(ByVal sCountry As String, ByVal sExchange As String, ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            oTradePeriodPC = GetTradePeriodPC(sCountry, sExchange, nPeriodicity, nCompression, enuPeriodicity.enuPeriodInvalid, 1)
            If oTradePeriodPC Is Nothing Then
                IsValidDate = False
            End If

            ' Asks the cached view whether dDate falls on a valid trading bar for this periodicity
            ' and compression.
            Return oTradePeriodPC.IsValidDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ConvertDate(ByVal dDate As Date, ByVal nTZFrom As enuNSTimeZone, ByVal nTZTo As enuNSTimeZone, ByVal bUseDST As Boolean) As Date
        Dim sNativeInfo As String = String.Empty
        Try
            ' Pure delegation to the time-zone manager; bUseDST is passed through unchanged.
            Return goTZManager.ConvertDate(dDate, nTZFrom, nTZTo, bUseDST)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub FillControl(ByVal oControl As Object, ByVal eTZSelect As enuNSTimeZone)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Lets the time-zone manager fill the given control, with eTZSelect passed along as
            ' the zone to select.
            goTZManager.FillControl(oControl, eTZSelect)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function DefaultTimeZoneId(ByVal nDiffGmt As Short) As enuNSTimeZone
        Dim sNativeInfo As String = String.Empty
        Try
            ' Maps whole-hour GMT offsets from -12 to 13 to one representative zone each; for
            ' example -5 gives Eastern and 9 gives Tokyo. Any other value returns -1 converted to
            ' the enum. FixErrors uses this to fill TimeZoneId from the legacy "Time Zone" column.
            Select Case nDiffGmt
                Case -12
                    Return enuNSTimeZone.enuTZDateline
                Case -11
                    Return enuNSTimeZone.enuTZSamoa
                Case -10
                    Return enuNSTimeZone.enuTZHawaiian
                Case -9
                    Return enuNSTimeZone.enuTZAlaskan
                Case -8
                    Return enuNSTimeZone.enuTZPacific
                Case -7
                    Return enuNSTimeZone.enuTZMountain
                Case -6
                    Return enuNSTimeZone.enuTZCentral
                Case -5
                    Return enuNSTimeZone.enuTZEastern
                Case -4
                    Return enuNSTimeZone.enuTZAtlantic
                Case -3
                    Return enuNSTimeZone.enuTZSAEastern
                Case -2
                    Return enuNSTimeZone.enuTZMidAtlantic
                Case -1
                    Return enuNSTimeZone.enuTZAzores
                Case 0
                    Return enuNSTimeZone.enuTZGMT
                Case 1
                    Return enuNSTimeZone.enuTZWEurope
                Case 2
                    Return enuNSTimeZone.enuTZEEurope
                Case 3
                    Return enuNSTimeZone.enuTZArab
                Case 4
                    Return enuNSTimeZone.enuTZArabian
                Case 5
                    Return enuNSTimeZone.enuTZWestAsia
                Case 6
                    Return enuNSTimeZone.enuTZCentralAsia
                Case 7
                    Return enuNSTimeZone.enuTZSEAsia
                Case 8
                    Return enuNSTimeZone.enuTZWAustralia
                Case 9
                    Return enuNSTimeZone.enuTZTokyo
                Case 10
                    Return enuNSTimeZone.enuTZAUSEastern
                Case 11
                    Return enuNSTimeZone.enuTZCentralPacific
                Case 12
                    Return enuNSTimeZone.enuTZNewZealand
                Case 13
                    Return enuNSTimeZone.enuTZTonga
                Case Else
                    Return -1
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
#End Region

#Region "Private Methods and functions"
    'gets the trade period hash key
    Private Function Key(ByVal sCountry As String, ByVal sExchange As String) As String
        Dim sKey As String

        ' Country and exchange joined by a semicolon; for example "US" and "NYSE" give "US;NYSE".
        ' Callers rely on the case-insensitive comparer of mcolTradePeriods rather than on
        ' normalising case here.
        sKey = sCountry & ";" & sExchange

        Return sKey
    End Function

    Private Function KeyPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short, ByVal nTimeZone As enuNSTimeZone, ByVal nOffset As Integer, ByVal nOffsetPeriodicity As enuPeriodicity, ByVal bIgnoreHolidays As Boolean) As String
        ' Short form (blank symbol or time-based):
        ' country;exchange;periodicity;compression;timezone;offset;offsetPeriodicity;1 or 0 for
        ' ignoring holidays. For example, US/NYSE, compression 5, offset 0, holidays honoured
        ' gives "US;NYSE;<per>;5;<tz>;0;<offPer>;0". The long form prefixes the symbol and inserts
        ' the base periodicity and compression after the compression.
        If sSymbol Is Nothing OrElse sSymbol.Trim.Length = 0 OrElse CPeriod.IsTimeBased(nPeriodicity) Then
            Return String.Concat(sCountry, ";", sExchange, ";", CInt(nPeriodicity), ";", nCompression, ";", CInt(nTimeZone), ";", nOffset, ";", CInt(nOffsetPeriodicity), ";", modUtility.TIIf(bIgnoreHolidays, 1, 0))
        Else
            Return String.Concat(sSymbol, ";", sCountry, ";", sExchange, ";", CInt(nPeriodicity), ";", nCompression, ";", CInt(nBasePeriodicity), ";", nBaseCompression, ";", CInt(nTimeZone), ";", nOffset, ";", CInt(nOffsetPeriodicity), ";", modUtility.TIIf(bIgnoreHolidays, 1, 0))
        End If
    End Function

    Private Function GetTradePeriodPC(ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nBasePeriodicity As enuPeriodicity, ByVal nBaseCompression As Short) As INSTradePeriodPC
        Dim sKey As String
        Dim sKeyPC As String
        Dim oTP As CTradePeriod, oTradePeriodPC As CTradePeriodPCBase
        Dim nPos As Integer

        ' Calculated requests are keyed and built on their base PC. For example, a calculated
        ' periodicity over Minutes/1 shares the Minutes/1 view. A missing or non-time-based base
        ' throws ApplicationException. Only nPeriodicity and nCompression are replaced; the base
        ' values stay as given.
        If CPeriod.IsCalculated(nPeriodicity) Then
            If nBasePeriodicity = enuPeriodicity.enuPeriodInvalid OrElse CPeriod.IsNonTimeBased(nBasePeriodicity) Then
                Throw New ApplicationException("Invalid base PC: " & nBasePeriodicity.ToString)
            End If

            nPeriodicity = nBasePeriodicity
            nCompression = nBaseCompression
        End If

        ' A Nothing symbol selects the short key form, and a Nothing time zone becomes the enum's
        ' zero value. These entries therefore share keys with GetReferenceEx requests for the same
        ' pair and PC in zone 0, with no offset and holidays honoured.
        sKeyPC = KeyPC(Nothing, sCountry, sExchange, nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression, Nothing, 0, enuPeriodicity.enuPeriodInvalid, False)

        If mcolTradePeriodsPC.ContainsKey(sKeyPC) Then
            Return mcolTradePeriodsPC(sKeyPC)
        Else
            sKey = Me.Key(sCountry, sExchange)
            If Me.mcolTradePeriods.Contains(sKey) Then
                oTP = Me.mcolTradePeriods(sKey)
            Else
                nPos = InStr(1, sExchange, "-")
                If nPos > 1 Then
                    sKey = Me.Key(sCountry, Left(sExchange, nPos - 1))
                    If Me.mcolTradePeriods.Contains(sKey) Then
                        oTP = Me.mcolTradePeriods(sKey)
                    End If
                End If
            End If

            ' Unlike GetReferenceEx, a miss is not logged and no time-zone conversion is applied.
            ' The time-based class is always used, and the view is cached without AddReference, so
            ' FreeReference is never reached for it.
            If oTP Is Nothing Then
                sKey = Me.Key(msDefCountry, msDefExchange)
                oTP = CType(Me.mcolTradePeriods(sKey), CTradePeriod)
            End If

            oTradePeriodPC = New CTradePeriodPC
            oTradePeriodPC.Initialize(oTP, nPeriodicity, nCompression, nBasePeriodicity, nBaseCompression)
            mcolTradePeriodsPC.Add(sKeyPC, oTradePeriodPC)
            Return oTradePeriodPC
        End If
    End Function

    Private Function IsFieldExist(ByVal rs As Common.DbDataReader, ByVal sField As String) As Boolean
        Dim i As Integer

        ' Column names are compared ignoring case; a reader with no columns yields False.
        For i = 0 To rs.FieldCount - 1
            If String.Compare(rs.GetName(i), sField, True) = 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function IsTableFieldExist(ByVal sTable As String, ByVal sField As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Asks the open connection whether the column exists. If an exception is caught and
            ' logged, the function returns False.
            IsTableFieldExist = gdbExchanges.FieldExists(sTable, sField)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private Sub DBAddFieldPriceModifier()
        Dim sSQL As String

        ' The column is added only when it is absent, so repeated calls on an upgraded database
        ' change nothing.
        If Not IsTableFieldExist("ExchangeInfo", "PriceModifier") Then
            sSQL = "ALTER TABLE ExchangeInfo ADD PriceModifier Double"
            gdbExchanges.ExecuteNonQuery(sSQL)
        End If
    End Sub


    Private Sub LoadTradingPeriods(ByVal sFilterCountry As String, ByVal sFilterExchange As String)
        Dim oTP As CTradePeriod
        Dim sSQL As String
        Dim rs As Common.DbDataReader
        Dim rsDefault As Common.DbDataReader
        Dim sCountry As String
        Dim sExchange As String
        Dim dTickSize As Double
        Dim dPriceModifier As Double
        Dim nTZ As enuNSTimeZone
        Dim nDailyBarsInWeekend As enuDailyBarsInWeekend
        Dim nSessions As Integer
        Dim sKey As String
        Dim j As Short
        Dim bAdd As Boolean
        Dim bEOF As Boolean
        Dim dtStart As Date
        Dim dtEnd As Date
        Dim rsHol As Common.DbDataReader
        Dim bFilter As Boolean
        Dim bError As Boolean
        Dim nCountryCol As Integer
        Dim nExchangeCol As Integer
        Dim nTickSizeCol As Integer
        Dim nPriceModifierCol As Integer
        Dim nTZCol As Integer
        Dim nDBWeekendCol As Integer
        Dim nSessionsCol As Integer
        Dim nStartCol As Integer
        Dim nEndCol As Integer
        Dim nCount As Integer

        ' Filtering needs both a country and an exchange. If either is empty, the whole table is
        ' reloaded and the dictionary replaced; otherwise the existing dictionary is updated in
        ' place.
        bFilter = (sFilterCountry <> String.Empty) AndAlso (sFilterExchange <> String.Empty)

        If Not bFilter Then
            ' Initial capacity 50. The case-insensitive comparer matches the Key lookups made
            ' everywhere else.
            mcolTradePeriods = New SortedList(New System.Collections.CaseInsensitiveComparer, 50)
        End If

        'Load the first trade session
        sSQL = "SELECT *, [ExchangeInfo].Country AS TPCountry, ExchangeInfo.[Name] AS TPExchange FROM ExchangeInfo INNER JOIN Exchanges ON (ExchangeInfo.Country = Exchanges.Country and ExchangeInfo.Name = Exchanges.Name) "
        If bFilter Then
            sSQL = sSQL & String.Format(" WHERE [ExchangeInfo].Country = '{0}' AND ExchangeInfo.[Name] = '{1}'", SQLFixup(sFilterCountry), SQLFixup(sFilterExchange))
        End If

        ' The ordering puts each exchange's session rows together in start-time order. The loop
        ' below relies on this to detect where one exchange's group ends.
        sSQL = sSQL & " ORDER BY ExchangeInfo.Country ASC, ExchangeInfo.Name ASC, Exchanges.[Start Time] ASC"
        rs = gdbExchanges.GetDataReaderEx(sSQL)
        ' Without rows nothing is loaded. The method returns before the default-exchange check,
        ' the holidays and the error dialog.
        If Not rs.Read Then
            rs.Close()
            Exit Sub
        End If

        ' Ordinals are resolved once for the joined query. The PriceModifier ordinal is looked up
        ' again for each group.
        nCountryCol = rs.GetOrdinal("TPCountry")
        nExchangeCol = rs.GetOrdinal("TPExchange")
        nTickSizeCol = rs.GetOrdinal("TickSize")
        nTZCol = rs.GetOrdinal("TimeZoneId")
        nDBWeekendCol = rs.GetOrdinal("DailyBarsInWeekend")
        nSessionsCol = rs.GetOrdinal("NumberOfSessions")
        nStartCol = rs.GetOrdinal("Start Time")
        nEndCol = rs.GetOrdinal("End Time")

        sCountry = modDBUtils.StringScreenForNull(rs, nCountryCol, "")
        sExchange = modDBUtils.StringScreenForNull(rs, nExchangeCol, "")
        dTickSize = modDBUtils.DoubleScreenForNull(rs, nTickSizeCol, 0)
        nPriceModifierCol = rs.GetOrdinal("PriceModifier")
        ' Null handling: PriceModifier defaults to 1.0, TickSize to 0, TimeZoneId to Eastern, and
        ' DailyBarsInWeekend and NumberOfSessions to 0.
        dPriceModifier = modDBUtils.DoubleScreenForNull(rs, nPriceModifierCol, 1.0R)
        nTZ = CType(modDBUtils.Int16ScreenForNull(rs, nTZCol, CShort(enuNSTimeZone.enuTZEastern)), enuNSTimeZone)
        nDailyBarsInWeekend = CType(modDBUtils.Int16ScreenForNull(rs, nDBWeekendCol, 0), enuDailyBarsInWeekend)
        nSessions = modDBUtils.Int16ScreenForNull(rs, nSessionsCol, 0)

        oTP = New CTradePeriod
        oTP.TimeZone = goTZManager.TimeZone(nTZ)
        oTP.CalculatedTimeZone = oTP.TimeZone.Id
        oTP.DailyBarsInWeekend = nDailyBarsInWeekend

        ' Each iteration adds the current row's session, then reads the next row. bAdd turns True
        ' when the reader is exhausted or the new row has another country or exchange, which
        ' closes the current group.
        Do While Not bEOF
            dtStart = modDBUtils.DateScreenForNull(rs, nStartCol, #1/1/1970#)
            dtEnd = modDBUtils.DateScreenForNull(rs, nEndCol, #1/1/1970#)
            ' 1/1/1970 is the fallback for null times. A row with either time missing adds no
            ' session, so NumSessions can end up below NumberOfSessions.
            If Not (dtStart = #1/1/1970# Or dtEnd = #1/1/1970#) Then
                oTP.AddSession(dtStart, dtEnd)
            End If
            bEOF = CBool(Not CBool(rs.Read))
            If bEOF Then
                bAdd = True
            Else
                bAdd = (sCountry <> modDBUtils.StringScreenForNull(rs, nCountryCol, "")) Or (sExchange <> modDBUtils.StringScreenForNull(rs, nExchangeCol, ""))
            End If
            If bAdd Then
                'All sessions for the exchange have been added
                If Len(Trim$(sCountry & sExchange)) = 0 Then
                    'This is the best place to identify null exchange/null country
                    'Infact this should not occur at all
                    j = 4
                    bError = bError Or (j <> 0)
                ElseIf oTP.NumSessions <> nSessions Then
                    'Number of sessions does not match. Corrupted
                    j = oTP.Validate()
                    If j = 0 Then
                        j = 3
                    End If
                    ' The session count differs from NumberOfSessions. A clean Validate result
                    ' becomes code 3, and the stored count is rewritten to the number of Exchanges
                    ' rows; for example, stored 2 with 3 rows becomes 3. This branch leaves bError
                    ' unchanged.
                    sSQL = String.Format("SELECT Count(Name) FROM [Exchanges] WHERE [Country] = '{0}' AND [Name]='{1}'", SQLFixup(sCountry), SQLFixup(sExchange))
                    nCount = modDBUtils.ScreenForNull(gdbExchanges.ExecuteScalar(sSQL), 0)
                    sSQL = String.Format("UPDATE [ExchangeInfo] SET [NumberOfSessions] = {0} WHERE [Country] = '{1}' AND [Name]='{2}'", nCount, SQLFixup(sCountry), SQLFixup(sExchange))
                    gdbExchanges.ExecuteNonQuery(sSQL)
                Else
                    j = oTP.Validate()
                    'Signal there was an error with this exchange
                    bError = bError Or (j <> 0)
                End If
                ' Codes 0 and 3 store the period. Codes 1, 2 and 4 are only logged (invalid times,
                ' overlapping sessions, empty pair), so lookups for those exchanges fall back to
                ' the default.
                Select Case j
                    Case 0, 3
                        oTP.Country = sCountry
                        oTP.Exchange = sExchange
                        oTP.TickSize = dTickSize
                        oTP.PriceModifier = dPriceModifier

                        sKey = Key(oTP.Country, oTP.Exchange)
                        ' In filtered mode the previous entry for this key is removed before Add.
                        ' The unfiltered mode starts from the new, empty list created above.
                        If bFilter AndAlso mcolTradePeriods.Contains(sKey) Then
                            mcolTradePeriods.Remove(sKey)
                        End If
                        mcolTradePeriods.Add(sKey, oTP)
                        If j = 3 Then
                            Log("TradeSession Error - " & sCountry & ":" & sExchange & ": number of sessions differs from actual defined sessions.")
                        End If
                    Case 1
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " has at least one session with invalid times.")
                    Case 2
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " has overlapping sessions.")
                    Case 4
                        Log("TradeSession Error -  Country and Exchange fields are empty.")
                    Case Else
                        Log("TradeSession Error - " & sCountry & ":" & sExchange & " Unexpected Error.")
                End Select

                ' The row just read is already the first session row of the next exchange. Its
                ' header values are captured here, and its session is added on the next iteration.
                If Not bEOF Then
                    sCountry = modDBUtils.StringScreenForNull(rs, nCountryCol, "")
                    sExchange = modDBUtils.StringScreenForNull(rs, nExchangeCol, "")
                    dTickSize = modDBUtils.DoubleScreenForNull(rs, nTickSizeCol, 0)
                    nPriceModifierCol = rs.GetOrdinal("PriceModifier")
                    dPriceModifier = modDBUtils.DoubleScreenForNull(rs, nPriceModifierCol, 1.0R)
                    nTZ = CType(modDBUtils.Int16ScreenForNull(rs, nTZCol, CShort(enuNSTimeZone.enuTZEastern)), enuNSTimeZone)
                    nDailyBarsInWeekend = CType(modDBUtils.Int16ScreenForNull(rs, nDBWeekendCol, 0), enuDailyBarsInWeekend)
                    nSessions = modDBUtils.Int16ScreenForNull(rs, nSessionsCol, 0)

                    oTP = New CTradePeriod
                    oTP.PriceModifier = dPriceModifier
                    oTP.TimeZone = goTZManager.TimeZone(nTZ)
                    oTP.CalculatedTimeZone = oTP.TimeZone.Id
                    oTP.DailyBarsInWeekend = nDailyBarsInWeekend
                End If
            End If
        Loop

        ' This check also runs in filtered mode, because the dictionary then still holds every
        ' other period.
        If Not mcolTradePeriods.Contains(Me.Key(msDefCountry, msDefExchange)) Then
            'Undefined default trading sesion. Reset and pick up the first exchange
            bError = True
            Log("TradeSession Error: Default exchange is invalid (" & msDefCountry & ":" & msDefExchange & ")")
            ' Fallback order: an ExchangeInfo row named like the default exchange supplies its
            ' country. Otherwise the row with the lowest IndexOfTradeSession supplies both values.
            ' If that pair was not loaded either, the first period in key order is used. For
            ' example, default "XX;NYSE" with a stored row "US;NYSE" becomes "US;NYSE".
            sSQL = "SELECT * FROM ExchangeInfo WHERE Name='" & SQLFixup(msDefExchange) & "'"

            rsDefault = gdbExchanges.GetDataReaderEx(sSQL)
            If Not rsDefault.Read Then
                sSQL = "SELECT * FROM ExchangeInfo ORDER By IndexOfTradeSession ASC"
                rsDefault.Close()
                rsDefault = gdbExchanges.GetDataReaderEx(sSQL)

                If rsDefault.Read Then
                    msDefCountry = rsDefault.GetString(rsDefault.GetOrdinal("Country"))
                    msDefExchange = rsDefault.GetString(rsDefault.GetOrdinal("Name"))
                End If
            Else
                msDefCountry = rsDefault.GetString(rsDefault.GetOrdinal("Country"))
            End If
            rsDefault.Close()

            If Not mcolTradePeriods.Contains(Me.Key(msDefCountry, msDefExchange)) Then
                oTP = CType(mcolTradePeriods.GetByIndex(0), CTradePeriod)
                msDefCountry = oTP.Country
                msDefExchange = oTP.Exchange
            End If

            ' The chosen pair is logged so the replacement can be traced; bError was already set
            ' above, so the load ends with the error dialog.
            Log("TradeSession Error: Default exchange set too: " & msDefCountry & ", " & msDefExchange)

        End If

        rs.Close()

        'Load the holidays
        sSQL = "SELECT * FROM Holidays "
        ' In filtered mode, every wildcard holiday row for the country is also read, because
        ' prefix rules can apply to the reloaded exchange.
        If bFilter Then
            sSQL = sSQL & String.Format(" WHERE Country = '{0}' AND (Exchange = '{1}' OR InStr(Exchange, '*') > 0)", SQLFixup(sFilterCountry), SQLFixup(sFilterExchange))
        End If
        sSQL = sSQL & " ORDER BY Country ASC, Exchange ASC, [Start Time] ASC"
        rsHol = gdbExchanges.GetDataReaderEx(sSQL)
        nCountryCol = rsHol.GetOrdinal("Country")
        nExchangeCol = rsHol.GetOrdinal("Exchange")
        nStartCol = rsHol.GetOrdinal("Start Time")
        nEndCol = rsHol.GetOrdinal("End Time")
        Do While rsHol.Read
            sCountry = modDBUtils.StringScreenForNull(rsHol, nCountryCol, "")
            sExchange = modDBUtils.StringScreenForNull(rsHol, nExchangeCol, "")
            dtStart = modDBUtils.DateScreenForNull(rsHol, nStartCol, #1/1/1970#)
            dtEnd = modDBUtils.DateScreenForNull(rsHol, nEndCol, #1/1/1970#)
            If Not (dtStart = #1/1/1970# Or dtEnd = #1/1/1970#) Then
                ' A trailing "*" marks a prefix rule: "NYSE*" applies to "NYSE" and "NYSE-ARCA" of
                ' the same country. A bare "*" has an empty prefix and so applies to every
                ' exchange of that country.
                If sExchange.Substring(sExchange.Length - 1, 1) = "*" Then
                    'startwith
                    'TP* or TP-* or TP<smiby> or TP-<smiby>
                    Dim sPrefix As String
                    Dim sCheck As String

                    sPrefix = sExchange.Substring(0, sExchange.Length - 1)

                    For Each oTP In mcolTradePeriods.Values
                        ' In filtered mode only the reloaded period receives holidays. Periods
                        ' loaded earlier already hold theirs and would otherwise get them twice.
                        If (Not bFilter) OrElse (String.Compare(oTP.Country, sFilterCountry, True) = 0 AndAlso String.Compare(oTP.Exchange, sFilterExchange, True) = 0) Then
                            ' An exchange shorter than the prefix gets an empty check string,
                            ' which matches only an empty prefix.
                            If oTP.Exchange.Length >= sPrefix.Length Then
                                sCheck = oTP.Exchange.Substring(0, sPrefix.Length)
                            Else
                                sCheck = ""
                            End If

                            If StrComp(oTP.Country, sCountry, CompareMethod.Text) = 0 AndAlso StrComp(sPrefix, sCheck, CompareMethod.Text) = 0 Then
                                oTP.AddHoliday(dtStart, dtEnd)
                            End If
                        End If
                    Next
                Else
                    ' Exact rows apply only to a loaded period. Holidays of exchanges that were
                    ' rejected or never loaded are skipped.
                    sKey = Key(sCountry, sExchange)
                    If Me.mcolTradePeriods.Contains(sKey) Then
                        oTP = Me.mcolTradePeriods(sKey)
                        oTP.AddHoliday(dtStart, dtEnd)
                    End If
                End If
            End If
        Loop

        For Each oTP In mcolTradePeriods.Values
            'Finally prepare each trade period
            If (Not bFilter) OrElse (String.Compare(oTP.Country, sFilterCountry, True) = 0 AndAlso String.Compare(oTP.Exchange, sFilterExchange, True) = 0) Then
                ' ProcessSessions runs after all sessions and holidays are in place. In filtered
                ' mode it runs only for the reloaded period, leaving the others as already
                ' processed.
                oTP.ProcessSessions(0)
            End If
        Next

        rsHol.Close()

        ' One dialog summarises every problem of this load; the specific messages are in the log.
        If bError Then
            MsgBox("Trade Session Error: Errors occured while loading the Exchange's Trading Sessions." & vbCrLf & _
                    "Check the application logfile for specific information.", vbCritical, "Exchange Manager")

        End If
    End Sub

    Private Sub LoadCurrencySymbols()
        Dim rs As Common.DbDataReader
        Dim sSymbol As String
        Dim sName As String
        Dim sSQL As String
        Dim nCol1 As Integer
        Dim nCol2 As Integer

        ' A new collection on each call, so a reload never mixes old and new symbols.
        mcolCurrencySymbols = New CNSCollection

        'Load the first table
        sSQL = "SELECT * FROM [CurrencySymbols]"

        rs = gdbExchanges.GetDataReaderEx(sSQL)

        nCol1 = rs.GetOrdinal("Symbol")
        nCol2 = rs.GetOrdinal("Name")

        Do While rs.Read
            sSymbol = modDBUtils.StringScreenForNull(rs, nCol1, "")
            sName = modDBUtils.StringScreenForNull(rs, nCol2, "")
            ' Rows with a blank symbol or a blank name are skipped; null columns read as blank.
            If sSymbol <> "" And sName <> "" Then
                mcolCurrencySymbols.Add(sSymbol, sName)
            End If
        Loop

        rs.Close()
    End Sub


    Private Sub Refresh()
        Dim sKey As String
        Dim oTP As CTradePeriod
        Dim oTradePeriodTradePeriodPC As CTradePeriodPCBase

        'Terminte all ocurrent referrenceses
        For Each oTradePeriodTradePeriodPC In mcolTradePeriodsPC.Values
            ' Cached views are terminated before the reload, while they still reference the old
            ' CTradePeriod objects.
            oTradePeriodTradePeriodPC.Terminate()
        Next

        'Reload as all trade period are dependent on a timezone
        LoadTradingPeriods(String.Empty, String.Empty)

        'Fix the refrences if there exists one
        For Each oTradePeriodTradePeriodPC In mcolTradePeriodsPC.Values
            ' Each view is re-pointed to the newly loaded period with the same country and
            ' exchange. Views whose pair no longer loads stay terminated, and all views keep their
            ' cache keys.
            sKey = Key(oTradePeriodTradePeriodPC.Country, oTradePeriodTradePeriodPC.Exchange)
            If mcolTradePeriods.Contains(sKey) Then
                oTP = mcolTradePeriods(sKey)
                oTradePeriodTradePeriodPC.Refresh(oTP)
            End If
        Next
    End Sub

    Public Sub DoExchangeSettings(ByVal bEditSymbolsDBCountry As Boolean) Implements ITradePeriodMgr.DoExchangeSettings
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frm As frmExchangeEdit

            frm = New frmExchangeEdit
            ' The form receives this manager and the flag, is shown modally, and is disposed after
            ' it closes.
            frm.Initialize(Me, bEditSymbolsDBCountry)

            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub DoHolidaySettings() Implements ITradePeriodMgr.DoHolidaySettings
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frm As frmExchangeHolidayEdit

            frm = New frmExchangeHolidayEdit
            ' Same modal pattern for holiday editing: initialized with this manager, shown, then
            ' disposed.
            frm.Initialize(Me)
            frm.ShowDialog()
            frm.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function DoExchangeSelect(ByRef sCountry As String, ByRef sExchange As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frm As frmExchangeSelect

            frm = New frmExchangeSelect
            ' On OK, the ByRef arguments are overwritten even when empty, and True is returned
            ' only if both are non-empty. On cancel they keep the caller's values.
            If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                sCountry = frm.Country
                sExchange = frm.Exchange
                DoExchangeSelect = CBool(sCountry <> "" And sExchange <> "")
            Else
                DoExchangeSelect = False
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    Private Sub InitializeInternal(ByVal sExchangeFile As String)
        Dim nStep As Short

        Try
            ' Without a settings path, goIni stays Nothing after Terminate. FixErrors then cannot
            ' skip its repairs and runs them on every initialization.
            If Not String.IsNullOrEmpty(gsSettingsFile) Then
                goIni = New CIni(gsSettingsFile, "Ini")
            End If

            ' nStep records the last step reached so the log shows where initialization stopped;
            ' steps 1, 2 and 6 mark no separate work.
            nStep = 1

            nStep = 2

            msExchageFile = sExchangeFile

            gdbExchanges = New CADOConnection
            ' The JET connection string is built from the file path. Every later read and repair
            ' in this class goes through gdbExchanges.
            gdbExchanges.Open(CADOConnection.FormatDSNJET(sExchangeFile))

            nStep = 3

            'Initialize the timezone class
            goTZManager = New CTimeZonesManager
            ' The time-zone manager must exist before LoadTradingPeriods, which resolves each
            ' exchange's zone through it.
            goTZManager.InitializeADO(gdbExchanges, sExchangeFile)

            nStep = 4
            ' FixErrors, including changing the U.S exchanges timezone for new installation
            FixErrors()

            nStep = 5
            goSystemTimeZone = CType(goTZManager.TimeZone(enuNSTimeZone.enuTZSystem), CTimeZone)

            nStep = 6

            nStep = 7
            ' The view cache is created before the periods load, so GetReferenceEx works as soon
            ' as initialization completes.
            mcolTradePeriodsPC = New SortedList(Of String, CTradePeriodPCBase)(16, StringComparer.CurrentCultureIgnoreCase)

            Me.LoadTradingPeriods(String.Empty, String.Empty)

            nStep = 8
            LoadCurrencySymbols()

            ' Reached only without an exception. A failure at any step is logged with nStep and
            ' leaves the manager uninitialized, holding whatever was built up to that step.
            mbInitialized = True
        Catch ex As Exception
            Log("CTradePeriodMgr.InitializeInternal: Step=" & CStr(nStep) & ", Error=" & ex.Message)
            LogError(ex, Err.Number, Err.Description, False)
        End Try
    End Sub

    Private Sub FixErrors()
        Dim rs As Common.DbDataReader
        Dim sSQL As String
        Dim sStr As String
        Dim sLastStr As String
        Dim sMsg As String
        Dim nTempStr As Short
        Dim nTZ As Short
        Dim bRes As Boolean
        Dim nTSCol As Integer
        Dim nCountryCol As Integer
        Dim nExchangeCol As Integer
        Dim nTimeZoneCol As Integer
        Dim dtLastWrite As Date
        Dim dtState As Date

        If Not (goIni Is Nothing) Then
            dtState = goIni.LoadData("ExchangeInfo", "ErrorsFixed", Date.MinValue)
            dtLastWrite = New IO.FileInfo(msExchageFile).LastWriteTime
            ' The repairs are skipped when the saved time is within one second of the file's
            ' current write time. For example, a saved 10:00:00.4 against 10:00:00.9 differs by
            ' 0.5 seconds, so the method exits.
            If Math.Abs(dtState.Subtract(dtLastWrite).TotalSeconds) < 1 Then
                Exit Sub
            End If
        End If

        'Fix for the same index value problem
        sSQL = "SELECT IndexOfTradeSession FROM ExchangeInfo ORDER BY IndexOfTradeSession ASC"
        rs = gdbExchanges.GetDataReaderEx(sSQL)
        Try
            bRes = False

            ' Because the indexes are sorted, duplicates are adjacent: for 1, 2, 2, 5, bRes turns
            ' True at the second 2 and the scan stops.
            If rs.Read Then
                nTSCol = rs.GetOrdinal("IndexOfTradeSession")
                nTempStr = rs.GetInt16(nTSCol)
                Do While rs.Read
                    If rs.GetInt16(nTSCol) = nTempStr Then
                        bRes = True
                        Exit Do
                    End If
                    nTempStr = rs.GetInt16(nTSCol)
                Loop
            End If
        Finally
            rs.Close()
        End Try

        ' The UPDATE copies country and name onto session rows by IndexOfTradeSession. It runs
        ' only when every index is unique, so each session row joins to exactly one exchange row.
        If Not bRes Then
            sSQL = "UPDATE Exchanges, ExchangeInfo SET Exchanges.Country = ExchangeInfo.Country, Exchanges.Name = ExchangeInfo.Name" & _
                    " WHERE (Exchanges.IndexOfTradeSession = ExchangeInfo.IndexOfTradeSession)"

            gdbExchanges.ExecuteNonQuery(sSQL)
        End If

        sSQL = "SELECT * FROM [ExchangeInfo] WHERE TimeZoneId IS NULL OR [TimeZoneId]=" & CInt(enuNSTimeZone.enuTZInvalid)
        rs = gdbExchanges.GetDataReader(sSQL)
        Try
            nTimeZoneCol = rs.GetOrdinal("Time Zone")
            While rs.Read
                ' A null legacy offset counts as -5 and so maps to Eastern. The UPDATE sets
                ' TimeZoneId on every row sharing that offset, or on every row with a null offset.
                nTZ = CShort(modDBUtils.Int16ScreenForNull(rs, nTimeZoneCol, -5))
                sSQL = String.Format("UPDATE [ExchangeInfo] SET [TimeZoneId] = {0} WHERE {1}", CInt(DefaultTimeZoneId(nTZ)), IIf(rs.IsDBNull(nTimeZoneCol), "[Time Zone] IS NULL", "[Time Zone]=" & CInt(nTZ)))
                gdbExchanges.ExecuteNonQuery(sSQL)
            End While
        Finally
            rs.Close()
        End Try


        ' Session rows whose Country+Name has no ExchangeInfo row are deleted. Each distinct pair
        ' is deleted once and listed for the log and the dialog.
        sSQL = "SELECT DISTINCT Country, Name FROM Exchanges WHERE (Country + Name) NOT IN (SELECT (Country + Name) FROM ExchangeInfo) ORDER BY Country ASC, Name ASC"
        rs = gdbExchanges.GetDataReader(sSQL)
        Try
            sMsg = ""
            nCountryCol = rs.GetOrdinal("Country")
            nExchangeCol = rs.GetOrdinal("Name")
            Do While rs.Read
                sLastStr = rs.GetString(nCountryCol) & ":" & rs.GetString(nExchangeCol)
                If StrComp(sLastStr, sStr, CompareMethod.Text) <> 0 Then
                    sMsg = sMsg & sLastStr & vbCrLf
                    sStr = sLastStr
                    sSQL = String.Format("DELETE FROM [Exchanges] WHERE [Country]='{0}' AND [Name]='{1}'", SQLFixup(rs.GetString(nCountryCol)), SQLFixup(rs.GetString(nExchangeCol)))
                    gdbExchanges.ExecuteNonQuery(sSQL)
                End If
            Loop
        Finally
            rs.Close()
        End Try
        If sMsg.Length Then
            Log("Trade Session Error: Found trading session records that doesn't have any corresponding exchange record." & vbCrLf & _
                               sMsg & vbCrLf & _
                               "These records will be deleted to ensure the correct functionality of the application.")
            MsgBox("Trade Session Error: Found trading session records that doesn't have any corresponding exchange record." & vbCrLf & _
                            "These records will be deleted to ensure the correct functionality of the application.", MsgBoxStyle.Exclamation, "Exchange Manager")
        End If

        ' Orphan holiday rows are deleted the same way, except wildcard rows: the SQL excludes a
        ' bare '*', and the loop skips any pair containing '*', such as "NYSE*". These deletions
        ' are not reported.
        sSQL = "SELECT DISTINCT Country, Exchange FROM Holidays WHERE Country <> '*' AND Exchange <> '*' AND (Country + Exchange) NOT IN (SELECT (Country + Name) FROM ExchangeInfo) ORDER BY Country ASC, Exchange ASC"
        rs = gdbExchanges.GetDataReader(sSQL)
        Try
            sStr = ""
            nCountryCol = rs.GetOrdinal("Country")
            nExchangeCol = rs.GetOrdinal("Exchange")
            Do While rs.Read
                sLastStr = rs.GetString(nCountryCol) & ":" & rs.GetString(nExchangeCol)
                If sLastStr.Contains("*") Then
                    Continue Do
                End If
                If StrComp(sLastStr, sStr, CompareMethod.Text) <> 0 Then
                    sStr = sLastStr
                    sSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='{0}' AND [Exchange]='{1}'", SQLFixup(rs.GetString(nCountryCol)), SQLFixup(rs.GetString(nExchangeCol)))
                    gdbExchanges.ExecuteNonQuery(sSQL)
                End If
            Loop
        Finally
            rs.Close()
        End Try

        If Not (goIni Is Nothing) Then
            ' The write time is read again after the repairs, since they may have changed the
            ' file. Saving the fresh value lets the next start skip this method while the file
            ' stays unchanged.
            dtLastWrite = New IO.FileInfo(msExchageFile).LastWriteTime
            goIni.SaveData("ExchangeInfo", "ErrorsFixed", dtLastWrite)
        End If
    End Sub


    Public Function MaxTBOSize(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements ITradePeriodMgr.MaxTBOSize
        Dim sNativeInfo As String = String.Empty
        Try
            ' Delegates to modTradePeriodUtils with the same arguments; no state of this manager
            ' is involved.
            Return modTradePeriodUtils.MaxTBOSize(nPeriodicity, nCompression)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public ReadOnly Property ExchangesList() As INSCollection Implements ITradePeriodMgr.ExchangesList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As New CNSCollection
                Dim oPeriod As CTradePeriod
                Dim oData As CADOConnection
                Dim rs As Common.DbDataReader
                Dim sSQL As String

                ' Before loading, the exchange file in the symbol directory is opened directly and
                ' read in IndexOfTradeSession order. Once loaded, names come from the dictionary
                ' in key order. The exchange name serves as both key and value.
                If mcolTradePeriods Is Nothing Then
                    'MS Utility exchage loading
                    oData = New CADOConnection
                    oData.Open(CADOConnection.FormatDSNJET(goGlobals.SymbolDir & "\ExchangeInfo.otd"))
                    Try
                        sSQL = "SELECT * FROM [ExchangeInfo] ORDER BY [IndexOfTradeSession] ASC"
                        rs = oData.GetDataReaderEx(sSQL)
                        Try
                            Do While rs.Read
                                oList.Add(rs.GetString(rs.GetOrdinal("Name")), rs.GetString(rs.GetOrdinal("Name")))
                            Loop
                        Finally
                            rs.Close()
                        End Try
                    Finally
                        oData.Close()
                    End Try
                Else
                    For Each oPeriod In Me.mcolTradePeriods.Values
                        oList.Add(oPeriod.Exchange, oPeriod.Exchange)
                    Next
                End If

                Return oList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Gets the NSCollection list of countries stored in the Exchangeinfo database.
    ''' </summary>
    Public ReadOnly Property CountriesList() As INSCollection Implements ITradePeriodMgr.CountriesList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As New CNSCollection
                Dim oPeriod As CTradePeriod
                Dim oData As CADOConnection
                Dim rs As Common.DbDataReader
                Dim sSQL As String, sCountry As String

                ' Countries are upper-cased and deduplicated, so "us" and "US" appear once. The
                ' database path orders countries by their lowest IndexOfTradeSession, the loaded
                ' path by key order.
                If mcolTradePeriods Is Nothing Then
                    'MarketScan utility exchage loading
                    oData = New CADOConnection
                    oData.Open(CADOConnection.FormatDSNJET(goGlobals.SymbolDir & "\ExchangeInfo.otd"))
                    Try
                        sSQL = "SELECT [Country] FROM [ExchangeInfo] GROUP BY [Country] ORDER BY MIN([IndexOfTradeSession]) ASC"
                        rs = oData.GetDataReaderEx(sSQL)
                        Try
                            Do While rs.Read
                                sCountry = rs.GetString(rs.GetOrdinal("Country")).ToUpper
                                If Not oList.Contains(sCountry) Then
                                    oList.Add(sCountry, sCountry)
                                End If
                            Loop
                        Finally
                            rs.Close()
                        End Try
                    Finally
                        oData.Close()
                    End Try
                Else
                    For Each oPeriod In Me.mcolTradePeriods.Values
                        sCountry = oPeriod.Country.ToUpper
                        If Not oList.Contains(sCountry) Then
                            oList.Add(sCountry, sCountry)
                        End If
                    Next
                End If

                Return oList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets the list of potential exchanges along with their country code prefix (ie 'country|exchange').
    ''' Used to populate the exchanges filters settings combo box.
    ''' </summary>
    Public ReadOnly Property ExchangesCountriesList() As IList(Of String) Implements ITradePeriodMgr.ExchangesCountriesList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As New List(Of String)
                Dim oPeriod As CTradePeriod
                Dim oData As CADOConnection
                Dim rs As Common.DbDataReader
                Dim sSQL As String, sDBFilePath As String

                If mcolTradePeriods Is Nothing Then
                    'MarketScan utility exchage loading
                    oData = New CADOConnection
                    sDBFilePath = goGlobals.SymbolDir & "\ExchangeInfo.otd"
                    ' Unlike ExchangesList and CountriesList, this path falls back to the install
                    ' copy under AppPath when the symbol-directory file is missing. Entries look
                    ' like "US|NYSE".
                    If Not IO.File.Exists(sDBFilePath) Then
                        sDBFilePath = AppPath & "\Database\ExchangeInfo_Install.otd"
                    End If
                    oData.Open(CADOConnection.FormatDSNJET(sDBFilePath))
                    Try
                        sSQL = "SELECT Country, Name FROM [ExchangeInfo] ORDER BY [Name] ASC"
                        rs = oData.GetDataReaderEx(sSQL)
                        Try
                            Do While rs.Read
                                oList.Add(String.Concat(rs.GetString(rs.GetOrdinal("Country")), "|", rs.GetString(rs.GetOrdinal("Name"))))
                            Loop
                        Finally
                            rs.Close()
                        End Try
                    Finally
                        oData.Close()
                    End Try
                Else
                    For Each oPeriod In Me.mcolTradePeriods.Values
                        oList.Add(String.Concat(oPeriod.Country, "|", oPeriod.Exchange))
                    Next
                End If

                Return oList
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of exchanges the supplied country code.
    ''' Used to populate the exchanges filters settings combo box.
    ''' </summary>
    Public Function ExchangesForCountry(ByVal sCountry As String) As IList(Of String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As New List(Of String)
            Dim oPeriod As CTradePeriod
            Dim oData As CADOConnection
            Dim rs As Common.DbDataReader
            Dim sSQL As String, sDBFilePath As String

            ' The same two sources and the same file fallback as ExchangesCountriesList. The
            ' loaded path matches the country ignoring case, while the database path leaves
            ' matching to the SQL WHERE clause.
            If mcolTradePeriods Is Nothing Then
                'MarketScan utility exchage loading
                oData = New CADOConnection
                sDBFilePath = goGlobals.SymbolDir & "\ExchangeInfo.otd"
                If Not IO.File.Exists(sDBFilePath) Then
                    sDBFilePath = AppPath & "\Database\ExchangeInfo_Install.otd"
                End If
                oData.Open(CADOConnection.FormatDSNJET(sDBFilePath))
                Try
                    sSQL = "SELECT Name FROM [ExchangeInfo] WHERE Country='" & SQLFixup(sCountry) & "' ORDER BY [Name] ASC"
                    rs = oData.GetDataReaderEx(sSQL)
                    Try
                        Do While rs.Read
                            oList.Add(rs.GetString(0))
                        Loop
                    Finally
                        rs.Close()
                    End Try
                Finally
                    oData.Close()
                End Try
            Else
                For Each oPeriod In Me.mcolTradePeriods.Values
                    If String.Compare(oPeriod.Country, sCountry, True) = 0 Then
                        oList.Add(oPeriod.Exchange)
                    End If
                Next
            End If

            Return oList
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public ReadOnly Property BASETBOOFFSET() As Integer Implements ITradePeriodMgr.BASETBOOFFSET
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Fixed value of 500000, independent of any loaded state.
                BASETBOOFFSET = 500000
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' converts exchangeinfo db file TO PR2D VERSION 
    Public Sub ConvertExchangeInfoDB2007PR4DTo2008PR2D(ByVal db As dao.Database)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSQL As String

            'if the dbversion is less than this PR we need to systematically make the U.S exchanges above 2007PR4D bar not be deleted by marketscan
            sSQL = "UPDATE [ExchangeInfo] SET FenveLio = True WHERE [IndexOfTradeSession] >= 143 AND [IndexOfTradeSession] <= 169"
            db.Execute(sSQL)

            ' Session rows for the same index range are removed, while the flagged ExchangeInfo
            ' rows remain with their new flag value.
            sSQL = "DELETE FROM [Exchanges] WHERE [IndexOfTradeSession] >= 143 AND [IndexOfTradeSession] <= 169"
            db.Execute(sSQL)

            'we have to add field AFTER we delete the US exchanges above 2007PR4D bar and just change their property rather than
            DAOAddFieldPriceModifier(db)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' converts exchangeinfo db file TO PR3C VERSION 
    Public Sub ConvertExchangeInfoDB2008PR2DTo2008PR3C(ByVal db As dao.Database)
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try
            ' Holidays are deleted first, while the FenveLio flags on ExchangeInfo still exist for
            ' the subquery. Next come the US ExchangeInfo rows, and finally the session rows left
            ' without an exchange.
            sSQL = "DELETE FROM [Holidays] WHERE [FenveLio] = True OR ([Country] = 'US' AND ([Exchange] = '*' OR [Exchange] IN (SELECT [Name] As [Exchange] FROM [ExchangeInfo] WHERE [Country]='US' AND [FenveLio]=True)))"
            db.Execute(sSQL)

            sSQL = "DELETE FROM [ExchangeInfo] WHERE [Country] = 'US' AND (([IndexOfTradeSession] IN (15,16,17,46,47,48)) OR ([IndexOfTradeSession] >= 77 AND [IndexOfTradeSession] <= 103) OR ([IndexOfTradeSession] >= 117 AND [IndexOfTradeSession] <= 139) OR ([IndexOfTradeSession] >= 144 AND [IndexOfTradeSession] <= 169))"
            db.Execute(sSQL)

            sSQL = "DELETE FROM [Exchanges] WHERE [Country]+[Name] NOT IN (SELECT [Country]+[Name] FROM [ExchangeInfo])"
            db.Execute(sSQL)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' converts exchangeinfo db file TO PR3E VERSION 
    Public Sub ConvertExchangeInfoDB2008PR3CTo2008PR3E(ByVal db As dao.Database)
        Dim sSQL As String
        Dim sNativeInfo As String = String.Empty

        Try
            sSQL = "DELETE FROM [Holidays] WHERE [FenveLio] = True OR ([Country] = 'US' AND ([Exchange] = '*' OR [Exchange] IN (SELECT [Name] As [Exchange] FROM [ExchangeInfo] WHERE [Country]='US' AND [FenveLio]=True)))"
            db.Execute(sSQL)

            ' Same three-step order as the previous conversion, with different index ranges for
            ' the US ExchangeInfo rows.
            sSQL = "DELETE FROM [ExchangeInfo] WHERE [Country] = 'US' AND (([IndexOfTradeSession] >= 5 AND [IndexOfTradeSession] <= 54) OR ([IndexOfTradeSession] >= 119 AND [IndexOfTradeSession] <= 152))"
            db.Execute(sSQL)

            sSQL = "DELETE FROM [Exchanges] WHERE [Country]+[Name] NOT IN (SELECT [Country]+[Name] FROM [ExchangeInfo])"
            db.Execute(sSQL)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Function DAOAddFieldPriceModifier(ByVal oDB As dao.Database) As Boolean
        Dim rs As dao.Recordset

        ' Returns False without changes when the column already exists. Otherwise it creates the
        ' column, sets every row to 1, stamps the PR2D version and returns True.
        If DAOFieldExists(oDB, "ExchangeInfo", "PriceModifier") Then
            Return False
        End If

        CreateDBField(oDB.TableDefs("ExchangeInfo"), "PriceModifier", dao.DataTypeEnum.dbDouble, False, 1)

        rs = oDB.OpenRecordset("ExchangeInfo", dao.RecordsetTypeEnum.dbOpenTable)
        Try
            ' For an empty table the recordset starts at EOF, so no row is edited.
            Do While Not (rs.EOF Or rs.BOF)
                rs.Edit()
                rs.Fields("PriceModifier").Value = 1
                rs.Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try

        'Set the version field
        SetVersionNumber(oDB, DBExInfoVersion2008PR2D)

        Return True
    End Function

    ''' <summary>
    ''' Duplicate the NASDAQ_ALL holidays, for all US exchanges that has the type of Futures|Commodity.
    ''' </summary>
    Private Sub DuplicateHolidaysForFutures()
        Dim sSQL As String

        'Get Nasdaq holidays
        sSQL = "SELECT * FROM [Holidays] WHERE [Exchange]='NASDAQ_ALL'"
        ' Every holiday row stored for NASDAQ_ALL is read once and then copied to each matching
        ' exchange.
        Dim dt As DataTable = gdbExchanges.GetDataTable(sSQL, "ExchangeInfo")
        Try
            ' The US exchanges whose Type contains "future" or "commod", except FOREX, receive the
            ' copied holidays.
            sSQL = "SELECT * FROM [ExchangeInfo] WHERE [Country]='US' AND ([Type] LIKE '%future%' OR [Type] LIKE '%commod%') AND [Name] <> 'FOREX'"
            Using dtEx As DataTable = gdbExchanges.GetDataTable(sSQL, "Holidays")
                For Each drEx As DataRow In dtEx.Rows
                    Dim dtStart As DateTime
                    Dim dtStartUS As DateTime
                    Dim dtStartEx As DateTime
                    Dim dtEnd As DateTime
                    Dim dtEndUS As DateTime
                    Dim dtEndEx As DateTime

                    'Delete the exchange holidays
                    sSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='US' AND [Exchange]='{0}'", SQLFixup(drEx.Item("Name").ToString))
                    ' Existing holidays of the exchange are deleted first, so a repeated run
                    ' replaces them rather than adding duplicates.
                    gdbExchanges.ExecuteNonQuery(sSQL)

                    'In US time
                    For Each drNasdaq As DataRow In dt.Rows
                        'Start time
                        dtStart = CType(drNasdaq.Item("Start Time"), Date)
                        ' Each UTC time is turned into Eastern wall-clock time. Then it is treated
                        ' as a time in the exchange's zone and converted back to UTC for storage.
                        dtStartUS = goTZManager.ConvertDateFromUTC(dtStart, enuNSTimeZone.enuTZEastern, False)
                        dtStartEx = goTZManager.ConvertDate(dtStartUS, enuNSTimeZone.enuTZEastern, CType(drEx.Item("TimeZoneId"), enuNSTimeZone), False)
                        dtStart = goTZManager.ConvertDateToUTC(dtStartUS, CType(drEx.Item("TimeZoneId"), enuNSTimeZone), False)

                        'End time
                        dtEnd = CType(drNasdaq.Item("End Time"), Date)
                        dtEndUS = goTZManager.ConvertDateFromUTC(dtEnd, enuNSTimeZone.enuTZEastern, False)
                        dtEndEx = goTZManager.ConvertDate(dtEndUS, enuNSTimeZone.enuTZEastern, CType(drEx.Item("TimeZoneId"), enuNSTimeZone), False)
                        dtEnd = goTZManager.ConvertDateToUTC(dtEndUS, CType(drEx.Item("TimeZoneId"), enuNSTimeZone), False)

                        ' The inserted rows store -1, which Jet reads as True, in FenveLio. The
                        ' times are written in US date format.
                        sSQL = String.Format("INSERT INTO [Holidays] ([Country],[Exchange],[Start Time],[End Time],[FenveLio]) VALUES('{0}','{1}','{2}','{3}',-1)", _
                                SQLFixup(drEx.Item("Country").ToString), SQLFixup(drEx.Item("Name").ToString), DateFormatToUS(dtStart), DateFormatToUS(dtEnd))
                        gdbExchanges.ExecuteNonQuery(sSQL)
                    Next
                Next
            End Using
        Finally
            dt.Dispose()
        End Try
    End Sub
#End Region

End Class
