Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports System.Threading
Imports System.Globalization
Imports System.Data.OleDb

Imports EldeLin
Imports EldeLin.mdlDataUtility

Imports OSUtility
Imports OSUtility.modUtility

Partial Public Class CClientDatabase
    Implements IDisposable

    Const DBU_SCRIPT_HEADER As String = "Operation|Table|Column|Data Type|Length|Modifier"
    Public Shared macFieldSeps As Char() = ":".ToCharArray
    Public Shared macLineSeps As Char() = "|".ToCharArray

    Dim moVersion_1 As System.Version = New System.Version("2006.1")
    Dim moVersion_2 As System.Version = New System.Version("2006.2")
    Dim moVersion_3 As System.Version = New System.Version("2006.3")
    Dim moVersion_4 As System.Version = New System.Version("2006.4")
    Dim moVersion_5 As System.Version = New System.Version("2006.5")
    Dim moVersion_6 As System.Version = New System.Version("2006.6")
    Dim moVersion_7 As System.Version = New System.Version("2006.7")
    Dim moVersion_8 As System.Version = New System.Version("2008.1")
    Dim moVersion_9 As System.Version = New System.Version("2010.1")
    Dim moVersion_10 As System.Version = New System.Version("2010.2")
    Dim moVersion_11 As System.Version = New System.Version("2010.3")
    Dim moVersion_12 As System.Version = New System.Version("2010.4")
    Dim moVersion_12B As System.Version = New System.Version("2010.5")
    Dim moVersion_14 As System.Version = New System.Version("2011.1")
    Dim moVersion_15 As System.Version = New System.Version("2011.2")
    Dim moVersion_16 As System.Version = New System.Version("2013.1")
    Dim moVersion_17 As System.Version = New System.Version("2014.1")
    Dim moVersion_18 As System.Version = New System.Version("2014.2")
    Dim moVersion_19 As System.Version = New System.Version("2014.3")
    Dim moVersion_20 As System.Version = New System.Version("2015.1")
    Dim moVersion_21 As System.Version = New System.Version("2015.2")
    Dim moVersion_22 As System.Version = New System.Version("2017.1")
    Dim moVersion_23 As System.Version = New System.Version("2019.1")
    Dim moVersion_24 As System.Version = New System.Version("2019.2")
    Dim moVersion_25 As System.Version = New System.Version("2019.3")
    Dim moVersion_26 As System.Version = New System.Version("2019.4")
    Dim moVersion_27 As System.Version = New System.Version("2019.5")
    Dim moVersion_28 As System.Version = New System.Version("2021.1")
    Dim moVersion_29 As System.Version = New System.Version("2021.2")

    'Updateable versions
    Shared moVersionDBU As System.Version = New System.Version("2005.1")
    Shared moVersionSQL As System.Version = New System.Version("2006.1")
    Shared moVersionGenericUpdate As New System.Version("2010.1")

    'Update Required Versions
    Dim moOSVersion_1 As System.Version = New System.Version("2006.1")

    Dim msCountry As String
    Dim mbSymbols As Boolean
    Dim moDBUpd As CADOConnection
    Dim moDBDAOUpd As DAO.Database
    Dim mrsSymbolsUpd As DAO.Recordset

    Dim mdLastHistDate As Date
    Dim mbSetForPartialDownload As Boolean

    Dim mdtSymbols As DataTable
    Dim moIni As CIni

    Private Shared mdelStatus As modPrilaVikStorage.DelegateStatus
    Dim mnFundsGroups As enuFundsGroups

    Dim moDBVersion As System.Version
    Dim moOSVersion As System.Version

    Dim mbObjectsReleased As Boolean
    Friend mbDeferLoadDone As Boolean

#Region " Initialize / Open "
    Public Sub New(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDbPath As String, ByVal bSymbols As Boolean)

        msCountry = sCountry
        mnType = nType
        msDbPath = sDbPath
        ' useUserOverride False ignores the user's regional overrides, so formatting with this
        ' culture stays fixed on every machine.
        moUSCulture = New CultureInfo("EN-US", False)
        mbSymbols = bSymbols
        ' All means no letter-range split, so GetFilteredSymbolList uses the loaded symbol table.
        mnFundsGroups = enuFundsGroups.All

        ' Go open the database and retrieve the symbol list
        Open(False)

    End Sub
    Public Sub New(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sDbPath As String, ByVal bSymbols As Boolean, ByVal bDeferOpenObjects As Boolean)

        msCountry = sCountry
        mnType = nType
        msDbPath = sDbPath
        moUSCulture = New CultureInfo("EN-US", False)
        mbSymbols = bSymbols
        mnFundsGroups = enuFundsGroups.All

        ' Go open the database and retrieve the symbol list
        Open(bDeferOpenObjects)

    End Sub
    Public Sub Open()
        Open(False)
    End Sub
    ''' <summary>
    ''' Opens both the databases and the symbols in the database
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open(ByVal bDefer As Boolean)

        ' The connections are opened first, then CheckVersion, then the symbol objects, so objects
        ' load only after the version check has run against the open databases.
        OpenDatabases()

        CheckVersion()

        ' With bDefer the symbol table loads on a thread-pool thread and Open returns before
        ' mdtSymbols is filled. Readers must go through SymbolsTable or CheckSymbolObjects, which
        ' wait for it.
        If bDefer Then
            OpenObjectsDeferred()
        Else
            ' The flag is set even when loading is skipped, so it means no load is still pending
            ' rather than that the symbol table exists.
            If Not mbObjectsReleased Then OpenObjects(False)
            mbDeferLoadDone = True
        End If

    End Sub
    ''' <summary>
    ''' 3MAR2011: Telling thread to go get symbol lists and datatables from database and open standby
    ''' * Used to be OpenViaUNC when we allowed direct mapped network paths
    ''' * In all other cases this is the path we chose to open our databases after opening a thread.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OpenObjectsDeferred()

        Threading.ThreadPool.QueueUserWorkItem(AddressOf OpenObjectsDoIt)

    End Sub
    Private Sub OpenObjectsDoIt(ByVal oState As Object)
        ' mbObjectsReleased is checked when the work item runs, not when it is queued. A release
        ' in between skips the load but still marks it done.
        If Not mbObjectsReleased Then OpenObjects(False)
        mbDeferLoadDone = True

    End Sub
    Public Sub OpenDatabases()

        ' Reopening closes the current handles first and waits for any deferred load, so
        ' mdtSymbols is not disposed while a pool thread is still filling it.
        If Not moDB Is Nothing OrElse Not moIni Is Nothing OrElse Not moDBDAO Is Nothing Then
            CloseDatabases(True)
        End If

        ' Share Deny None lets the DAO handle opened below use the same file alongside this
        ' connection.
        moDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" & _
                                  "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" & _
                               "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                               "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" & _
                               "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;" & _
                               "Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msDbPath)

        moDB.Open()

        'Open DB as DAO for Update functions
        moDBDAO = goDBEngine.OpenDatabase(msDbPath, CType(False, Object), System.Reflection.Missing.Value, System.Reflection.Missing.Value)

        ' Load ini later
        moIni = New CIni(msDbPath, "Ini")
        ' Only these two settings are cached in fields for the life of the open. Every other
        ' setting property reads or writes moIni on each access.
        mbSetForPartialDownload = moIni.LoadData("DBInfo", "PartialBatchDownload", False)

        mdLastHistDate = moIni.LoadData("DBInfo", "LastHistDate", #1/1/1900#)

    End Sub
    Private Sub CloseDatabases(ByVal bWaitOpenObjects As Boolean)
        If bWaitOpenObjects Then
            WaitOpenObjectsFinished()
        End If

        If Not mdtSymbols Is Nothing Then
            mdtSymbols.Dispose()
            mdtSymbols = Nothing
        End If

        If Not moDB Is Nothing Then
            moDB.Close()
            moDB = Nothing
        End If

        If Not moDBDAO Is Nothing Then
            moDBDAO.Close()
            moDBDAO = Nothing
        End If

        If Not moIni Is Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The delegates are Shared, so the last call sets them for every instance.
    ''' </summary>
    Sub InitializeStatus(ByVal delStatus As modPrilaVikStorage.DelegateStatus, ByVal delProgress As modPrilaVikStorage.DelegateProgress, _
                         ByVal delIsCancelled As modPrilaVikStorage.DelegateIsCancelled)
        mdelStatus = delStatus
        mdelProgress = delProgress
        mdelIsCancelled = delIsCancelled
    End Sub
    ReadOnly Property DBPath() As String
        Get
            Return msDbPath

        End Get
    End Property
    ReadOnly Property Settings() As CIni
        Get
            Return moIni

        End Get
    End Property
    ReadOnly Property SymbolsTable() As DataTable
        Get
            WaitOpenObjectsFinished()
            Return mdtSymbols

        End Get
    End Property

    Public ReadOnly Property DatabaseVersion() As System.Version
        Get
            Return moDBVersion

        End Get
    End Property
    WriteOnly Property FundsGroups() As enuFundsGroups
        Set(ByVal value As enuFundsGroups)
            mnFundsGroups = value

        End Set
    End Property
    ReadOnly Property OmniScanVersion() As System.Version
        Get
            Return moOSVersion

        End Get
    End Property

    ReadOnly Property IsOriginalDatabase() As Boolean
        Get
            ' This is true only when all three dates fall on the same day. An unsaved
            ' LastHistUpdateDate falls back to LastHistDate and so always matches.
            ' FundamentalsDate has no fallback: unsaved it is 1/1/1900, which matches only if
            ' LastHistDate is also 1/1/1900.
            Return (LastHistDate.Date = LastHistUpdateDate.Date AndAlso LastHistDate.Date = FundamentalsDate.Date)

        End Get
    End Property
    ReadOnly Property IsFullHistoryDatabase() As Boolean
        Get
            ' A database with no FullHistory entry is treated as full history.
            Return moIni.LoadData("DBInfo", "FullHistory", True)

        End Get
    End Property
    Property IsSetForPartialBatchDownload() As Boolean
        Get
            ' This is only applicable to a Stock Reference Database
            If mnType = enuSymbolType.enuSymbolTypeStock OrElse mnType = enuSymbolType.enuSymbolTypeFuture Then
                Return mbSetForPartialDownload
            Else
                Return False
            End If

        End Get
        Set(ByVal bValue As Boolean)
            moIni.SaveData("DBInfo", "PartialBatchDownload", bValue)
            mbSetForPartialDownload = bValue

        End Set
    End Property
    Property LanraFenListsRestored() As Boolean
        Get
            Return moIni.LoadData("DBInfo", "LanraFenListsRestored", False)

        End Get
        Set(ByVal bValue As Boolean)
            moIni.SaveData("DBInfo", "LanraFenListsRestored", bValue)

        End Set
    End Property

    Property LastHistDate() As Date
        Get
            ' This is the last date we have history data for.
            Return mdLastHistDate

        End Get
        Set(ByVal Value As Date)
            mdLastHistDate = Value
            moIni.SaveData("DBInfo", "LastHistDate", Value)

        End Set

    End Property
    Property LastCompleteDate() As Date
        Get
            ' This is the last date we have history data for.
            Dim dDate As Date = moIni.LoadData("DBInfo", "LastCompleteDate", #1/1/1900#)
            ' 1/1/1900 marks a value never saved, which then falls back to LastHistDate. Saving
            ' 1/1/1900 itself reads back as LastHistDate.
            If dDate = #1/1/1900# Then
                dDate = LastHistDate
            End If
            Return dDate

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "LastCompleteDate", Value)

        End Set

    End Property
    Property LastUpdatedDate() As Date
        Get
            ' This is the last date we updated our database
            Dim dDate As Date = moIni.LoadData("DBInfo", "LastUpdatedDate", #1/1/1900#)
            If dDate = #1/1/1900# Then
                dDate = LastHistDate
            End If
            Return dDate

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "LastUpdatedDate", Value)

        End Set

    End Property

    ''' <summary>
    ''' This reads the same key as SubscriptionsLastUpdated. This default property substitutes
    ''' LastHistDate when the key is unset, while SubscriptionsLastUpdated returns the raw 1/1/1900.
    ''' </summary>
    Default Property SubscriptionsLastUpdatedDate(ByVal bData As Boolean) As Date
        Get
            Dim dDate As Date = moIni.LoadData("DBInfo", IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"), #1/1/1900#)
            If dDate = #1/1/1900# Then
                dDate = LastHistDate
            End If
            Return dDate

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"), Value)

        End Set
    End Property

    Property FundamentalsDate() As Date
        Get
            Return moIni.LoadData("DBInfo", "LastFundamentalCompleteDate", #1/1/1900#)

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "LastFundamentalCompleteDate", Value)

        End Set
    End Property

    Property FundamentalsLastUpdated() As Date
        Get
            Return moIni.LoadData("DBInfo", "FundamentalsLastUpdated", #1/1/1900#)

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "FundamentalsLastUpdated", Value)

        End Set
    End Property

    Property FundamentalsHistoryLastUpdated() As Date
        Get
            Return moIni.LoadData("DBInfo", "FundamentalsHistoryLastUpdated", #1/1/1900#)

        End Get
        Set(ByVal Value As Date)
            ' The Batch2 date has no setter of its own. It moves only here, in step with the main
            ' history date.
            moIni.SaveData("DBInfo", "FundamentalsHistoryLastUpdated", Value)
            moIni.SaveData("DBInfo", "FundamentalsHistoryLastUpdatedBatch2", Value)

        End Set
    End Property

    ReadOnly Property FundamentalsHistoryLastUpdatedBatch2() As Date
        Get
            Return moIni.LoadData("DBInfo", "FundamentalsHistoryLastUpdatedBatch2", #1/1/1900#)

        End Get
    End Property

    Property SubscriptionsDate(ByVal bData As Boolean) As Date
        Get
            Return moIni.LoadData("DBInfo", IIf(bData, "DataSubscriptionsDate", "SubscriptionsDate"), #1/1/1900#)

        End Get
        Set(ByVal dSubscriptionsDate As Date)
            moIni.SaveData("DBInfo", IIf(bData, "DataSubscriptionsDate", "SubscriptionsDate"), dSubscriptionsDate)

        End Set
    End Property

    Property SubscriptionsLastUpdated(ByVal bData As Boolean) As Date
        Get
            Return moIni.LoadData("DBInfo", IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"), #1/1/1900#)

        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            moIni.SaveData("DBInfo", IIf(bData, "DataSubscriptionsLastUpdated", "SubscriptionsLastUpdated"), dSubscriptionsLastUpdated)

        End Set
    End Property

    Property SubscriptionsLastUpdatedLocalTime() As Date
        Get
            ' When unset, this falls back to the non-data SubscriptionsLastUpdated without the
            ' LastHistDate substitution, so it can return 1/1/1900.
            Return moIni.LoadData("DBInfo", "SubscriptionsLastUpdatedLocalTime", SubscriptionsLastUpdated(False))

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "SubscriptionsLastUpdatedLocalTime", Value)

        End Set
    End Property

    ' Subscriptions MarketDate stored in the db for this subscription specific to the Type of data we downloaded
    Property SubscriptionDate(ByVal sSubscription As String) As Date
        Get
            ' Each subscription name is its own section, so different subscriptions never share a
            ' MarketDate.
            Return moIni.LoadData(sSubscription, "MarketDate", #1/1/1900#)

        End Get
        Set(ByVal dSubscriptionsDate As Date)
            moIni.SaveData(sSubscription, "MarketDate", dSubscriptionsDate)

        End Set
    End Property

    ' Subscriptions LastUpdated stored in the db for this subscription specific to the Type of data we downloaded
    Property SubscriptionLastUpdated(ByVal sSubscription As String) As Date
        Get
            Return moIni.LoadData(sSubscription, "LastUpdated", #1/1/1900#)

        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            moIni.SaveData(sSubscription, "LastUpdated", dSubscriptionsLastUpdated)

        End Set
    End Property

    ' Once we download the universe of symbols the first time (initially the universe keeps
    ' updating it's LastHistDate as we run the updates during the day) we will set this to 
    ' a fixed date and begin to pull the history for each symbol to this date rather than the 
    ' current LastHistDate that the universe is updated to keep pace with historic pricing data,
    ' but doesn't yet have history pricing data.
    ' This is necessary due to timeliness of our pricing updates.
    ' If someone is on the ball and runs their universe update every minute (maybe twice a day)
    ' then we get the fastest data we have.
    ' However, since we now can run updates any time during the day and catch up on history price
    ' data that we get later in the day (like 5pm EDT), then we are better at getting every single 
    ' price update.
    ' However, since a user is free to update as often as they like during the day, we will have some
    ' symbols updated later in the day that don't have the most recent 'current day' update.
    ' So, what we do is set this date once the universe has been downloaded initially so that the universe
    ' and the history prices are pulled in and have completed a successful run with as many fields as possible.
    ' This also allows us to do fills from good data. We know every symbol should have a certain amount of data
    ' filled in for it.
    Property LastHistUpdateDate() As Date
        Get
            ' This is the last date we started to do updates to in order to eventually catch
            ' all the history price updates for all symbols since the universe update can 
            ' run throughout the day as their last date changes
            Dim dDate As Date = moIni.LoadData("DBInfo", "LastHistUpdateDate", #1/1/1900#)
            If dDate = #1/1/1900# Then
                dDate = LastHistDate
            End If
            Return dDate

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("DBInfo", "LastHistUpdateDate", Value)

        End Set

    End Property
    Property JustSetForPartialDownload() As Boolean
        Get
            Return moIni.LoadData("DBInfo", "JustSetForPartialDownload", False)

        End Get
        Set(ByVal Value As Boolean)
            moIni.SaveData("DBInfo", "JustSetForPartialDownload", Value)

        End Set

    End Property
    Property IsEntitledForOmniScan(ByVal sProduct As String) As Boolean
        Get
            ' A product with no entry reads as not entitled.
            Return moIni.LoadData("Entitlements", sProduct, False)

        End Get
        Set(ByVal bEntitled As Boolean)
            moIni.SaveData("Entitlements", sProduct, bEntitled)

        End Set

    End Property
    Property LastOmniScanEntitledDate() As Date
        Get
            Dim dDate As Date = moIni.LoadData("Entitlements", "LastOmniScanEntitled", #1/1/1900#)
            If dDate = #1/1/1900# Then
                dDate = LastHistDate
            End If
            Return dDate

        End Get
        Set(ByVal Value As Date)
            moIni.SaveData("Entitlements", "LastOmniScanEntitled", Value)

        End Set

    End Property
#End Region

#Region " Public Functions "
    ''' <summary>
    ''' Fills atSymbols with active symbols of nType and returns the count in nNumSymbols. With
    ''' bETFFilter, only fund-class rows are kept. A negative nFamilyID or nCategoryID means any
    ''' family or category.
    ''' </summary>
    Public Sub GetFilteredSymbolList(ByVal nType As enuSymbolType, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
        Dim nRowIndex As Integer
        Dim dt As DataTable
        Dim sSQL As String
        Dim nClassification As enuSymbolClass
        Dim nFam, nCat As Integer

        ' If CheckSymbolObjects returns False, the count stays 0 and atSymbols keeps whatever
        ' array the caller passed in.
        nNumSymbols = 0

        ' Check to see if we have opened this database with a fund group filter
        If mnFundsGroups = enuFundsGroups.AL Then
            ' The first letter decides the half. Symbols starting with L go to the AL group, and
            ' those starting with M onward go to MZ.
            sSQL = "SELECT * FROM Symbols WHERE Left([symbol],1)<=""L"" Order By Symbol ASC"
        ElseIf mnFundsGroups = enuFundsGroups.MZ Then
            sSQL = "SELECT * FROM Symbols WHERE Left([symbol],1)>""L"" Order By Symbol ASC"
        End If

        ' The letter-split path queries the database directly instead of the loaded table. It
        ' fills only identity and date fields, and applies no ETF, family or category filter.
        If mnFundsGroups <> enuFundsGroups.All Then

            dt = moDB.GetDataTable(sSQL, "Symbols")
            ' An empty result gives a zero-length array. Rejected rows reuse the same slot,
            ' because the type is written before the filter and nNumSymbols only advances on a
            ' match.
            ReDim atSymbols(dt.Rows.Count - 1)
            For nRowIndex = 0 To dt.Rows.Count - 1
                atSymbols(nNumSymbols).tSymbol.nType = CInt(dt.Rows(nRowIndex).Item("Type"))
                If atSymbols(nNumSymbols).tSymbol.nType = nType AndAlso CStr(dt.Rows(nRowIndex).Item("Status")) = "A" Then
                    atSymbols(nNumSymbols).tSymbol.sSymbol = dt.Rows(nRowIndex).Item("Symbol")
                    atSymbols(nNumSymbols).tSymbol.sCountry = dt.Rows(nRowIndex).Item("Country")
                    atSymbols(nNumSymbols).tSymbol.sName = dt.Rows(nRowIndex).Item("Name")
                    atSymbols(nNumSymbols).tSymbol.sExchange = dt.Rows(nRowIndex).Item("Exchange")
                    ' A null StartDate or EndDate becomes 1/1/1900.
                    atSymbols(nNumSymbols).dStartDate = CDate(ScreenForNull(dt.Rows(nRowIndex).Item("StartDate"), #1/1/1900#))
                    atSymbols(nNumSymbols).dEndDate = CDate(ScreenForNull(dt.Rows(nRowIndex).Item("EndDate"), #1/1/1900#))

                    nNumSymbols += 1
                End If
            Next nRowIndex
            ' The array is trimmed to the matches. With no match it becomes zero-length, since the
            ' bound is -1.
            If nNumSymbols <> dt.Rows.Count Then ReDim Preserve atSymbols(nNumSymbols - 1)

        ElseIf CheckSymbolObjects() Then

            ' Call CheckSymbolObjects, waiting for the symbols datatable to load
            ReDim atSymbols(mdtSymbols.Rows.Count - 1)
            For nRowIndex = 0 To mdtSymbols.Rows.Count - 1
                atSymbols(nNumSymbols).tSymbol.nType = CInt(mdtSymbols.Rows(nRowIndex).Item("Type"))

                If atSymbols(nNumSymbols).tSymbol.nType = nType AndAlso CStr(mdtSymbols.Rows(nRowIndex).Item("Status")) = "A" Then
                    ' Classification, family and category are read only for stock databases. For
                    ' other types these locals keep their initial values for every row.
                    If mnType = enuSymbolType.enuSymbolTypeStock Then
                        nClassification = CType(ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("OmniDataClass"), enuSymbolClass.enuDefault), EldeLin.enuSymbolClass)
                        nFam = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("FamilyID"), 0)
                        nCat = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("CategoryID"), 0)
                    End If

                    ' Without bETFFilter, every active row of the requested type is taken.
                    If bETFFilter = False OrElse (nClassification = enuSymbolClass.enuETF AndAlso
                            (nFamilyID < 0 OrElse nFam = nFamilyID) AndAlso (nCategoryID < 0 OrElse nCat = nCategoryID)) Then

                        atSymbols(nNumSymbols).tSymbol.sSymbol = mdtSymbols.Rows(nRowIndex).Item("Symbol")
                        atSymbols(nNumSymbols).tSymbol.sCountry = mdtSymbols.Rows(nRowIndex).Item("Country")
                        atSymbols(nNumSymbols).tSymbol.sName = mdtSymbols.Rows(nRowIndex).Item("Name")
                        atSymbols(nNumSymbols).tSymbol.sExchange = mdtSymbols.Rows(nRowIndex).Item("Exchange")
                        atSymbols(nNumSymbols).dStartDate = CDate(ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("StartDate"), #1/1/1900#))
                        atSymbols(nNumSymbols).dEndDate = CDate(ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("EndDate"), #1/1/1900#))
                        ' A null Close or Volume becomes 0.
                        atSymbols(nNumSymbols).tLastBar.fClose = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("Close"), 0.0)
                        atSymbols(nNumSymbols).tLastBar.fVolume = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("Volume"), 0.0)
                        If mnType = enuSymbolType.enuSymbolTypeStock Then
                            atSymbols(nNumSymbols).sInverseSymbol = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("InverseSymbol"), "")
                            atSymbols(nNumSymbols).fBeta = ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("B36M"), 0.0)

                            '-----------------------------------------------------------------------------------------------------------------------
                            '   24SEP2010:  A "Optionable" symbol means the underlying stock has options
                            ' Changes were made to the omnidata cleanup script and the scanner so that a symbol can have options and still be considered active,
                            '   so the "Optionable symbol" Status was added as a new status.  Therefore, the inverse symbol technique of iterating through the symbol
                            '   list may fail in the following two cases:
                            '       (1) a symbol with options may not have any items in newslettters, even though it must have been active in the past because it used to
                            '               be one of the big five symbols without a class 7 inverse.  The reason it may not have any newsletter items is that improperly formatted price
                            '               data in the past may have caused the omnidata cleanup script to report the inactive, forcing existing newsletter items to be deleted.
                            '               However, the software did not report the corresponding custom field that would normally be updated every time the cleanup script runs to report
                            '               the revised status of a symbol.  In short, we may not see such a symbol in the list of inactive symbols that is received from the cleanup script.
                            '       (2) A symbol may have a class 7 inverse (i.e optionable but not directly tradable) and yet have active options.  This may occur if (1) happened to a
                            '               symbol with options in the past, where items were deleted in the newsletter, but then that symbol is removed from the active list of symbols.  Thus,
                            '               when the next round of data updates is run after that, it will not appear anywhere (not as active, inactive, or a class 7 inverse), even though
                            '               it really is still optionable.  If we rely solely on the inverse symbol technique for the big five symbols, a symbol like this would be treated as inactive,
                            '               which would delete the historical items already in the newsletter, which would result in the symbol's disappearance from the newsletter display.
                            '-----------------------------------------------------------------------------------------------------------------------
                            ' Code wants the Optionable flag, but to GetFilteredSymbolList we want to know if it's Optionable.
                            atSymbols(nNumSymbols).tSymbol.bOptionable = CStr(ScreenForNull(mdtSymbols.Rows(nRowIndex).Item("Optionable"), "")) = "OP"
                        End If
                        nNumSymbols += 1
                    End If
                End If
            Next nRowIndex
            If nNumSymbols <> mdtSymbols.Rows.Count Then ReDim Preserve atSymbols(nNumSymbols - 1)

        End If

    End Sub
    Public Function GetDataReader(ByVal sSQL As String) As System.Data.Common.DbDataReader
        Return moDB.GetDataReader(sSQL)
    End Function
    Public Function GetDataReaderEx(ByVal sSQL As String) As System.Data.Common.DbDataReader
        Return moDB.GetDataReaderEx(sSQL)
    End Function

    Private mdLastDBReOpen As Date
    Public Function ExecuteScalar(ByVal sSQL As String) As Object

        ' Keeping an eye on db connection closure
        If Now.Subtract(mdLastDBReOpen).TotalMinutes > 5 Then
            mdLastDBReOpen = Now
            moDB.Close()
            moDB.Open()
        End If

        Return moDB.ExecuteScalar(sSQL)

    End Function
    Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer

        ' Keeping an eye on db connection closure
        If Now.Subtract(mdLastDBReOpen).TotalMinutes > 5 Then
            mdLastDBReOpen = Now
            moDB.Close()
            moDB.Open()
        End If

        Return moDB.ExecuteNonQuery(sSQL)

    End Function
    ''' <summary>
    ''' This runs through the DAO handle, not the ADO connection, and returns the row count DAO
    ''' reports for this statement.
    ''' </summary>
    Public Function Execute(ByVal sSQL As String) As Integer
        moDBDAO.Execute(sSQL, System.Reflection.Missing.Value)
        Return moDBDAO.RecordsAffected
    End Function
    Public Function FieldExists(ByVal sField As String) As Boolean
        ' Only the Symbols table is checked.
        Return moDB.FieldExists("Symbols", sField)
    End Function
    Public Function TableExists(ByVal sTable As String) As Boolean
        ' ADO is checked first and DAO is the fallback. With both closed the answer is False.
        If Not moDB Is Nothing Then
            Return moDB.TableExists(sTable)
        ElseIf Not moDBDAO Is Nothing Then
            Return modDBUtils.DAOTableExists(moDBDAO, sTable)
        Else
            Return False
        End If
    End Function
    Public Overloads Sub GetSymbolList(ByVal sFilter As String, ByVal bUserList As Boolean, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
        Dim sSQL As String

        ' Only run query for stock databases.
        If mnType = enuSymbolType.enuSymbolTypeStock Then
            ' Both stock queries return the same columns. The user-list form only qualifies Symbol
            ' and Country with the table name.
            If bUserList Then
                sSQL = "SELECT Symbols.Symbol, Symbols.Country, Name, Type, Exchange, Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubgroup FROM [Symbols]"
            Else
                sSQL = "SELECT Symbol, Country, Name, Type, Exchange, Classification, OmniDataClass, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubgroup FROM [Symbols]"
            End If
        Else
            sSQL = "SELECT Symbol, Country, Name, Type, Exchange FROM [Symbols]"
        End If

        ' Under Option Strict Off a nonzero length counts as True. sFilter must not be Nothing.
        If sFilter.Length Then
            ' The filter is inserted as written inside parentheses, so its own OR clauses stay
            ' grouped when the Status test is added with AND.
            sSQL = sSQL & " WHERE (" & sFilter & ")"

            If bActiveOnly Then
                sSQL = sSQL & " AND (Status='A')"

            End If
        Else
            If bActiveOnly Then
                sSQL = sSQL & " WHERE (Status='A')"

            End If
        End If

        GetSymbolListFullSQL(sSQL, atSymbols, nNumSymbols)

    End Sub
#End Region

End Class
