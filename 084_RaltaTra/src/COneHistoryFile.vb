Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility


Partial Public Class COneHistoryFile
    Implements IDisposable


#Region "Private Constants"

    ''' <summary>
    ''' MAX_CONSUMED_MEMORY is in megabytes; MAX_MEMORY_FILE_SIZE and CHUNK_SIZE are in bytes.
    ''' </summary>
    Private Const BYTES_PER_MB As Long = 1024 * 1024
    Private Const MAX_CONSUMED_MEMORY As Long = 800
    Private Const MAX_MEMORY_FILE_SIZE As Long = 100 * BYTES_PER_MB
    Private Const CHUNK_SIZE As Integer = 1024 * 1024


#End Region

#Region " Structures "

    Partial Public Structure TypeOneFileHeader
        ''' <summary>
        ''' On-disk header: 22 bytes, in this order: Int16 version, Int32 bar limit, Int32 symbol
        ''' count, Double end date, Int32 corrupted flag. Symbol records start right after it, so
        ''' FromBinary, ToBinary and Size must always change together.
        ''' </summary>
        Public nVersion As Short
        Public nMaxNumBars As Integer
        Public nNumSymbols As Integer
        Public dEndDate As Date
        Public nCorrupted As enuCorruptedData

        Public Sub New(ByVal nVersion As Short, ByVal nMaxNumBars As Integer)
            Me.nVersion = nVersion
            Me.nMaxNumBars = nMaxNumBars
        End Sub

        ''' <summary>
        ''' Reads the five fields in the order listed above. ToBinary writes them in the same order.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As BinaryReader)

            Dim s As String = String.Empty

            Try

                nVersion = oBin.ReadInt16
                nMaxNumBars = oBin.ReadInt32
                nNumSymbols = oBin.ReadInt32
                ' Dates are stored as OLE Automation doubles.
                dEndDate = Date.FromOADate(oBin.ReadDouble())
                nCorrupted = oBin.ReadInt32()

            Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

        End Sub

        Public Sub ToBinary(ByVal oBin As BinaryWriter)

            Dim s As String = String.Empty

            Try

                oBin.Write(Me.nVersion)
                oBin.Write(Me.nMaxNumBars)
                oBin.Write(Me.nNumSymbols)
                oBin.Write(Me.dEndDate.ToOADate)
                oBin.Write(Convert.ToInt32(Me.nCorrupted))

            Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                EldeLin.modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

        End Sub

        Public Shared Function Size() As Integer

            Dim s As String = String.Empty

            Try

                ' 2 + 3 × 4 + 8 = 22 bytes. Every symbol and bar offset in the file is computed
                ' from this value, so it must match the bytes ToBinary writes.
                Return 1 * Len(CType(Nothing, Short)) + 3 * Len(CType(Nothing, Integer)) + _
                        1 * Len(CType(Nothing, Double))

            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

        End Function

    End Structure

#End Region

#Region "Delegates and Events"

    Public Delegate Sub DelegateProgress(ByVal nProgress As Integer)
    Public Delegate Sub DelegateStatus(ByVal sStatus As String)

    Public Event StatusMessage(ByVal sStatus As String)
    Public Event PercentDone(ByVal nPercent As Integer)

#End Region

#Region " Constants "

    ''' <summary>
    ''' Files below version 3 are deleted by CheckVersion. Files below version 5 are treated as
    ''' corrupted and repaired on load.
    ''' </summary>
    Private Const ONEFILE_VERSION_1 As Short = 1
    Private Const ONEFILE_VERSION_2 As Short = 2
    Private Const ONEFILE_VERSION_3 As Short = 3
    Private Const ONEFILE_VERSION_4 As Short = 4
    Private Const ONEFILE_VERSION_5 As Short = 5
    Private Const CURRENT_VERSION As Short = ONEFILE_VERSION_5

    ''' <summary>
    ''' Space, the padding character of the fixed-width symbol fields.
    ''' </summary>
    Private Shared TRIM_CHAR() As Char = " ".ToCharArray

#End Region

#Region " Fields "

    Private msFileName As String
    Private msCountry As String
    Private mnSymbolType As enuSymbolType
    Private mnMaxNumBars As Integer
    Private mdEndDate As Date

    ' Status
    Private mbInitialized As Boolean
    Private mbLoadOnDemand As Boolean

    ' Status and cancel handlers
    Private mdelProgress As DelegateProgress
    Private mdelStatus As DelegateStatus
    Private mdelEnableCancel As DelegateEnableCancel
    Private mdelIsCancelled As DelegateIsCancelled

    Private mbStatusEnabled As Boolean
    Private mbCancelEnabled As Boolean
    Private mbUserStatus As Boolean
    Private mbUserCancel As Boolean

    Private mbFileLoaded As Boolean          ' True if all the Symbols Info and Prices are in memory (Save file needed)
    Private mbSymbolsLoaded As Boolean       ' True if Symbol Info only was loaded (Applies 2 ways: Symbol info and prices, or symbol info only)
    Private mbDataLoaded As Boolean          ' True if there is anything loaded in memory
    Private mbDBUpdLoaded As Boolean
    Private mbDBUpdExists As Boolean
    Private mbUpdInProgress As Boolean

    Private mbUserAbort As Boolean

    ' Variables for the symbols and prices data
    Private mListData As SortedList

    Private moStatusForm As frmBatchDownload

    Private msListSQL As String
    Private mafOpenInt() As Single

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' The cache of sCountry's nSymbolType history under sPath, nMaxNumBars bars a symbol.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nMaxNumBars As Integer)
        CommonConstruct(sPath, sCountry, nSymbolType, nMaxNumBars)
    End Sub

    ''' <summary>
    ''' Creates the country folder and stores the settings. If the existing cache was built with a
    ''' different bar limit, it is moved aside here.
    ''' </summary>
    Public Sub CommonConstruct(ByVal sPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nMaxNumBars As Integer)

        Dim s As String = String.Empty

        Try

            Dim sFullPath As String = sPath & "\" & sCountry

            If Not Directory.Exists(sFullPath) Then
                Directory.CreateDirectory(sFullPath)
            End If

            ' Only these three symbol types are listed for the cache.
            msListSQL = String.Format("[Type] IN ({0},{1},{2})", 1, 2, 3)
            msFileName = sFullPath & "\" & GetCacheFileName(nSymbolType)
            msCountry = sCountry
            mnSymbolType = nSymbolType
            mnMaxNumBars = nMaxNumBars
            mdEndDate = #1/1/1900#
            mbStatusEnabled = True
            mbCancelEnabled = True

            ' One zero array of 2 × nMaxNumBars + 1 entries, shared by every full-history
            ' LoadHistory call.
            ReDim mafOpenInt(2 * nMaxNumBars)

            CheckFileHeader()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim s As String = String.Empty

        Try

            Unload()

            If moStatusForm IsNot Nothing Then
                moStatusForm.Dispose()
            End If

            GC.SuppressFinalize(Me)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub


    Public Shared Function GetCacheFileName(ByVal nSymbolType As enuSymbolType) As String

        Dim sFilePath As String

        Dim s As String = String.Empty

        Try

            sFilePath = SymbolTypeToList(nSymbolType) & ".osd"

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

        Return sFilePath


    End Function

    Public Property StatusEnabled() As Boolean
        Get
            Dim bEnabled As Boolean

            Dim s As String = String.Empty

            Try

                bEnabled = mbStatusEnabled

            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

            Return bEnabled

        End Get
        Set(rhs As Boolean)

            mbStatusEnabled = rhs

        End Set
    End Property

    Public Property CancelEnabled() As Boolean
        Get
            Dim bEnabled As Boolean

            Dim s As String = String.Empty

            Try

                bEnabled = mbCancelEnabled

            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

            Return bEnabled

        End Get
        Set(rhs As Boolean)

            mbCancelEnabled = rhs

        End Set
    End Property


    Public Property MaxNumBars() As Integer
        Get
            Dim nMaxNumBars As Integer

            Dim s As String = String.Empty

            Try

                nMaxNumBars = mnMaxNumBars

            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

            Return nMaxNumBars

        End Get
        Set(nMaxNumBars As Integer)

            mnMaxNumBars = nMaxNumBars
            ReDim mafOpenInt(2 * nMaxNumBars)

            ' A new limit changes every slot size, so a file built with the old limit is moved to
            ' "_bak" at once.
            CheckFileHeader()

        End Set
    End Property

    Public Function EndDate() As Date
        ' Returns the last date in the file
        Dim dEndDate As Date

        Dim oHdr As TypeOneFileHeader

        Dim s As String = String.Empty

        Try

            If mbFileLoaded Then
                dEndDate = mdEndDate
                Return dEndDate
            End If

            ' Otherwise check what file has saved
            If Not File.Exists(msFileName) Then
                dEndDate = #1/1/1900#
                Return dEndDate
            End If

            Dim oStream As Stream
            Dim oBinary As BinaryReader

            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.Read)
            oBinary = New BinaryReader(oStream)

            Try

                oHdr.FromBinary(oBinary)

                oBinary.Close()

                dEndDate = oHdr.dEndDate

            Catch oEx As Exception
                Dim sFileName As String
                oBinary.Close()

                ' An unreadable header moves the file to "_err", so the next build replaces it.
                sFileName = msFileName & "_err"
                modAppUtils.RenameFile(msFileName, sFileName, 5)

                Throw New ApplicationException(oEx.Message, oEx)
            End Try

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

        Return dEndDate

    End Function


    Public Sub Initialize(ByVal bLoadOnDemand As Boolean)
        ' Perform all the initialization necessary
        ' If bLoadOnDemand is True it will prevent automatic loading/checking when
        ' the calls to the database are made List, Sym, Data

        Dim s As String = String.Empty

        Try

            ' When the instance is already initialized, Terminate clears the callbacks set by
            ' InitializeStatus. On re-initialization, InitializeStatus must therefore be called
            ' again afterwards.
            Terminate() ' Unload any memory allocations

            ' Status and Progress call these delegates only when mbUserStatus is True, so pointing
            ' them at those same methods does not recurse.
            If Not mbUserStatus Then
                ' Define callbacks for status update
                mdelProgress = AddressOf Progress
                mdelStatus = AddressOf Status
            End If

            ' Runs before any load, so files older than version 3 are deleted first.
            CheckVersion()
            mbLoadOnDemand = bLoadOnDemand

            If Not mbLoadOnDemand Then
                CheckFile()
            End If

            mbInitialized = True

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub Terminate()
        ' Unload data that can be reloaded

        Dim s As String = String.Empty

        Try

            If Not mbInitialized Then Exit Sub

            ResetUserStatus()
            Dispose()

            mbInitialized = False

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub InitializeStatus(ByVal delStatus As DelegateStatus, ByVal delProgress As DelegateProgress, _
                                ByVal delIsCancelled As DelegateIsCancelled, ByVal delEnableCancel As DelegateEnableCancel)
        ' Sets the status callbacks to the ones specified by the program instead
        ' of using the default task status form

        Dim s As String = String.Empty

        Try

            mdelStatus = delStatus
            mdelProgress = delProgress
            mdelIsCancelled = delIsCancelled
            mdelEnableCancel = delEnableCancel

            ' User status needs the status, progress and enable-cancel callbacks together. Cancel
            ' is checked separately through delIsCancelled.
            mbUserStatus = delStatus IsNot Nothing And delProgress IsNot Nothing And delEnableCancel IsNot Nothing
            mbUserCancel = delIsCancelled IsNot Nothing

            mbUserAbort = False

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub ResetUserStatus()
        ' Disable user callbacks and use task status form

        Dim s As String = String.Empty

        Try

            mdelStatus = Nothing
            mdelProgress = Nothing
            mdelIsCancelled = Nothing
            mdelEnableCancel = Nothing

            mbUserCancel = False
            mbUserAbort = False

            mbUserStatus = False

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Function Exists() As Boolean

        Dim s As String = String.Empty

        Try

            Return File.Exists(msFileName)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    ''' <summary>
    ''' Moves the cache to ".orig", replacing any older backup. It records the current bar limit so
    ''' RestoreCacheFile can bring it back.
    ''' </summary>
    Public Sub BackupCacheFile()
        Dim s As String = String.Empty

        Try

            If Not File.Exists(msFileName) Then
                Exit Sub
            End If

            Dim sCachedFileOrig As String = msFileName & ".orig"

            If File.Exists(sCachedFileOrig) Then
                File.Delete(sCachedFileOrig)
            End If

            modAppUtils.RenameFile(msFileName, sCachedFileOrig, 5)

            Unload()

            CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCachedOrig", Format(mnMaxNumBars))

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' Puts ".orig" back over the current cache and restores the bar limit recorded by
    ''' BackupCacheFile. A stored 0 (the default when nothing was recorded) keeps the current limit.
    ''' </summary>
    Public Sub RestoreCacheFile()
        Dim s As String = String.Empty

        Try

            Dim sCachedFileOrig As String = msFileName & ".orig"

            If Not File.Exists(sCachedFileOrig) Then
                Exit Sub
            End If

            If File.Exists(msFileName) Then
                File.Delete(msFileName)
            End If

            modAppUtils.RenameFile(sCachedFileOrig, msFileName, 5)

            Unload()

            Dim nCachedNumBars As Integer = CIni.LoadStringFromIni(gsDalrizaINI, "OmniScan", "NumBarsCachedOrig", "0")

            If nCachedNumBars > 0 Then
                CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCached", Format(nCachedNumBars))
                mnMaxNumBars = nCachedNumBars
                ReDim mafOpenInt(2 * nCachedNumBars)
            End If

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub


    Public ReadOnly Property Initialized() As Boolean
        Get
            Dim bInitialized As Boolean

            Dim s As String = String.Empty

            Try

                bInitialized = mbInitialized

            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

            Return bInitialized

        End Get
    End Property

    Public ReadOnly Property Loaded() As Boolean
        Get
            Dim bLoaded As Boolean

            Dim s As String = String.Empty

            Try

                bLoaded = mbFileLoaded

            Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
                modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
            End Try

            Return bLoaded

        End Get
    End Property

    Public Sub Create()
        ' Creates a cache file.
        Dim s As String = String.Empty

        Try

            ' use the DB stored in goDBCD
            Create(goDBCD, False)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub Create(ByVal oDB As CFileDatabase, ByVal bDBDataOnly As Boolean)
        ' Creates a cache file.
        ' Specifying oDB as the database we will use to load the data. (CacheDB or DownloadDB)
        ' Specifying bDBDataOnly is True if we are creating the cache generating it directly
        ' from the CDs and the user continuation file (Used at install and Re-Install). If set to
        ' False, the function will load the update files in memory first. (Used when displaying
        ' download screen and needed a quick reload).

        Dim s As String = String.Empty
        Dim bLoaded As Boolean
        Dim atHistInfo() As TypeHistoryInfo
        Dim nNumHistInfo As Integer, nInfo As Integer

        Dim atBars() As TypeBar
        Dim nNumBars As Integer

        Try

            ' Without full OmniScan, no cache is built and nothing is saved.
            If Not IsFullOmniScan() Then Exit Sub

            Dim dStartTime As Date
            Dim oSymbol As COneFileSymbol
            Dim nTimer As Long

            dStartTime = Now
            nTimer = dStartTime.Ticks

            Try

                mbUserAbort = False

                Status(TL("Building OmniScan Cache for Fast Technical Scans..."))

                ' Without full entitlement, the cache ends at the last entitled date.
                If gbOmniScanEntitled Then
                    mdEndDate = oDB.LastCompleteDate(msCountry, mnSymbolType)
                Else
                    mdEndDate = oDB.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                End If

                ' OK Get the list of symbols for this country. This will automatically
                ' create the list if it doesn't exists
                oDB.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atHistInfo, nNumHistInfo)

                mListData = New SortedList(nNumHistInfo)

                For nInfo = 0 To nNumHistInfo - 1

                    If bDBDataOnly Then
                        bLoaded = oDB.LoadHistory(atHistInfo(nInfo).tSymbol, mdEndDate, mnMaxNumBars, atBars, nNumBars)
                    Else
                        bLoaded = modDataGlobal.LoadHistory(atHistInfo(nInfo).tSymbol, mdEndDate, mnMaxNumBars, atBars, nNumBars)
                    End If

                    If bLoaded Then
                        ' TTP-46088 when we load the cache, if the last data is over a week from current date, don't append the symbol 
                        If (mdEndDate.Subtract(atBars(nNumBars - 1).dDate).Days <= 7) Then
                            oSymbol = New COneFileSymbol(atHistInfo(nInfo).tSymbol)
                            oSymbol.AppendBars(atBars, nNumBars)
                            ' Keys are upper-case symbol names throughout. FromBinary upper-cases
                            ' names read from the file, so every lookup must upper-case too.
                            mListData.Add(atHistInfo(nInfo).tSymbol.sSymbol.ToUpper(), oSymbol)
                        End If
                    End If

                    ' Lets the UI respond during the build.
                    System.Windows.Forms.Application.DoEvents()

                    If ProcessIsCancelled() Then
                        Throw New CNSException(enuNSError.enuUserAbort, "Create OneHistory File Aborted")

                    ElseIf nInfo Mod 10 = 0 Then
                        Progress(CInt((nInfo / nNumHistInfo) * 100))
                    End If

                Next nInfo

                ' Create the list of the symbols available in the database with enough data to load
                '   the intraday cache
                Dim dFirstHist As Date
                Dim dLastHist As Date
                Dim dLastHistUpd As Date

                ' If they have Omniscan Entitlement, back off on access
                If gbOmniScanEntitled Then
                    ' full omniscan entitlement
                    dLastHist = Date.MaxValue
                    ' Converts the bar limit to calendar days at 1.46 days per bar: 250 bars reach
                    ' back 365 days.
                    dFirstHist = oDB.LastCompleteDate(msCountry, mnSymbolType).AddDays(-CInt(mnMaxNumBars * 1.46))
                Else
                    ' Technical entitlement only
                    dLastHist = oDB.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                    dFirstHist = dLastHist.AddDays(-CInt(mnMaxNumBars * 1.46))
                End If

                dLastHistUpd = oDB.LastHistUpdateDate(msCountry, mnSymbolType)

                LoadCachedSymbols(dFirstHist, dLastHist, dLastHistUpd, atHistInfo, nNumHistInfo)

                TraceTiming(nTimer, "Loading the data into memory took ")

                mbFileLoaded = True

            Finally
                CloseStatusForm()
            End Try

            ' Reached only when the build completes. A cancel throws past it, so the file on disk
            ' is left unchanged.
            Save()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole cache into memory, keeping only the newer copy of any duplicated symbol,
    ''' then merges database changes and new symbols. A read or decode failure renames the file to
    ''' "_err" and throws, so the next CheckFile rebuilds it.
    ''' </summary>
    Public Function Load() As Boolean
        ' Loads the cache file. Returns True if it was loaded
        Dim oTypeHeader As TypeOneFileHeader
        Dim oMem As MemoryStream
        Dim bLastChunk As Boolean

        Dim s As String = String.Empty

        Try

            Dim nBufferSize As Integer = 5 * 1024 * 1024
            Dim oUtility As New CUtility

            Unload()

            ' Otherwise check what file has saved
            If Not File.Exists(msFileName) Then
                Load = False
                Exit Function
            End If

            Dim oSymbol As COneFileSymbol, oSymbolAux As COneFileSymbol
            Dim nIndex As Integer
            Dim dStartTime As Date
            Dim nTimer As Long

            dStartTime = Now
            nTimer = dStartTime.Ticks

            mbUserAbort = False
            EnableCancel(False)

            Try

                Status(TL("Loading OmniScan Cache File for Fast Technical Scans..."))

                ' Frees previous data before the file-sized buffer is allocated.
                System.GC.Collect()
                System.GC.WaitForPendingFinalizers()

                Dim oStream As Stream
                Dim oBinary As BinaryReader

                oStream = New FileStream(msFileName, FileMode.Open, FileAccess.ReadWrite)

                ' The file is read into one buffer only if it is under 100 MB, under twice the
                ' available memory, and leaves 50 MB of headroom under the 800 MB consumed limit.
                ' Example: a 60 MB file with 500 MB consumed gives 500 + 60 + 50 = 610, so the
                ' buffered path is used. Otherwise decoding reads straight from disk.
                If oStream.Length < MAX_MEMORY_FILE_SIZE _
                        AndAlso oStream.Length < 2 * oUtility.AvailableMemory * BYTES_PER_MB _
                        AndAlso oUtility.ConsumedMemory + oStream.Length / BYTES_PER_MB + 50 < MAX_CONSUMED_MEMORY Then

                    EldeLin.modOTError.Log("Loading cache file using optimized method. File Size={0}Mb, Memory Availabe={1}Mb, Memory Consumed={2}Mb", oStream.Length \ BYTES_PER_MB, oUtility.AvailableMemory, oUtility.ConsumedMemory)

                    Dim bData() As Byte
                    Dim nReadBytes As Integer

                    Try

                        ReDim bData(CInt(oStream.Length) - 1)

                        nReadBytes = 0

                        Do

                            If ProcessIsCancelled() Then
                                Throw New CNSException(enuNSError.enuUserAbort, "Load One History File Aborted")
                            ElseIf nReadBytes + nBufferSize > oStream.Length Then
                                nBufferSize = CInt(oStream.Length) - nReadBytes
                                bLastChunk = True
                            End If

                            If oStream.Read(bData, nReadBytes, nBufferSize) = 0 Or bLastChunk Then
                                Exit Do
                            End If

                            nReadBytes = nReadBytes + nBufferSize

                            ' The read phase reports 0 to 50 percent; decoding reports 50 to 100.
                            Progress(CInt((nReadBytes / oStream.Length) * 50))

                        Loop

                        ' The MemoryStream wraps the buffer without copying it. The local is
                        ' cleared so that only the stream holds the buffer.
                        oMem = New MemoryStream(bData)
                        bData = Nothing

                        System.GC.Collect()

                        oBinary = New BinaryReader(oMem, System.Text.Encoding.ASCII)

                    Finally
                        oStream.Close()
                        oStream = Nothing
                    End Try

                Else

                    EldeLin.modOTError.Log("Loading cache file using non-optimized method. File Size={0}Mb, Memory Availabe={1}Mb, Memory Consumed={2}Mb", oStream.Length \ BYTES_PER_MB, oUtility.AvailableMemory, oUtility.ConsumedMemory)

                    oBinary = New BinaryReader(oStream, System.Text.Encoding.ASCII)

                End If

                TraceTiming(nTimer, "Reading the whole file took ")

                dStartTime = Now
                nTimer = dStartTime.Ticks

                Try

                    Dim nOffset As Integer

                    ' Read the header
                    oTypeHeader.FromBinary(oBinary)

                    ' Populate the header parameters
                    mnMaxNumBars = oTypeHeader.nMaxNumBars
                    mdEndDate = oTypeHeader.dEndDate

                    ' Get the array sized
                    mListData = New SortedList(oTypeHeader.nNumSymbols)

                    For nIndex = 0 To oTypeHeader.nNumSymbols - 1

                        If ProcessIsCancelled() Then
                            Throw New CNSException(enuNSError.enuUserAbort, "Load One History File Aborted")
                        End If


                        ' Read the Symbol information

                        ' Set the position based on the header and sym counts
                        nOffset = COneHistoryFile.TypeOneFileHeader.Size() + nIndex * COneFileSymbol.SymbolSize()
                        ' Each record is located by computed offset instead of being read in
                        ' sequence, because ReadBars leaves the stream inside the bar area.
                        oBinary.BaseStream.Seek(nOffset, SeekOrigin.Begin)

                        oSymbol = New COneFileSymbol(oBinary)

                        ' Read the Symbol prices from file
                        oSymbol.ReadBars(oBinary)

                        ' check if a duplicate symbol is present
                        '   TKT-1705, it was loading the top of the file and not the bottom.
                        oSymbolAux = mListData.Item(oSymbol.mtSymbol.sSymbol)

                        ' When a symbol appears twice, the copy with the later last bar wins; on
                        ' equal dates, the copy read first stays. SortedList.Item returns Nothing
                        ' for a missing key.
                        Dim bAddSymbol As Boolean = True

                        If Not oSymbolAux Is Nothing Then
                            ' if the found symbol more recent, remove the old one
                            If oSymbol.CompareLastDateTo(oSymbolAux) > 0 Then
                                ' if the current symbol is older than the one found, don't
                                ' add it in the list
                                mListData.Remove(oSymbolAux.mtSymbol.sSymbol)
                            Else
                                bAddSymbol = False
                            End If
                        End If

                        ' OK add the symbol to the list. It will automatically sort it 
                        If bAddSymbol Then
                            mListData.Add(oSymbol.mtSymbol.sSymbol, oSymbol)
                        End If

                        ' Update our status
                        If nIndex Mod 10 = 0 Then

                            System.Windows.Forms.Application.DoEvents()

                            Progress(50 + CInt((nIndex / oTypeHeader.nNumSymbols) * 50))

                        End If

                    Next nIndex

                    If oMem IsNot Nothing Then
                        oMem.Close()
                        oMem = Nothing
                    End If

                    If oStream IsNot Nothing Then
                        oStream.Close()
                        oStream = Nothing
                    End If

                    oBinary.Close()
                    oBinary = Nothing

                Catch oEx As Exception
                    ' Delete the cached file because it is probably corrupted
                    Dim sFileName As String
                    If oMem IsNot Nothing Then oMem.Close()
                    If oStream IsNot Nothing Then oStream.Close()
                    oBinary.Close()

                    If File.Exists(msFileName) Then
                        sFileName = msFileName & "_err"
                        modAppUtils.RenameFile(msFileName, sFileName, 5)
                    End If

                    Throw New ApplicationException(oEx.Message, oEx)
                End Try


                ' mbDataLoaded must be set before FixCacheData, which does nothing without it.
                mbDataLoaded = True
                mbSymbolsLoaded = True

                TraceTiming(nTimer, "Decoding the data took ")

                ' Now do the updated in the database
                dStartTime = Now
                Dim nTimerDB As Long
                nTimerDB = dStartTime.Ticks

                ' Check and load new symbols (If found)
                If Not mbUpdInProgress Then
                    ' Skipped while UpdateWithSavedData runs, so that update is not mixed with
                    ' loading new symbols.
                    If gbOmniScanInstalled Then
                        Dim atSymbols() As TypeHistoryInfo, nNumSymbols As Integer
                        ' Retrieve the database based on the country that was passed in
                        goDBCD.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atSymbols, nNumSymbols)

                        Dim dFirstHist As Date
                        Dim dLastHist As Date
                        Dim dLastHistUpd As Date

                        If gbOmniScanEntitled Then
                            ' full omniscan entitlement
                            dLastHist = Date.MaxValue
                            dFirstHist = goDBCD.LastCompleteDate(msCountry, mnSymbolType).AddDays(-CInt(mnMaxNumBars * 1.46))  ' 1.46 is well over a year, even with multiplication

                            ' Check if the cache file is up to date and load corrected data if necessary
                            FixCacheData(oTypeHeader, atSymbols, nNumSymbols)
                        Else
                            ' Technical Entitlement
                            dLastHist = goDBCD.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                            dFirstHist = dLastHist.AddDays(-CInt(mnMaxNumBars * 1.46))  ' 1.46 is well over a year, even with multiplication
                        End If

                        dLastHistUpd = goDBCD.LastHistUpdateDate(msCountry, mnSymbolType)

                        LoadCachedSymbols(dFirstHist, dLastHist, dLastHistUpd, atSymbols, nNumSymbols)
                    End If
                End If

                ' Marks the data as complete in memory. Save writes nothing unless this is set.
                mbFileLoaded = True

                TraceTiming(nTimerDB, "Loading new symbols took ")

            Finally
                EnableCancel(True)
                CloseStatusForm()
            End Try

            ForceGC()

            Load = True

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads only the symbol records and leaves bars unloaded, for callers that update the file in
    ''' place through BeginWrite. If IsCacheFileCorrupted flags the header, a full Load runs
    ''' instead, which repairs and saves, and the bars are then released again.
    ''' </summary>
    Public Function LoadSymbolsInfo() As Boolean
        ' Loads only the symbols file and information and does not load the prices in memory
        Dim oTypeHeader As TypeOneFileHeader

        Dim s As String = String.Empty

        Try

            ' Either flag means the list and offsets are already in memory.
            If mbFileLoaded Or mbSymbolsLoaded Then
                LoadSymbolsInfo = True
                Exit Function
            End If

            If Not File.Exists(msFileName) Then
                LoadSymbolsInfo = False
                Exit Function
            End If

            mbUserAbort = False
            ' Cleared first, so a failure below leaves it False.
            mbSymbolsLoaded = False

            Dim oSymbol As COneFileSymbol
            Dim nIndex As Integer
            Dim oStream As Stream
            Dim oBinary As BinaryReader
            Dim nTimer As Long
            Dim nOffset As Integer

            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.Read)
            oBinary = New BinaryReader(oStream)

            Dim dStartTime As Date = Now
            nTimer = dStartTime.Ticks

            Try

                oTypeHeader.FromBinary(oBinary)

                If IsCacheFileCorrupted(oTypeHeader) Then

                    oBinary.Close()
                    ' Force the loading of symbols and data and fix the cache
                    mbSymbolsLoaded = Load()

                    ' Unload the data that we loaded unnecessarily
                    If mbSymbolsLoaded Then UnloadData()

                Else

                    ' Populate the header parameters
                    mnMaxNumBars = oTypeHeader.nMaxNumBars
                    mdEndDate = oTypeHeader.dEndDate

                    ' Get the array sized
                    mListData = New SortedList(oTypeHeader.nNumSymbols)

                    Dim oSymbolAux As COneFileSymbol, bAddSymbol As Boolean

                    For nIndex = 0 To oTypeHeader.nNumSymbols - 1

                        nOffset = COneHistoryFile.TypeOneFileHeader.Size() + nIndex * COneFileSymbol.SymbolSize()
                        oBinary.BaseStream.Seek(nOffset, SeekOrigin.Begin)

                        oSymbol = New COneFileSymbol(oBinary)
                        oSymbolAux = mListData.Item(oSymbol.mtSymbol.sSymbol)

                        bAddSymbol = True

                        If oSymbolAux IsNot Nothing Then
                            ' Bars are read only for duplicates, to pick the copy with the later
                            ' last bar, and are freed again right after.
                            oSymbol.ReadBars(oBinary)
                            oSymbolAux.ReadBars(oBinary)

                            ' if the found symbol more recent, remove the old one
                            If oSymbol.CompareLastDateTo(oSymbolAux) > 0 Then
                                mListData.Remove(oSymbolAux.mtSymbol.sSymbol)
                            Else
                                ' if the current symbol is older than the one found, don't
                                ' add it in the list
                                bAddSymbol = False
                            End If

                            oSymbol.Dispose()
                            oSymbolAux.Dispose()
                        End If

                        ' OK add the symbol to the list. It will automatically sort it 
                        If bAddSymbol Then
                            mListData.Add(oSymbol.mtSymbol.sSymbol, oSymbol)
                        End If

                    Next nIndex

                    oBinary.Close()

                    mbSymbolsLoaded = True

                End If

            Catch oEx As Exception
                ' Delete the cached file because it is probably corrupted
                Dim sFileName As String
                ' The file is renamed to "_err" so the next CheckFile rebuilds it.
                mbSymbolsLoaded = False
                oBinary.Close()

                If File.Exists(msFileName) Then
                    sFileName = msFileName & "_err"
                    modAppUtils.RenameFile(msFileName, sFileName, 5)
                End If

                Throw New ApplicationException(oEx.Message, oEx)
            End Try

            TraceTiming(nTimer, "Loading Symbol Information Only data took ")

            LoadSymbolsInfo = mbSymbolsLoaded

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    ''' <summary>
    ''' Writes the in-memory cache to disk. Requires mbFileLoaded, so a symbols-only load, which has
    ''' no bars, is never saved.
    ''' </summary>
    Public Sub Save()
        ' Saves the file on disc
        Dim s As String = String.Empty

        Try

            If Not mbFileLoaded Then
                ' Nothing to save
                Exit Sub
            End If

            ' Stale symbols are dropped before offsets are assigned, so removed symbols take no
            ' slot.
            CleanupCacheData()

            SaveInternal()

            ' Reached only if SaveInternal did not throw, so correction files survive a failed
            ' save.
            DeleteCacheCorrectionFiles()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub Unload()
        ' Unloads the file from memory
        Dim s As String = String.Empty

        Try

            If Not (mbFileLoaded Or mbSymbolsLoaded Or mbDataLoaded) Then
                ' Nothing to unload
                Exit Sub
            End If

            UnloadData()

            ' mListData must exist whenever any load flag is set.
            mListData.Clear()
            mbFileLoaded = False
            mbSymbolsLoaded = False
            mbDataLoaded = False

            ForceGC()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Frees the bar arrays but keeps the symbol entries and their file offsets. mbFileLoaded is
    ''' cleared too, so LoadHistory and Save treat the cache as not loaded until the next Load.
    ''' </summary>
    Public Sub UnloadData()
        ' Unloads the historical data from memory but leaves the symbols
        Dim s As String = String.Empty

        Dim oSymbol As COneFileSymbol

        Try

            If Not mbDataLoaded Then
                ' Nothing to unload
                Exit Sub
            End If

            For Each oSymbol In mListData.Values
                oSymbol.Dispose()
            Next

            mbDataLoaded = False
            mbFileLoaded = False

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub


    ''' <summary>
    ''' Re-applies cached CD data, splits and corrections to every symbol in memory. The file is not
    ''' written until Save.
    ''' </summary>
    Public Sub RefreshCache()
        ' Updates the cache with the latest data in the download files
        '  using the check box from TKT-3533

        Dim s As String = String.Empty

        Dim oSymbol As COneFileSymbol

        Try

            If Not mbFileLoaded Then
                ' Nothing to load
                Exit Sub
            End If


            Dim dFirstHist As Date
            Dim dLastHist As Date

            If gbOmniScanEntitled Then
                ' full omniscan entitlement
                dLastHist = Date.MaxValue
                dFirstHist = goDBCD.LastCompleteDate(msCountry, mnSymbolType).AddDays(-CInt(mnMaxNumBars * 1.46))  ' 1.46 is well over a year, even with multiplication
            Else
                ' Technical Entitlement
                dLastHist = goDBCD.LastOmniScanEntitledDate(msCountry, mnSymbolType)
                dFirstHist = dLastHist.AddDays(-CInt(mnMaxNumBars * 1.46))  ' 1.46 is well over a year, even with multiplication
            End If

            For Each oSymbol In mListData.Values
                oSymbol.LoadCachedData(dFirstHist, dLastHist)
            Next

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim s As String = String.Empty

        Try

            CheckFile()

            nNumSymbols = mListData.Count

            ' With no symbols this gives an empty array, and the function returns False.
            ReDim atSymbols(nNumSymbols - 1)

            Dim nIndex As Integer
            Dim oSymbol As COneFileSymbol

            ' Now create the array
            For nIndex = 0 To mListData.Count - 1
                oSymbol = mListData.GetByIndex(nIndex)
                atSymbols(nIndex) = oSymbol.mtSymbol
            Next nIndex

            GetSymbols = (nNumSymbols > 0)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dMarketDate As Date, ByVal nNumBarsToLoad As Integer, _
          ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
          ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef nNumBars As Integer) As Boolean
        ' Loads historical data for 1 symbol
        ' Returns True if the symbol could be loaded. On Error it returns false
        Dim s As String = String.Empty

        Try

            If mbLoadOnDemand Then
                CheckFile()
            End If

            If Not mbFileLoaded Then
                LoadHistory = False
                Exit Function
            End If

            Dim oSymbol As COneFileSymbol

            oSymbol = mListData.Item(tSymbol.sSymbol.ToUpper)

            If oSymbol Is Nothing Then
                LoadHistory = False
                Exit Function
            End If

            ' A market date on or before 1900 means the whole history. The symbol's own arrays are
            ' handed out without copying, so the caller must not change them and must use
            ' nNumBars, since the arrays can be longer.
            If dMarketDate <= #1/1/1900# Then
                adDate = oSymbol.madDate
                afOpen = oSymbol.mafOpen
                afHigh = oSymbol.mafHigh
                afLow = oSymbol.mafLow
                afClose = oSymbol.mafClose
                afVolume = oSymbol.mafVolume
                afOpenInt = mafOpenInt
                nNumBars = oSymbol.mnNumBars
            Else
                nNumBars = oSymbol.GetPartialData(dMarketDate, nNumBarsToLoad, adDate, afOpen, afHigh, afLow, afClose, afVolume)
                ' Fresh zero-filled open interest. For 0 bars, ReDim to -1 gives an empty array.
                ReDim afOpenInt(nNumBars - 1)
            End If

            LoadHistory = (nNumBars > 0)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        ' Appends the specified bars to the symbol

        Dim s As String = String.Empty

        Try

            If mbLoadOnDemand Then
                CheckFile()
            End If

            If Not mbFileLoaded Then
                Exit Sub
            End If

            Dim oSymbol As COneFileSymbol

            oSymbol = mListData.Item(tSymbol.sSymbol.ToUpper)

            ' Unknown symbols are added without a file slot and reach the disk on the next Save.
            If oSymbol Is Nothing Then
                oSymbol = New COneFileSymbol(tSymbol)
                mListData.Add(tSymbol.sSymbol.ToUpper, oSymbol)
            End If

            oSymbol.AppendBars(atBars, nNumBars)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Function BeginWrite() As BinaryWriter
        ' Opens the specified file for writting and returns a BinaryWritter
        ' This is used when updating information but we want to prevent opening 
        ' and closing the file repeatedly
        Dim s As String = String.Empty

        Try

            ' Every symbol's offsets must be known before writing in place, so the symbol records
            ' are loaded first.
            If Not LoadSymbolsInfo() Then
                Throw New ApplicationException("LoadSymbolsInfo failed. Cannot start writting to the file")
            End If

            Dim oStream As Stream

            ' Opened without truncation: writes land at record offsets and the rest of the file is
            ' untouched. The caller owns the writer and must pass it to EndWrite.
            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.Write)
            BeginWrite = New BinaryWriter(oStream, System.Text.Encoding.ASCII)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    Public Sub EndWrite(ByVal oBinWriter As BinaryWriter)
        ' Closes the stream for the specified binary writter
        Dim s As String = String.Empty

        Try

            oBinWriter.Close()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub UpdateSymbolsData(ByVal atSymbols() As TypeSymbol, ByVal nNumSymbols As Integer, _
                         ByVal bSavedOnly As Boolean)
        ' Similar to UpdateSymbolData but updates all the symbols together.
        Dim s As String = String.Empty

        Try

            If Not IsFullOmniScan() Then Exit Sub
            If nNumSymbols = 0 Then Exit Sub

            Dim oBinWriter As BinaryWriter
            Dim nSymbol As Integer
            Dim dStartTime As Date
            Dim nTimer As Long

            dStartTime = Now
            nTimer = dStartTime.Ticks

            oBinWriter = BeginWrite()

            Try

                For nSymbol = 0 To nNumSymbols - 1
                    ' Each symbol is reloaded from saved data, its whole history is replaced, and
                    ' it is written into its slot through the shared writer.
                    UpdateSymbolData(atSymbols(nSymbol), True, True, True, oBinWriter)
                Next nSymbol

            Finally
                EndWrite(oBinWriter)
            End Try

            TraceTiming(nTimer, "Updating data for " & nNumSymbols.ToString & " symbols took ")

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub RenameSymbols(ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)
        ' Handles the renames for the cache file
        Dim s As String = String.Empty

        Try

            If nNumRenRecs = 0 Then Exit Sub

            Dim oBinWriter As BinaryWriter
            Dim nSymbol As Integer
            Dim dStartTime As Date
            Dim nTimer As Long
            Dim dEndDate As Date

            dStartTime = Now
            nTimer = dStartTime.Ticks

            dEndDate = goDBCD.LastUpdatedDate(msCountry, mnSymbolType)

            oBinWriter = BeginWrite()

            Try

                For nSymbol = 0 To nNumRenRecs - 1
                    RenameSymbol(dEndDate, atRenRecs(nSymbol).tOldSym, atRenRecs(nSymbol).tNewSym, oBinWriter)
                Next nSymbol

            Finally
                EndWrite(oBinWriter)
            End Try

            TraceTiming(nTimer, "Renaming " & nNumRenRecs.ToString & " symbols took ")

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Function UpdateSymbolData(ByVal tSymbol As TypeSymbol, ByVal bSavedOnly As Boolean, _
                ByVal bOverwriteAll As Boolean, ByVal bSaveInFile As Boolean, ByVal oBinWriter As BinaryWriter) As Boolean
        ' bOverwriteAll can only be specified as True if the file was Loaded (except in the case
        ' where Both saved and Downloaded prices are provided). In this case, it overwrites the
        ' data and saves only one year of data.
        ' If it only contains saved data and one year of downloaded data then it appends the dld
        ' data to the saved price data.
        ' bSaveInFile indicates if we should write the unloaded data into the file or leave it in
        '  memory (Only valid if file is Loaded.)
        Dim atBars() As TypeBar
        Dim nNumBars As Integer

        Dim s As String = String.Empty

        Try

            If Not IsFullOmniScan() Then UpdateSymbolData = False : Exit Function

            ' Updating memory needs a loaded file. Writing through oBinWriter needs only the
            ' offsets from LoadSymbolsInfo.
            If Not bSaveInFile And Not mbFileLoaded Then
                UpdateSymbolData = False
                Exit Function
            End If

            Dim oSymbol As COneFileSymbol

            oSymbol = mListData.Item(tSymbol.sSymbol.ToUpper)

            ' Symbols not in the cache are not added here; they return False.
            If oSymbol Is Nothing Then
                UpdateSymbolData = False
                Exit Function
            End If

            ' Will update data in memory
            If bSavedOnly Then
                LoadSavedHistoryEx(tSymbol, mnMaxNumBars, False, atBars, nNumBars)
            Else
                modDataGlobal.LoadHistory(tSymbol, Date.MaxValue, mnMaxNumBars, atBars, nNumBars)
            End If

            Dim bResult As Boolean = oSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, bOverwriteAll)

            If bSaveInFile Then SaveSymbolHistory(oSymbol, oBinWriter)

            UpdateSymbolData = bResult

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    Public Function UpdateSymbolData(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, _
                                ByVal bOverwriteAll As Boolean, ByVal bSaveInFile As Boolean, _
                                    ByVal oBinWriter As BinaryWriter) As Boolean
        ' bOverwriteAll can only be specified as True if the file was Loaded (except in the case
        ' where Both saved and Downloaded prices are provided). In this case, it overwrites the
        ' data and saves only one year of data.
        ' If it only contains saved data and one year of downloaded data then it appends the dld
        ' data to the saved price data.
        ' bSaveInFile indicates if we should write the unloaded data into the file or leave it in
        '  memory (Only valid if file is Loaded.)
        Dim s As String = String.Empty

        Try

            If Not IsFullOmniScan() Then UpdateSymbolData = False : Exit Function

            If Not bSaveInFile And Not mbFileLoaded Then
                UpdateSymbolData = False
                Exit Function
            End If

            Dim oSymbol As COneFileSymbol

            oSymbol = mListData.Item(tSymbol.sSymbol.ToUpper)

            If oSymbol Is Nothing Then
                UpdateSymbolData = False
                Exit Function
            End If


            Dim bResult As Boolean = oSymbol.UpdateData(atBars, nNumBars, mnMaxNumBars, bOverwriteAll)

            If bSaveInFile Then SaveSymbolHistory(oSymbol, oBinWriter)

            UpdateSymbolData = bResult

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function


    Public Sub RenameSymbol(ByVal dEndDate As Date, ByVal tOldSymbol As TypeSymbol, _
                       ByVal tNewSymbol As TypeSymbol, ByVal oBinWriter As BinaryWriter)
        ' Updates the cache DB when the symbol is renamed.
        ' Loads all the data from the new symbol (Since OmniScan must have at least 1.5 years of prices)
        ' Loads all the data (Including the cache data) for the old symbol was well.
        ' Modifies the cache file and memory Symbols to point to the new name
        ' Saves the file
        Dim atBars() As TypeBar
        Dim nNumBars As Integer

        Dim s As String = String.Empty

        Try

            Dim oSymbolOld As COneFileSymbol
            Dim oSymbolNew As COneFileSymbol

            oSymbolOld = mListData.Item(tOldSymbol.sSymbol.ToUpper)
            oSymbolNew = mListData.Item(tNewSymbol.sSymbol.ToUpper)

            ' Continues only when a file slot can take the renamed data. If only the old symbol is
            ' in memory, it must have a slot; if only the new one is, it must have a slot; if both
            ' are in memory, the rename always proceeds.
            If (oSymbolOld Is Nothing AndAlso (oSymbolNew Is Nothing OrElse oSymbolNew.mlSymbolOffset = 0)) Or _
                    (oSymbolNew Is Nothing AndAlso (oSymbolOld Is Nothing OrElse oSymbolOld.mlSymbolOffset = 0)) Then
                Exit Sub
            End If

            ' Ten extra bars are requested; UpdateData trims the result to mnMaxNumBars.
            modDataGlobal.LoadHistory(tNewSymbol, Date.MaxValue, mnMaxNumBars + 10, atBars, nNumBars)

            ' Look if it has new data after rename before continuing
            Dim oSpan As TimeSpan

            ' The rename is applied only if the new symbol has a bar within 7 days of dEndDate.
            If nNumBars <> 0 Then
                oSpan = dEndDate.Subtract(atBars(nNumBars - 1).dDate)
                If oSpan.Days <= 7 Then
                    ' continue
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' remove the old symbol
            If oSymbolOld IsNot Nothing Then mListData.Remove(tOldSymbol.sSymbol.ToUpper)

            ' The check above guarantees that oSymbolOld exists here and has a slot. The new
            ' symbol takes over the old record and bar slot, and its name overwrites the old
            ' record in the file.
            If oSymbolNew Is Nothing Then
                oSymbolNew = New COneFileSymbol(tNewSymbol)
                oSymbolNew.mlSymbolOffset = oSymbolOld.mlSymbolOffset
                oSymbolNew.mnBarsOffset = oSymbolOld.mnBarsOffset

                SaveSymbolInfo(oSymbolNew, oBinWriter)
                mListData.Add(tNewSymbol.sSymbol.ToUpper, oSymbolNew)
            ElseIf oSymbolNew.mlSymbolOffset = 0 Then
                oSymbolNew.mlSymbolOffset = oSymbolOld.mlSymbolOffset
                oSymbolNew.mnBarsOffset = oSymbolOld.mnBarsOffset

                SaveSymbolInfo(oSymbolNew, oBinWriter)
            End If

            ' Replaces the history entirely with the new symbol's data.
            oSymbolNew.UpdateData(atBars, nNumBars, mnMaxNumBars, True)

            SaveSymbolHistory(oSymbolNew, oBinWriter)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub

    Public Function ApplySplit(ByVal oSplit As CSymbolSplit) As Boolean
        ' Applies the splits in memory to historical prices.
        Dim s As String = String.Empty

        Try

            If mbLoadOnDemand Then
                CheckFile()
            End If

            If Not mbFileLoaded Then
                ApplySplit = False
                Exit Function
            End If

            Dim oSymbol As COneFileSymbol

            oSymbol = mListData.Item(oSplit.tSymbol.sSymbol.ToUpper)

            If oSymbol Is Nothing Then
                ApplySplit = False
                Exit Function
            End If

            ' Adjusts memory only; the file changes on the next Save.
            ApplySplit = oSymbol.ApplySplit(oSplit)


        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

#End Region

#Region "Private Methods"

    Public Sub CheckFile()
        ' If the file is not loaded then it loads it if the file exists or create it 
        ' if it doesn't exists. It performs the necessary initializations and must
        ' be called before the file is used.
        Dim s As String = String.Empty

        Try

            If mbFileLoaded Then Exit Sub

            If Not File.Exists(msFileName) Then

                If goGlobals.DownloadFLSymbolsOnly Then
                    ' None of the candidate symbols are part of the full data cds, 
                    ' so we don't need to create the cache file.
                    Exit Sub
                Else
                    ' Create builds and saves the file. Load then unloads and reads it back.
                    Create()
                End If

            End If

            Load()

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the full file under a "tmp" name and renames it over the cache only after every write
    ''' succeeds. On failure the previous file stays in place and the temporary file is deleted.
    ''' Every symbol's offsets are reassigned here, and later in-place writes rely on them.
    ''' </summary>
    Private Sub SaveInternal()
        ' Saves the file on disc
        Dim sSavePath As String = Nothing
        Dim nSymbol As Integer
        Dim oStream As Stream = Nothing
        Dim oBinary As BinaryWriter
        Dim oSymbol As COneFileSymbol
        Dim oTypeHeader As TypeOneFileHeader
        Dim nDataSize As Integer
        Dim oMem As MemoryStream

        If mListData Is Nothing Then Exit Sub

        Dim nStartTime As Long = Now.Ticks

        EnableCancel(False)

        mbUserAbort = False

        Try

            Status(TL("Saving OmniScan Cache File for Fast Technical Scans..."))

            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

            nDataSize = COneFileSymbol.DataSize(mnMaxNumBars)
            ' Example: 1000 symbols need 22 + 1000 × (35 + DataSize(mnMaxNumBars)) bytes.
            nDataSize = TypeOneFileHeader.Size + mListData.Count * (COneFileSymbol.SymbolSize + nDataSize)

            sSavePath = msFileName & "tmp"

            oStream = New FileStream(sSavePath, FileMode.Create, FileAccess.Write)

            ' The file is sized in advance, so it has full length even when the trailing bar
            ' blocks are shorter than their slots.
            oStream.SetLength(nDataSize)

            If nDataSize < MAX_MEMORY_FILE_SIZE Then

                ' Optimization: Set the Binary writer a memory stream and perform all the buffered
                ' operations in memory. Then save them to disk to avoid repeatedly writing to disk
                ' which can be very slow (even over 5 seconds in some cases).
                oMem = New MemoryStream(nDataSize)
                oBinary = New BinaryWriter(oMem, System.Text.Encoding.ASCII)

            Else

                ' We need to save memory. Otherwise it takes too much. In this case we would have to write
                ' directly to disk. It will take a few minutes instead of 3 seconds usually (But will be
                ' more memory-efficient). We are assuming here those systems that have this amount of data
                ' are not limited by RAM
                oBinary = New BinaryWriter(oStream, System.Text.Encoding.ASCII)

            End If

            Try

                ' Create temporary header
                oTypeHeader = New TypeOneFileHeader(CURRENT_VERSION, mnMaxNumBars)
                ' The end date becomes the latest last bar across all symbols. If no symbol has
                ' bars, it stays Date.MinValue, which ToOADate stores as 0.
                oTypeHeader.dEndDate = Date.MinValue
                oTypeHeader.nNumSymbols = mListData.Count

                For nSymbol = 0 To mListData.Count - 1

                    If ProcessIsCancelled() Then
                        Throw New CNSException(enuNSError.enuUserAbort, "Save One History File Aborted")
                    End If

                    oSymbol = mListData.GetByIndex(nSymbol)

                    If oSymbol.mnNumBars > 0 AndAlso oSymbol.madDate(oSymbol.mnNumBars - 1) > oTypeHeader.dEndDate Then
                        oTypeHeader.dEndDate = oSymbol.madDate(oSymbol.mnNumBars - 1)
                    End If

                    ' Determine the offsets assuming the symbol size for the prices
                    oSymbol.mlSymbolOffset = COneHistoryFile.TypeOneFileHeader.Size() + nSymbol * COneFileSymbol.SymbolSize
                    ' Bar slots follow all the symbol records and all have the same size. With 2
                    ' symbols, symbol 1's record is at 22 + 35 = 57 and the bar block of symbol 0
                    ' is at 22 + 2 × 35 = 92. Symbol 1's bar block follows one
                    ' DataSize(mnMaxNumBars) later.
                    oSymbol.mnBarsOffset = COneHistoryFile.TypeOneFileHeader.Size() + mListData.Count * COneFileSymbol.SymbolSize + nSymbol * COneFileSymbol.DataSize(mnMaxNumBars)

                    ' The symbol is always written, even if its offset was not changed, because there are
                    '    times when a symbol was written which had data <= 2008 and it's not being overwritten
                    '    to disk on the next cache update which prevents new cds from having any effect
                    ' Slightly slower, but ensures the symbols are correct every time
                    oBinary.BaseStream.Seek(oSymbol.mlSymbolOffset, SeekOrigin.Begin)
                    oSymbol.ToBinary(oBinary)

                    oBinary.BaseStream.Seek(oSymbol.mnBarsOffset, SeekOrigin.Begin)

                    oSymbol.WriteBars(oBinary, mnMaxNumBars)

                    System.Windows.Forms.Application.DoEvents()

                    ' Update our status
                    If nSymbol Mod 10 = 0 Then
                        Progress(CInt((nSymbol / mListData.Count) * 100))
                    End If

                Next nSymbol

                ' Write the header and prepare to close the file
                oBinary.BaseStream.Seek(0, SeekOrigin.Begin)
                ' The header is written last, once the end date is known.
                oTypeHeader.ToBinary(oBinary)
                If oMem IsNot Nothing Then
                    Dim bData() As Byte
                    Dim i As Integer

                    ' GetBuffer returns the underlying array, which can be longer than the stream.
                    ' Only oMem.Length bytes are copied, in 1 MB writes.
                    bData = oMem.GetBuffer
                    i = 0

                    Do

                        If i + CHUNK_SIZE > oMem.Length Then
                            oStream.Write(bData, i, CInt(oMem.Length) - i)
                            Exit Do
                        Else
                            oStream.Write(bData, i, CHUNK_SIZE)
                            i = i + CHUNK_SIZE
                        End If

                    Loop While True

                    oMem.Close()
                End If

                oStream.Close()
                oBinary.Close()

                ' Replaces msFileName only after both streams are closed.
                modAppUtils.RenameFile(sSavePath, msFileName, 5)

            Catch oEx As Exception
                If Not oMem Is Nothing Then oMem.Close()
                oBinary.Close()

                If Not oStream Is Nothing Then
                    oStream.Close()
                    File.Delete(sSavePath)
                End If

                Throw New ApplicationException(oEx.Message, oEx)
            End Try

            TraceTiming(nStartTime, "Saving the data from memory took ")

        Finally
            EnableCancel(True)
            CloseStatusForm()
        End Try

    End Sub

    ''' <summary>
    ''' Adds database symbols missing from the cache and refreshes existing ones from cached CD
    ''' data. A symbol is added only if it ends up with bars and, unless dEndDate is Date.MaxValue,
    ''' its last bar is within 7 days of dEndDate.
    ''' </summary>
    Private Sub LoadCachedSymbols(ByVal dMinDate As Date, ByVal dEndDate As Date, ByVal dLastHistUpdateDate As Date, _
                         ByVal atSymbols() As TypeHistoryInfo, ByVal nNumSymbols As Integer)
        ' Loads all the symbols from the cache DB in memory

        Dim nInfo As Integer
        Dim oSymbol As COneFileSymbol
        Dim bSymExists As Boolean
        Dim oSpan As TimeSpan

        For nInfo = 0 To nNumSymbols - 1

            ' see if this symbol is already in the file as we might only be updating
            oSymbol = mListData.Item(atSymbols(nInfo).tSymbol.sSymbol.ToUpper)

            If oSymbol Is Nothing Then
                ' now go get all the prices for the relevant dates
                oSymbol = New COneFileSymbol(atSymbols(nInfo).tSymbol)
                bSymExists = False
            Else
                bSymExists = True
            End If

            If Not bSymExists Then

                ' TKT-3461 only write new symbols if its end date is less than a week away from the last update
                oSpan = dLastHistUpdateDate.Subtract(atSymbols(nInfo).dEndDate.Date)

                ' A new symbol whose database history ends within 7 days of the last history
                ' update gets its full history. Otherwise it falls through to cached CD data.
                If oSpan.Days <= 7 Then
                    oSymbol.LoadAllData(mnMaxNumBars)
                    EldeLin.modOTError.Log("{0} not found in the cache file. Loaded entire data ({1} - {2}.", atSymbols(nInfo).tSymbol.sSymbol, modDBUtils.DateFormatToUS(atSymbols(nInfo).dStartDate), modDBUtils.DateFormatToUS(atSymbols(nInfo).dEndDate))
                    GoTo DataLoaded
                End If

            End If

            '  else, get data from the CDs and add the information from the user update file.
            oSymbol.LoadCachedData(dMinDate, dEndDate)

DataLoaded:
            If oSymbol.mnNumBars > 0 Then
                ' Date.MaxValue marks full entitlement, which has no freshness limit.
                If dEndDate = Date.MaxValue OrElse dEndDate.Subtract(oSymbol.madDate(oSymbol.mnNumBars - 1)).Days <= 7 Then
                    If Not bSymExists Then
                        mListData.Add(atSymbols(nInfo).tSymbol.sSymbol.ToUpper, oSymbol)
                    End If
                End If
            End If

            If nInfo Mod 10 = 0 Then
                System.Windows.Forms.Application.DoEvents()
            End If

        Next nInfo

    End Sub

    ''' <summary>
    ''' Skips symbols with no file slot (offset 0). Such symbols reach the disk only through the
    ''' next full Save.
    ''' </summary>
    Private Sub SaveSymbolHistory(ByVal oSymbol As COneFileSymbol, ByVal oBinWriter As BinaryWriter)
        ' Saves the historical data of a given symbol at the specified offset
        If oSymbol.mnBarsOffset <> 0 Then
            oBinWriter.BaseStream.Seek(oSymbol.mnBarsOffset, SeekOrigin.Begin)
            oSymbol.WriteBars(oBinWriter, mnMaxNumBars)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as SaveSymbolHistory: offset 0 means the record has no place in the file yet.
    ''' </summary>
    Private Sub SaveSymbolInfo(ByVal oSymbol As COneFileSymbol, ByVal oBinWriter As BinaryWriter)
        ' Saves the symbol information of a given symbol at the specified offset
        If oSymbol.mlSymbolOffset <> 0 Then
            oBinWriter.BaseStream.Seek(oSymbol.mlSymbolOffset, SeekOrigin.Begin)
            oSymbol.ToBinary(oBinWriter)
        End If
    End Sub

    Public Sub CheckVersion()
        ' Checks version and delete file if old so it will be reconstructed
        Dim s As String = String.Empty
        Dim oHdr As TypeOneFileHeader

        Try

            If Not File.Exists(msFileName) Then
                ' There no file to check
                Exit Sub
            End If

            Dim oStream As Stream
            Dim oBinary As BinaryReader

            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.ReadWrite)

            Try
                oBinary = New BinaryReader(oStream, System.Text.Encoding.ASCII)

                Try

                    oHdr.FromBinary(oBinary)

                    ' Closed before the delete, because Windows does not delete a file that is
                    ' still open here.
                    oStream.Close()
                    oStream = Nothing

                    ' Files below version 3 are deleted and rebuilt. Versions 3 and 4 are kept and
                    ' repaired later by FixCacheData.
                    If oHdr.nVersion < ONEFILE_VERSION_3 Then
                        ' Delete the file to force the creation of a new one
                        File.Delete(msFileName)
                    End If
                Finally
                    oBinary.Close()
                End Try
            Finally
                If oStream IsNot Nothing Then
                    oStream.Close()
                End If
            End Try

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops symbols that have no bars or whose last bar is more than 7 days before
    ''' gdStocksLastCompleteDate. Runs only when bars are loaded.
    ''' </summary>
    Private Sub CleanupCacheData()
        Dim nBar As Integer

        If mbDataLoaded Then
            nBar = 0

            Do While mListData.Count > 0 AndAlso nBar < mListData.Count
                Dim oSymbol As COneFileSymbol = mListData.GetByIndex(nBar)

                If oSymbol.mnNumBars = 0 OrElse gdStocksLastCompleteDate.Subtract(oSymbol.madDate(oSymbol.mnNumBars - 1)).Days > 7 Then
                    ' RemoveAt shifts the next symbol into this index, so the index advances only
                    ' when nothing was removed.
                    mListData.RemoveAt(nBar)
                Else
                    nBar = nBar + 1
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' With user callbacks, the message goes to mdelStatus. Otherwise the built-in form is created
    ''' on first use. DoEvents lets the form repaint, but it also lets other UI events run in the
    ''' middle of the operation.
    ''' </summary>
    Private Sub Status(ByVal sMessage As String)
        If mbStatusEnabled Then
            If mbUserStatus Then
                mdelStatus(sMessage)
            Else
                CheckStatusForm()

                moStatusForm.SetStatusMessage(sMessage)
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub

    Private Sub Progress(ByVal nProgress As Integer)
        If mbStatusEnabled Then
            If mbUserStatus Then
                mdelProgress(nProgress)
            Else
                CheckStatusForm()

                moStatusForm.SetProgressOverall(nProgress)
                System.Windows.Forms.Application.DoEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when cancel is disabled. Without a user callback, only the form's Abort, which
    ''' sets mbUserAbort, can cancel.
    ''' </summary>
    Private Function ProcessIsCancelled() As Boolean
        If mbCancelEnabled Then
            If mbUserCancel Then
                ProcessIsCancelled = mdelIsCancelled()
            Else
                ProcessIsCancelled = mbUserAbort
            End If
        End If
    End Function

    Private Sub Abort(ByVal bFormClosed As Boolean)
        mbUserAbort = True
    End Sub


    ''' <summary>
    ''' Only user callbacks can switch cancel; the built-in form keeps its own settings.
    ''' </summary>
    Private Sub EnableCancel(ByVal bEnable As Boolean)

        If mbStatusEnabled Then
            If mbUserStatus Then
                mdelEnableCancel(bEnable)
            End If
        End If

    End Sub

    Private Sub CheckStatusForm()

        If moStatusForm Is Nothing Then
            moStatusForm = New frmBatchDownload()

            If IsWindowVisible(gnAppWindow) = True Then
                moStatusForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                CenterWindow(moStatusForm.Handle, gnAppWindow, False)
            Else
                moStatusForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            End If

            moStatusForm.ProgressFileEnabled = False
            moStatusForm.SetCancelable(False)
            moStatusForm.SetCancelVisible(False)
            moStatusForm.Initialize(TL("OmniScan Cache"), AddressOf Abort)
            moStatusForm.Show()
            ' The main window stays disabled while the form is open, and CloseStatusForm
            ' re-enables it. Every path that shows status must therefore end in CloseStatusForm.
            If gnAppWindow.ToInt32 <> 0 Then EnableWindow(gnAppWindow, False)
        End If
    End Sub

    Private Sub CloseStatusForm()

        If moStatusForm IsNot Nothing Then
            moStatusForm.Close()
            moStatusForm.Dispose()
            moStatusForm = Nothing
            If gnAppWindow.ToInt32 <> 0 Then EnableWindow(gnAppWindow, True)
        End If
    End Sub

    ''' <summary>
    ''' A version below 5, or a header end date before the database's last history update, counts as
    ''' corrupted. Without goDBCD, only the version is checked.
    ''' </summary>
    Private Function IsCacheFileCorrupted(ByVal tHeader As TypeOneFileHeader) As Boolean
        If tHeader.nVersion < ONEFILE_VERSION_5 Then Return True
        If goDBCD Is Nothing Then Return False

        Return Date.Compare(tHeader.dEndDate.Date, goDBCD.LastHistUpdateDate(msCountry, mnSymbolType).Date) < 0
    End Function

    ''' <summary>
    ''' Requires bars in memory. Any repair is saved at once through SaveInternal, without the
    ''' cleanup that Save does.
    ''' </summary>
    Private Function FixCacheData(ByVal tHeader As TypeOneFileHeader, ByVal atSymbols() As TypeHistoryInfo, _
                                      ByVal nNumSymbols As Integer) As Boolean
        ' Checks if cache is not outdated and if an update is available (Television or Cds), fixes it.
        ' Returns True if the cache data was fixed, False otherwise
        Dim dLastHistUpdateDate As Date

        If Not mbDataLoaded Then Return False

        If tHeader.nVersion < ONEFILE_VERSION_5 Then
            ' Files below version 5 get the last bar's volume rebuilt before database updates are
            ' merged.
            FixCacheVolumeLastBar()
            FixCacheData = True
        End If

        dLastHistUpdateDate = goDBCD.LastHistUpdateDate(msCountry, mnSymbolType)

        If tHeader.nVersion < ONEFILE_VERSION_5 OrElse Date.Compare(tHeader.dEndDate.Date, dLastHistUpdateDate.Date) < 0 Then
            Status(TL("OmniScan Cache File outdated. Updating it may take a few minutes..."))
            FixCacheData = FixCacheData Or LoadSavedData(atSymbols, nNumSymbols, True)
        End If

        If FixCacheData Then
            SaveInternal()
        End If
    End Function

    Private Sub FixCacheVolumeLastBar()
        Dim oSymbol As COneFileSymbol
        Dim nFrom As Integer
        Dim nTo As Integer

        For Each oSymbol In mListData.Values

            If oSymbol.mnNumBars > 1 Then
                nFrom = oSymbol.mnNumBars - 6
                If nFrom < 0 Then
                    nFrom = 0
                    nTo = oSymbol.mnNumBars - 1
                Else
                    nTo = 5
                End If

                ' The last bar's volume becomes AverageArray over the window given by nFrom and
                ' nTo, rounded up. Symbols with one bar or none are left alone.
                oSymbol.mafVolume(oSymbol.mnNumBars - 1) = Math.Ceiling(AverageArray(oSymbol.mafVolume, nFrom, nTo))
            End If
        Next
    End Sub

    Public Function LoadSavedData() As Boolean
        ' Loads the saved data in memory. Normally used for updating the memory
        ' copy from within the IB TWS Interface.
        Dim atSymbols() As TypeHistoryInfo
        Dim nNumSymbols As Integer

        Dim s As String = String.Empty

        Try

            If Not IsFullOmniScan() Then
                Return False
            End If

            If Not mbDataLoaded Then
                Call Load()
            End If

            goDBCD.GetHistoryInfoSQL(msCountry, mnSymbolType, msListSQL, True, atSymbols, nNumSymbols)

            Return LoadSavedData(atSymbols, nNumSymbols, False)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        Finally
            CloseStatusForm()
        End Try
    End Function

    Public Sub UpdateWithSavedData()
        ' Performs a LoadSavedData, followed by a Save. 
        Dim s As String = String.Empty

        Try

            ' Disable scans behind our backs
            If Not IsFullOmniScan() Then Exit Sub
            ' While set, Load skips loading new symbols. The flag is on this instance but the work
            ' goes through goOneHistoryFile, so it guards Load only when both are the same object.
            mbUpdInProgress = True

            Try

                If goOneHistoryFile.LoadSavedData() Then
                    goOneHistoryFile.Save()
                End If

            Finally
                mbUpdInProgress = False
            End Try

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub

    ''' <summary>
    ''' For each database symbol, merges saved prices into memory, or database update files when
    ''' bDBUpdatesOnly is set, and adds symbols that were missing. Returns True if any symbol got
    ''' data; the same result sets mbDBUpdExists.
    ''' </summary>
    Private Function LoadSavedData(ByVal atSymbols() As TypeHistoryInfo, ByVal nNumSymbols As Integer, ByVal bDBUpdatesOnly As Boolean) As Boolean
        ' Loads the saved data in memory. Normally used for updating the memory
        ' copy from within the IB TWS Interface.
        Dim bDataLoaded As Boolean

        ' Two bars: the old last cached bar and the bar that follows it after the merge, used for
        ' split detection.
        Dim atBars(1) As TypeBar
        Dim nInfo As Integer
        Dim oSymbol As COneFileSymbol
        Dim bSymExists As Boolean
        Dim bLoaded As Boolean
        Dim dLastBar As Date
        Dim bFilterDatesFrom As Boolean
        Dim nIndex As Integer

        If Not IsFullOmniScan() Then
            Return False
        End If

        Status(TL("Updating OmniScan Cache File with the latest data..."))

        For nInfo = 0 To nNumSymbols - 1

            oSymbol = mListData.Item(atSymbols(nInfo).tSymbol.sSymbol.ToUpper)
            If oSymbol Is Nothing Then
                oSymbol = New COneFileSymbol(atSymbols(nInfo).tSymbol)
                bSymExists = False
            Else
                bSymExists = True
            End If

            If oSymbol.mnNumBars > 0 Then
                dLastBar = oSymbol.madDate(oSymbol.mnNumBars - 1)
                bFilterDatesFrom = bDBUpdatesOnly
            Else
                bFilterDatesFrom = False
            End If

            If bDBUpdatesOnly Then
                bLoaded = oSymbol.LoadDBUpdatesData(mnMaxNumBars)
            Else
                bLoaded = oSymbol.LoadSavedData(mnMaxNumBars)
            End If

            If bLoaded Then
                bDataLoaded = True

                If bFilterDatesFrom Then
                    ' In the case of updates, we only take in account the symbols that have OHLCV data in common.
                    ' It doesn't apply for saved prices because its dates should not overlap the cache file.
                    nIndex = Array.BinarySearch(oSymbol.madDate, 0, oSymbol.mnNumBars, dLastBar)
                    ' Needs the old last date to be found, with a later bar after it.
                    If nIndex >= 0 AndAlso nIndex + 1 < oSymbol.mnNumBars Then
                        atBars(0).dDate = oSymbol.madDate(nIndex)
                        atBars(0).tQuote.SetQuote(oSymbol.mafOpen(nIndex), oSymbol.mafHigh(nIndex), oSymbol.mafLow(nIndex), oSymbol.mafClose(nIndex), oSymbol.mafVolume(nIndex))

                        atBars(1).dDate = oSymbol.madDate(nIndex + 1)

                        If atBars(1).dDate > atBars(0).dDate Then
                            ' overlapping will occur if the last saved price if below 
                            ' the minimum days of data between updates (All is All).
                            ' Adjust for split and if found, load all the data for this
                            ' symbol from the database update tables.
                            atBars(1).tQuote.SetQuote(oSymbol.mafOpen(nIndex + 1), oSymbol.mafHigh(nIndex + 1), _
                                                      oSymbol.mafLow(nIndex + 1), oSymbol.mafClose(nIndex + 1), _
                                                      oSymbol.mafVolume(nIndex + 1))

                            ' A split between the two bars makes the symbol reload its CD data,
                            ' trimmed to mnMaxNumBars.
                            If ScanForSplit(atBars, False, Date.MinValue, 0, 0, 0.2F) OrElse ScanForSplit(atBars, True, Date.MinValue, 0, 0, 0.2F) Then
                                oSymbol.LoadDBCDData(mnMaxNumBars)
                            End If
                        End If
                    End If
                End If

                If Not bSymExists Then
                    mListData.Add(atSymbols(nInfo).tSymbol.sSymbol.ToUpper, oSymbol)
                End If
            End If

            'Check for the StatusForm creation to prevent the application freeze for large databases
            If nInfo Mod 100 = 0 Then
                Progress(CInt((nInfo / nNumSymbols) * 100))
                System.Windows.Forms.Application.DoEvents()
            End If
        Next nInfo

        mbDBUpdLoaded = True
        ' Only apply the flag if we loaded data in this method call.
        mbDBUpdExists = bDataLoaded

        Return bDataLoaded
    End Function

    ''' <summary>
    ''' Rewrites only the header's version field; records and bars are left as they are.
    ''' </summary>
    Public Sub SetFileVersionCurrent()
        ' Checks version and update the last version field if necessary (TTP-37477)
        Dim s As String = String.Empty
        Dim oStream As Stream
        Dim oTypeHeader As TypeOneFileHeader

        Try

            Dim oBinaryWriter As BinaryWriter = Nothing

            If Not File.Exists(msFileName) Then Exit Sub

            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.ReadWrite)

            Dim oBinary As BinaryReader = New BinaryReader(oStream)

            Try
                oTypeHeader.FromBinary(oBinary)

                If oTypeHeader.nVersion <> CURRENT_VERSION Then
                    oTypeHeader.nVersion = CURRENT_VERSION
                    ' A second writer on the same stream. Closing it in Finally also closes the
                    ' stream.
                    oBinaryWriter = New BinaryWriter(oStream, System.Text.Encoding.ASCII)
                    oBinaryWriter.BaseStream.Seek(0, SeekOrigin.Begin)
                    oTypeHeader.ToBinary(oBinaryWriter)
                End If

            Finally
                If oBinaryWriter IsNot Nothing Then
                    oBinaryWriter.Close()
                End If
                oBinary.Close()
                oStream.Close()
            End Try

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    Public Sub SetFileCorruptedFlag(ByVal nCorrupted As enuCorruptedData)
        ' This function set the file corrupted flag to the one provided.
        ' It is used when marking the cache as being corrupted.
        Dim s As String = String.Empty
        Dim oStream As Stream
        Dim oTypeHeader As TypeOneFileHeader

        Try

            Dim oBinaryWriter As BinaryWriter = Nothing

            If Not File.Exists(msFileName) Then Exit Sub

            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.ReadWrite)

            Dim oBinary As BinaryReader = New BinaryReader(oStream)

            Try
                oTypeHeader.FromBinary(oBinary)

                If oTypeHeader.nCorrupted <> nCorrupted Then
                    oTypeHeader.nCorrupted = nCorrupted
                    oBinaryWriter = New BinaryWriter(oStream, System.Text.Encoding.ASCII)
                    oBinaryWriter.BaseStream.Seek(0, SeekOrigin.Begin)
                    oTypeHeader.ToBinary(oBinaryWriter)
                End If

            Finally
                If oBinaryWriter IsNot Nothing Then
                    oBinaryWriter.Close()
                End If
                oBinary.Close()
                oStream.Close()
            End Try

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Sub

    ''' <summary>
    ''' Compares the cached copy of one symbol with database data. Symbols of other types, and
    ''' symbols whose newest bar (in the database or the cache) is older than
    ''' gdStocksLastCompleteDate, count as not corrupted. A symbol missing from the cache counts as
    ''' corrupted only if the database has bars.
    ''' </summary>
    Public Function CheckSymbolData(ByVal dCDDate As Date, ByVal tSymbol As TypeSymbol, ByVal nNumBars As Integer, _
                                    ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, _
                                    ByVal afOpenInt() As Single, ByRef sDescription As String) As enuCorruptedData
        ' Check if the symbol data match with the data coming from the CDs
        Dim s As String = String.Empty

        Try

            If Not mbFileLoaded Then Return enuCorruptedData.enuNotCorrupted

            If tSymbol.nType <> mnSymbolType Then Return enuCorruptedData.enuNotCorrupted

            'TKT-2530
            If nNumBars > 0 AndAlso CompareDates(adDate(nNumBars - 1).Date, gdStocksLastCompleteDate) < 0 Then
                Return enuCorruptedData.enuNotCorrupted
            End If

            Dim oSymbolCache As COneFileSymbol

            oSymbolCache = mListData.Item(tSymbol.sSymbol.ToUpper)

            If oSymbolCache Is Nothing Then
                If nNumBars = 0 Then
                    Return enuCorruptedData.enuNotCorrupted
                Else
                    sDescription = "Symbol not found in the cache file."
                    Return enuCorruptedData.enuEntireData
                End If
            End If

            If oSymbolCache.mnNumBars > 0 AndAlso CompareDates(oSymbolCache.madDate(oSymbolCache.mnNumBars - 1).Date, gdStocksLastCompleteDate) < 0 Then
                Return enuCorruptedData.enuNotCorrupted
            End If

            Return oSymbolCache.CheckData(dCDDate, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, sDescription)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Function

    Public Sub CheckFixSymbolData(ByVal tSymbol As TypeSymbol, ByVal nNumBars As Integer, _
                                    ByVal adDate() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, _
                                    ByVal afOpenInt() As Single)
        ' Check if the symbol data match with the data coming from the CDs
        ' and if it doesn't then recache the symbol.
        ' This is used during the DB checks.
        Dim s As String = String.Empty

        Dim oSymbolCache As COneFileSymbol
        Dim enmCorrupted As enuCorruptedData
        Dim tDate As Date
        Dim atBars() As TypeBar
        Dim sDescription As String

        Try

            If nNumBars > 0 Then
                ' Get the date of the last CDs
                If Not goDBCD.IsDatabaseInstalled(tSymbol.sCountry, tSymbol.nType, False) Then Exit Sub

                tDate = goDBCD.LastUpdatedDate(tSymbol.sCountry, tSymbol.nType)

                ' Only symbols whose database history reaches within 7 days of the database's last
                ' updated date are checked.
                If tDate.Subtract(adDate(nNumBars - 1)).Days > 7 Then Exit Sub
            End If

            Dim tCountryDate As Date = goDBCD.CountryDate(tSymbol.sCountry, tSymbol.nType)

            ' Pass the entire country date for the verification (Bug fix) TKT-1998
            enmCorrupted = CheckSymbolData(tCountryDate.Date, tSymbol, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, sDescription)

            If enmCorrupted = enuCorruptedData.enuNotCorrupted Then Exit Sub

            ' The corruption is recorded in the database, then the cached copy in memory is
            ' replaced with the database bars. The file changes on the next Save.
            goDBCD.SetSymbolCacheCorrupted(tSymbol, enmCorrupted, sDescription)

            oSymbolCache = mListData.Item(tSymbol.sSymbol.ToUpper)

            If oSymbolCache IsNot Nothing Then
                ConvertArraysToBars(adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumBars, atBars)

                oSymbolCache.UpdateData(atBars, nNumBars, mnMaxNumBars, True)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try
    End Sub

    Public Function CheckSymbolBar(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar) As Boolean
        ' Check if the historical bar data match with the one in the 
        ' cache file for the specified symbol
        Dim s As String = String.Empty

        Try

            ' If the file is not loaded or the symbol is not cached, the bar counts as matching.
            If Not mbFileLoaded Then Return True

            Dim oSymbolCache As COneFileSymbol = mListData.Item(tSymbol.sSymbol.ToUpper)
            If oSymbolCache Is Nothing Then Return True

            Return oSymbolCache.CheckBar(tBar)

        Catch oEx As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), s)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & s, False)
        End Try

    End Function

    Private Sub DeleteCacheCorrectionFiles()
        If goDBUpdates IsNot Nothing Then
            goDBUpdates.DeleteFiles(msCountry, mnSymbolType, enuFileType.enuCacheCorrections)
        End If
    End Sub

    ''' <summary>
    ''' A different bar limit moves the file to "_bak", since every slot size depends on that limit,
    ''' and the next CheckFile rebuilds the cache. An unreadable header moves the file to "_err" and
    ''' throws.
    ''' </summary>
    Private Sub CheckFileHeader()
        Dim oStream As Stream
        Dim oBinary As BinaryReader
        Dim oType As TypeOneFileHeader

        If File.Exists(msFileName) Then
            oStream = New FileStream(msFileName, FileMode.Open, FileAccess.Read)
            oBinary = New BinaryReader(oStream)

            Try
                Call oType.FromBinary(oBinary)
                oBinary.Close()

                If oType.nMaxNumBars <> mnMaxNumBars Then
                    Unload()
                    Dim sFileName As String = msFileName & "_bak"
                    modAppUtils.RenameFile(msFileName, sFileName, 5)
                End If
            Catch oEx As Exception
                Dim sFileName As String
                oBinary.Close()

                sFileName = msFileName & "_err"
                modAppUtils.RenameFile(msFileName, sFileName, 5)

                Throw New ApplicationException(oEx.Message, oEx)
            End Try
        End If
    End Sub

#End Region

#Region "COneFileSymbol Private class"

    ''' <summary>
    ''' One symbol's fixed-size record plus its daily bars, held in parallel arrays. mnNumBars is
    ''' the count of valid bars. The arrays can be longer than that once empty bars are skipped, so
    ''' callers must use mnNumBars and not the array length.
    ''' </summary>
    Private Class COneFileSymbol
        Implements IDisposable


#Region "Constants"

        Private Const SYM_LEN As Integer = 12
        Private Const COUNTRY_LEN As Integer = 2
        Private Const EXCHANGE_LEN As Integer = 16

#End Region

#Region "Public fields"

        Public mtSymbol As TypeSymbol

        ' Field to map the locations of the symbol entries with the prices
        Public mlSymbolOffset As Long
        ''' <summary>
        ''' An offset of 0 means the symbol has no slot in the file yet. Real offsets are never 0
        ''' because the header occupies the first bytes. The same rule applies to mlSymbolOffset.
        ''' </summary>
        Public mnBarsOffset As Integer

        Public madDate() As Date
        Public mafOpen() As Single
        Public mafHigh() As Single
        Public mafLow() As Single
        Public mafClose() As Single
        Public mafVolume() As Single
        Public mnNumBars As Integer

#End Region

#Region " Construction "

        Public Sub New(ByVal oBin As BinaryReader)
            ' Load from a binary file

            FromBinary(oBin)

        End Sub

        Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, _
                       ByVal sExchange As String, ByVal nType As enuSymbolType)


            mtSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nType)

            mlSymbolOffset = 0

        End Sub

        Public Sub New(ByVal tSymbol As TypeSymbol)

            mtSymbol = tSymbol
            mlSymbolOffset = 0

        End Sub


#End Region

#Region " Binary import/export "
        ''' <summary>
        ''' mlSymbolOffset is taken from the stream position before reading, so SaveSymbolInfo can
        ''' later rewrite the record in place. The stream must already sit at the start of the
        ''' record.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As BinaryReader)
            ' Loads the data from the stream

            mlSymbolOffset = oBin.BaseStream.Position
            ' Fixed-width fields are space-padded on disk. Trailing spaces are trimmed and the
            ' text is upper-cased, so list keys built from sSymbol are upper case.
            mtSymbol.sSymbol = New String(oBin.ReadChars(SYM_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.sCountry = New String(oBin.ReadChars(COUNTRY_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.sExchange = New String(oBin.ReadChars(EXCHANGE_LEN)).TrimEnd(TRIM_CHAR).ToUpper
            mtSymbol.nType = CType(oBin.ReadByte, enuSymbolType)

            ' Save the number of bars for future updates purposes
            mnBarsOffset = oBin.ReadInt32

        End Sub
        ''' <summary>
        ''' The writer must already be at the record's offset; mlSymbolOffset is set from that
        ''' position.
        ''' </summary>
        Public Sub ToBinary(ByVal oBin As BinaryWriter)
            ' Saves the data to the stream

            ' Assume the file is properly positioned already and just go ahead
            ' Be careful of the order of operations when creating the file

            mlSymbolOffset = oBin.BaseStream.Position
            ' Values must fit in 12, 2 and 16 characters. PadRight never truncates, so a longer
            ' value would shift every byte after it. With the ASCII writer each character takes
            ' one byte, and characters outside ASCII are written as '?'.
            oBin.Write(mtSymbol.sSymbol.PadRight(SYM_LEN).ToCharArray)
            oBin.Write(mtSymbol.sCountry.PadRight(COUNTRY_LEN).ToCharArray)
            oBin.Write(mtSymbol.sExchange.PadRight(EXCHANGE_LEN).ToCharArray)
            oBin.Write(CType(mtSymbol.nType, Byte))
            ' Only the file position of the bar block is stored. mlSymbolOffset is recovered from
            ' the stream position when the record is read.
            oBin.Write(mnBarsOffset)

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' For an empty symbol, copies every bar except all-zero ones. Otherwise, existing bars
        ''' from the first new date onward are replaced by the new bars. Example: if cached bars
        ''' cover days 1 to 10 and new bars start at day 8, days 1 to 7 are kept and the new bars
        ''' follow. New bars starting exactly at the first cached date replace everything.
        ''' </summary>
        Public Sub AppendBars(ByVal atBars() As TypeBar, ByVal nNumBars As Integer)

            Dim nIndex As Integer

            If mnNumBars = 0 Then

                AllocateData(nNumBars, False)

                For nIndex = 0 To nNumBars - 1

                    If atBars(nIndex).tQuote.fOpen <> 0 OrElse atBars(nIndex).tQuote.fHigh <> 0 OrElse _
                            atBars(nIndex).tQuote.fLow <> 0 OrElse atBars(nIndex).tQuote.fClose <> 0 OrElse _
                            atBars(nIndex).tQuote.fVolume <> 0 Then

                        madDate(mnNumBars) = atBars(nIndex).dDate
                        mafOpen(mnNumBars) = atBars(nIndex).tQuote.fOpen
                        mafHigh(mnNumBars) = atBars(nIndex).tQuote.fHigh
                        mafLow(mnNumBars) = atBars(nIndex).tQuote.fLow
                        mafClose(mnNumBars) = atBars(nIndex).tQuote.fClose
                        mafVolume(mnNumBars) = atBars(nIndex).tQuote.fVolume

                        mnNumBars += 1
                    End If
                Next nIndex

            Else
                Dim nPosLast As Integer

                nPosLast = Array.BinarySearch(madDate, 0, mnNumBars, atBars(0).dDate)

                If nPosLast < 0 Then
                    nPosLast = Not nPosLast

                    ' New data that starts before the first cached bar is ignored rather than
                    ' replacing the history.
                    If nPosLast <= 0 Then GoTo NoData
                End If

                ' Erase the last bars as it will be replaced by the new ones
                mnNumBars = nPosLast

                ' Capacity counts every new bar, including all-zero ones that get skipped.
                AllocateData(nPosLast + nNumBars, True)

                ' Append the rest of the data
                For nIndex = 0 To nNumBars - 1

                    If atBars(nIndex).tQuote.fOpen <> 0 OrElse atBars(nIndex).tQuote.fHigh <> 0 OrElse _
                       atBars(nIndex).tQuote.fLow <> 0 OrElse atBars(nIndex).tQuote.fClose <> 0 OrElse _
                       atBars(nIndex).tQuote.fVolume <> 0 Then

                        madDate(mnNumBars) = atBars(nIndex).dDate
                        mafOpen(mnNumBars) = atBars(nIndex).tQuote.fOpen
                        mafHigh(mnNumBars) = atBars(nIndex).tQuote.fHigh
                        mafLow(mnNumBars) = atBars(nIndex).tQuote.fLow
                        mafClose(mnNumBars) = atBars(nIndex).tQuote.fClose
                        mafVolume(mnNumBars) = atBars(nIndex).tQuote.fVolume
                        mnNumBars += 1
                    End If
                Next nIndex
            End If
NoData:

        End Sub

        ''' <summary>
        ''' With bOverwriteAll, the history is replaced. Otherwise each new bar overwrites the bar
        ''' with the same date or is inserted in date order. Either way the result is trimmed to the
        ''' newest nMaxNumBars bars. Returns True if any bar was applied.
        ''' </summary>
        Public Function UpdateData(ByVal atBars() As TypeBar, ByVal nNumBars As Integer, _
                                    ByVal nMaxNumBars As Integer, ByVal bOverwriteAll As Boolean) As Boolean

            ' First search for the first bar in the cache and
            ' In a loop replace or insert new data into the cache symbol.
            Dim nPosFirst As Integer
            Dim nIndex As Integer

            If bOverwriteAll Then
                mnNumBars = 0
                AppendBars(atBars, nNumBars)
                UpdateData = True

            Else
                Dim nStartBar As Integer

                ' Only the newest nMaxNumBars input bars are merged: with 300 bars and a limit of
                ' 250, merging starts at index 50.
                If nNumBars > nMaxNumBars Then
                    nStartBar = nNumBars - nMaxNumBars
                Else
                    nStartBar = 0
                End If

                For nIndex = nStartBar To nNumBars - 1

                    ' First, see if the date exists by searching in the cached symbol dates
                    nPosFirst = Array.BinarySearch(madDate, 0, mnNumBars, atBars(nIndex).dDate)
                    If nPosFirst < 0 Then
                        nPosFirst = Not nPosFirst
                        If nPosFirst < 0 Then
                            '' bug fix TTP-29123
                            nPosFirst = 0
                        End If

                        ' Insert the date in the cache symbol array and move all the post-entries.
                        ReDim Preserve madDate(mnNumBars)
                        ReDim Preserve mafOpen(mnNumBars)
                        ReDim Preserve mafHigh(mnNumBars)
                        ReDim Preserve mafLow(mnNumBars)
                        ReDim Preserve mafClose(mnNumBars)
                        ReDim Preserve mafVolume(mnNumBars)

                        ' Shifts the later bars up one place to open a gap at nPosFirst.
                        Array.Copy(madDate, nPosFirst, madDate, nPosFirst + 1, mnNumBars - nPosFirst)
                        Array.Copy(mafOpen, nPosFirst, mafOpen, nPosFirst + 1, mnNumBars - nPosFirst)
                        Array.Copy(mafHigh, nPosFirst, mafHigh, nPosFirst + 1, mnNumBars - nPosFirst)
                        Array.Copy(mafLow, nPosFirst, mafLow, nPosFirst + 1, mnNumBars - nPosFirst)
                        Array.Copy(mafClose, nPosFirst, mafClose, nPosFirst + 1, mnNumBars - nPosFirst)
                        Array.Copy(mafVolume, nPosFirst, mafVolume, nPosFirst + 1, mnNumBars - nPosFirst)

                        ' And assign the data to the inserted bar
                        '   TKT-1912 bug fix: only add the date if a bar was successfully found.
                        madDate(nPosFirst) = atBars(nIndex).dDate
                        mnNumBars += 1
                    End If

                    '   TKT-1912 bug fix: only update the price if a bar was succesfully found
                    mafOpen(nPosFirst) = atBars(nIndex).tQuote.fOpen
                    mafHigh(nPosFirst) = atBars(nIndex).tQuote.fHigh
                    mafLow(nPosFirst) = atBars(nIndex).tQuote.fLow
                    mafClose(nPosFirst) = atBars(nIndex).tQuote.fClose
                    mafVolume(nPosFirst) = atBars(nIndex).tQuote.fVolume

                    UpdateData = True

                Next nIndex
            End If

            SetMaxNumBars(nMaxNumBars)

        End Function

        Public Sub SetMaxNumBars(ByVal nMaxNumBars As Integer)
            ' make sure the symbol conforms to the maximum number of bars requested
            If mnNumBars > nMaxNumBars Then
                Dim nStart As Integer

                ' Drops the oldest bars: 260 bars with a limit of 250 keep the last 250, starting
                ' from old index 10.
                nStart = mnNumBars - nMaxNumBars
                mnNumBars = nMaxNumBars

                Array.Copy(madDate, nStart, madDate, 0, mnNumBars)
                Array.Copy(mafOpen, nStart, mafOpen, 0, mnNumBars)
                Array.Copy(mafHigh, nStart, mafHigh, 0, mnNumBars)
                Array.Copy(mafLow, nStart, mafLow, 0, mnNumBars)
                Array.Copy(mafClose, nStart, mafClose, 0, mnNumBars)
                Array.Copy(mafVolume, nStart, mafVolume, 0, mnNumBars)

                ReDim Preserve madDate(0 To mnNumBars - 1)
                ReDim Preserve mafOpen(0 To mnNumBars - 1)
                ReDim Preserve mafHigh(0 To mnNumBars - 1)
                ReDim Preserve mafLow(0 To mnNumBars - 1)
                ReDim Preserve mafClose(0 To mnNumBars - 1)
                ReDim Preserve mafVolume(0 To mnNumBars - 1)
            End If
        End Sub

        Public Function ApplySplit(ByVal oSplit As CSymbolSplit) As Boolean
            ' Applies the splits in memory to historical prices.
            Dim bAdjusted As Boolean
            Dim nSplit As Integer

            If mnNumBars = 0 Then
                ApplySplit = False
                Exit Function
            End If

            For nSplit = 0 To oSplit.nNumSplits - 1

                ' A split counts as applied when AdjustForSplit returns a negative value. Once
                ' set, the flag stays True.
                bAdjusted = bAdjusted Or (AdjustForSplit(madDate, mafOpen, mafHigh, mafLow, mafClose, _
                           mafVolume, mnNumBars, oSplit.atSplits(nSplit).dDate, _
                           oSplit.atSplits(nSplit).fRatio, False, False) < 0)

            Next nSplit

            ApplySplit = bAdjusted

        End Function

        ''' <summary>
        ''' Reads the bar block at mnBarsOffset. mnNumBars is used as the write index, so it must be
        ''' 0 on entry; records built from the file start that way.
        ''' </summary>
        Public Sub ReadBars(ByVal oBin As BinaryReader)
            ' Skip directly to the beginning of the data
            oBin.BaseStream.Seek(mnBarsOffset, SeekOrigin.Begin)

            Dim nIndex As Integer
            Dim nNumBars As Integer

            nNumBars = oBin.ReadInt32()

            ' Sized to the stored count. Bars skipped below leave unused entries past mnNumBars.
            AllocateData(nNumBars, False)

            For nIndex = 0 To nNumBars - 1
                madDate(mnNumBars) = Date.FromOADate(oBin.ReadDouble())
                mafOpen(mnNumBars) = oBin.ReadSingle()
                mafHigh(mnNumBars) = oBin.ReadSingle()
                mafLow(mnNumBars) = oBin.ReadSingle()
                mafClose(mnNumBars) = oBin.ReadSingle()
                mafVolume(mnNumBars) = oBin.ReadSingle()

                ' since the file structure on the disk was changed to allow for fixed sized bar data,
                ' then there are zero'd-out bars on disk.  Don't load these bars in memory as they cause
                ' sort and other functions to fail.
                '
                If mafOpen(mnNumBars) <> 0 OrElse mafHigh(mnNumBars) <> 0 OrElse mafLow(mnNumBars) <> 0 _
                    OrElse mafClose(mnNumBars) <> 0 OrElse mafVolume(mnNumBars) <> 0 Then
                    ' DR 47732: We should ignore duplicate bar while loading cache from file as we keep insert and update file data for the symbol separate to 
                    '           avoid the duplicate data. This is because we have to give priority to file data while insert it into cache.
                    If mnNumBars = 0 OrElse Date.Compare(madDate(mnNumBars), madDate(mnNumBars - 1)) <> 0 Then
                        mnNumBars += 1
                    End If
                End If
            Next nIndex

        End Sub

        ''' <summary>
        ''' Writes the Int32 count and then, for each bar, an 8-byte OLE date and five 4-byte
        ''' singles. Only the newest nMaxNumBars bars are written so the block fits its slot: with
        ''' 300 bars and a limit of 250, bars 50 to 299 are written and the count is 250.
        ''' </summary>
        Public Sub WriteBars(ByVal oBin As BinaryWriter, ByVal nMaxNumBars As Integer)
            ' Skip directly to the beginning of the data

            ' The file must be positioned in the right place
            Dim nIndex As Integer
            Dim nStartBar As Integer
            Dim nNumBarsSave As Integer

            If mnNumBars > nMaxNumBars Then
                nStartBar = mnNumBars - nMaxNumBars
                nNumBarsSave = nMaxNumBars
            Else
                nStartBar = 0
                nNumBarsSave = mnNumBars
            End If

            ' The count comes first, so ReadBars ignores any older bars left further into the slot
            ' by a previous, longer write.
            oBin.Write(nNumBarsSave)

            ' Save the data in the array
            For nIndex = nStartBar To nStartBar + nNumBarsSave - 1
                oBin.Write(madDate(nIndex).ToOADate)
                oBin.Write(mafOpen(nIndex))
                oBin.Write(mafHigh(nIndex))
                oBin.Write(mafLow(nIndex))
                oBin.Write(mafClose(nIndex))
                oBin.Write(mafVolume(nIndex))
            Next nIndex

        End Sub

        ''' <summary>
        ''' Appends the full cached CD history up to dEndDate, then applies splits and both
        ''' correction passes from dMinDate. Splits and corrections run even when nothing was
        ''' appended.
        ''' </summary>
        Public Sub LoadCachedData(ByVal dMinDate As Date, ByVal dEndDate As Date)
            ' Loads the data from the cache CDs

            Dim atBars() As TypeBar
            Dim nNumBars As Integer


            If LoadCachedHistory(mtSymbol, dEndDate, Integer.MaxValue, atBars, nNumBars) Then
                AppendBars(atBars, nNumBars)
            End If

            ApplySplits(mtSymbol, mnNumBars, madDate, mafOpen, mafHigh, mafLow, mafClose, mafVolume)

            ApplyCorrections(mtSymbol, False, dMinDate, mnNumBars, madDate, mafOpen, mafHigh, mafLow, mafClose, _
                             mafVolume, Nothing)

            ApplyCorrections(mtSymbol, True, dMinDate, mnNumBars, madDate, mafOpen, mafHigh, mafLow, mafClose, _
                             mafVolume, Nothing)

        End Sub
        Public Sub LoadAllData(ByVal nMaxNumBars As Integer)

            Dim atBars() As TypeBar
            Dim nNumBars As Integer

            If modDataGlobal.LoadHistory(mtSymbol, Date.MaxValue, nMaxNumBars, atBars, nNumBars) Then
                AppendBars(atBars, nNumBars)
            End If

        End Sub

        Public Function LoadSavedData(ByVal nMaxNumBars As Integer) As Boolean


            Dim atBars() As TypeBar
            Dim nNumBars As Integer

            If Not LoadSavedHistoryEx(mtSymbol, nMaxNumBars, False, atBars, nNumBars) Then
                LoadSavedData = False
            Else
                AppendBars(atBars, nNumBars)
                LoadSavedData = True
            End If

        End Function

        Public Function LoadDBUpdatesData(ByVal nMaxNumBars As Integer) As Boolean
            ' Only load from the Update Files (Not the cache files)

            Dim atBars() As TypeBar
            Dim nNumBars As Integer

            If Not goDBUpdates.LoadHistory(mtSymbol, atBars, nNumBars) Then
                LoadDBUpdatesData = False
            Else
                AppendBars(atBars, nNumBars)
                SetMaxNumBars(nMaxNumBars)
                LoadDBUpdatesData = True
            End If

        End Function


        Public Function LoadDBCDData(ByVal nMaxNumBars As Integer) As Boolean
            ' Only load from the CD files

            Dim atBars() As TypeBar
            Dim nNumBars As Integer

            If Not goDBCD.LoadHistory(mtSymbol, atBars, nNumBars) Then
                LoadDBCDData = False
            Else
                AppendBars(atBars, nNumBars)
                SetMaxNumBars(nMaxNumBars)
                LoadDBCDData = True
            End If

        End Function

        ''' <summary>
        ''' Finds dEndDate or, failing that, the last bar before it. Returns 0 when dEndDate is
        ''' earlier than the first bar.
        ''' </summary>
        Public Function GetPartialData(ByVal dEndDate As Date, ByVal nNumBarsToLoad As Integer, _
                ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single) As Integer
            ' Load only the requested number of bars and the specified amount
            ' Returns the number of bars that were loaded.

            Dim nIndex As Integer = Array.BinarySearch(madDate, 0, mnNumBars, dEndDate)

            If nIndex < 0 Then
                nIndex = Not nIndex
                If nIndex <= 0 Then Return 0

                ' Last bar in the cache is the latest available if the symbol do not exists at that time
                nIndex -= 1
            End If

            Dim nFrom As Integer

            If nNumBarsToLoad <> Integer.MaxValue Then
                ' Partial loading
                nFrom = nIndex - nNumBarsToLoad + 1

                ' With short history, fewer bars are returned. Example: an end index of 30 with 50
                ' bars requested returns bars 0 to 30, 31 in all.
                If nFrom < 0 Then
                    nFrom = 0
                    nNumBarsToLoad = nIndex + 1
                End If
            Else
                ' loading all available data
                If nIndex + 1 >= mnNumBars Then
                    ' When the end is at or after the last bar, the symbol's own arrays are
                    ' returned without copying.
                    adDate = madDate
                    afOpen = mafOpen
                    afHigh = mafHigh
                    afLow = mafLow
                    afClose = mafClose
                    afVolume = mafVolume
                    Return mnNumBars
                End If


                nFrom = 0
                nNumBarsToLoad = mnNumBars
            End If


            ReDim adDate(nNumBarsToLoad - 1)
            ReDim afOpen(nNumBarsToLoad - 1)
            ReDim afHigh(nNumBarsToLoad - 1)
            ReDim afLow(nNumBarsToLoad - 1)
            ReDim afClose(nNumBarsToLoad - 1)
            ReDim afVolume(nNumBarsToLoad - 1)


            Array.Copy(madDate, nFrom, adDate, 0, nNumBarsToLoad)
            Array.Copy(mafOpen, nFrom, afOpen, 0, nNumBarsToLoad)
            Array.Copy(mafHigh, nFrom, afHigh, 0, nNumBarsToLoad)
            Array.Copy(mafLow, nFrom, afLow, 0, nNumBarsToLoad)
            Array.Copy(mafClose, nFrom, afClose, 0, nNumBarsToLoad)
            Array.Copy(mafVolume, nFrom, afVolume, 0, nNumBarsToLoad)

            Return nNumBarsToLoad

        End Function

        ''' <summary>
        ''' Walks both series from the newest bar backwards, skipping all-zero bars on either side,
        ''' and stops at the first date or price difference. Only bars the two series share are
        ''' compared, so extra older bars on one side are not reported.
        ''' </summary>
        Public Function CheckData(ByVal dCDDate As Date, ByVal nNumBars As Integer, ByVal adDate() As Date, _
                                  ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, _
                                  ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, _
                                  ByRef sDescription As String) As enuCorruptedData

            Dim nCache As Integer
            Dim nData As Integer
            Dim bDifferenceFound As Boolean
            Dim bDateMismatchFound As Boolean

            ' True when exactly one of the two is empty.
            If nNumBars = 0 <> (mnNumBars = 0) Then
                sDescription = String.Format("Amount of data mismatch: DB={0}, Cache={1}", nNumBars, mnNumBars)
                Return enuCorruptedData.enuEntireData
            End If

            nCache = mnNumBars - 1
            nData = nNumBars - 1

            Do While nCache >= 0 And nData >= 0
                Dim bDataFound As Boolean = True

                If mafOpen(nCache) = 0 AndAlso mafHigh(nCache) = 0 AndAlso mafLow(nCache) = 0 AndAlso mafClose(nCache) = 0 AndAlso mafVolume(nCache) = 0 Then
                    nCache = nCache - 1
                    bDataFound = False
                End If
                If afOpen(nData) = 0 AndAlso afHigh(nData) = 0 AndAlso afLow(nData) = 0 AndAlso afClose(nData) = 0 AndAlso afVolume(nData) = 0 Then
                    nData = nData - 1
                    bDataFound = False
                End If

                If bDataFound Then
                    If CompareDates(madDate(nCache), adDate(nData)) <> 0 Then
                        bDifferenceFound = True
                        bDateMismatchFound = True
                        Exit Do
                    End If

                    If ComparePrices(mafOpen(nCache), afOpen(nData)) <> 0 OrElse _
                        ComparePrices(mafHigh(nCache), afHigh(nData)) <> 0 OrElse _
                        ComparePrices(mafLow(nCache), afLow(nData)) <> 0 OrElse _
                        ComparePrices(mafClose(nCache), afClose(nData)) <> 0 OrElse _
                        CompareSingles(mafVolume(nCache), afVolume(nData), 1.0F) <> 0 Then

                        bDifferenceFound = True
                        Exit Do
                    Else
                        nCache = nCache - 1
                        nData = nData - 1
                    End If
                End If
            Loop

            If bDifferenceFound Then
                If bDateMismatchFound Then
                    sDescription = String.Format("Dates doesn't match: Cache={0}, DB={1}", DateFormatToUS(madDate(nCache)), DateFormatToUS(adDate(nData)))
                Else
                    sDescription = String.Format("{0}: Prices doesn't match: Cache={1};{2};{3};{4};{5}, DB={6};{7};{8};{9};{10}", DateFormatToUS(madDate(nCache)), mafOpen(nCache), mafHigh(nCache), mafLow(nCache), mafClose(nCache), mafVolume(nCache), afOpen(nData), afHigh(nData), afLow(nData), afClose(nData), afVolume(nData))
                End If

                ' A difference on or before dCDDate is attributed to historical CD data; a later
                ' one to downloaded data.
                Return CInt(IIf(Date.Compare(madDate(nCache), dCDDate) <= 0, enuCorruptedData.enuHistoricalCDData, enuCorruptedData.enuDownloadedData))
            Else
                Return enuCorruptedData.enuNotCorrupted
            End If

        End Function

        Public Function CheckBar(ByVal tBar As TypeBar) As Boolean
            ' Look for the bar in the cache file. If found compare the numbers.
            ' If not found returns False
            Dim nIndex As Integer
            If mnNumBars = 0 Then Return False

            nIndex = Array.BinarySearch(madDate, 0, mnNumBars, tBar.dDate)
            If nIndex < 0 Then Return False

            Return ComparePrices(mafOpen(nIndex), tBar.tQuote.fOpen) = 0 AndAlso _
                   ComparePrices(mafHigh(nIndex), tBar.tQuote.fHigh) = 0 AndAlso _
                   ComparePrices(mafLow(nIndex), tBar.tQuote.fLow) = 0 AndAlso _
                   ComparePrices(mafClose(nIndex), tBar.tQuote.fClose) = 0 AndAlso _
                   CompareSingles(mafVolume(nIndex), tBar.tQuote.fVolume, 1.0F) = 0
        End Function

        Public Function CompareLastDateTo(ByVal oSymbol As COneFileSymbol) As Integer
            ' Compares the last date in the symbol with the last date
            ' in the specified symbol. If they are equal returns 0
            ' If the specified symbol is newest returns -1
            ' If the target symbol is newest returns 1
            ' Data cases are included:(Symbols with no data)

            If oSymbol.mnNumBars = 0 And mnNumBars = 0 Then
                ' No bars in both symbols so they are considered equal
                CompareLastDateTo = 0
                Exit Function

            ElseIf mnNumBars = 0 And oSymbol.mnNumBars > 0 Then
                ' If this symbol does not have bars but the one specified does
                ' consider it the most recent
                CompareLastDateTo = -1
                Exit Function

            ElseIf oSymbol.mnNumBars = 0 And mnNumBars > 0 Then
                ' If the other symbol does not have bars then consider this symbol the latest
                CompareLastDateTo = 1
                Exit Function
            End If

            ' Now we have symbols with data in both so compare the dates
            CompareLastDateTo = madDate(mnNumBars - 1).CompareTo(oSymbol.madDate(oSymbol.mnNumBars - 1))

        End Function

        ''' <summary>
        ''' 12 + 2 + 16 + 1 + 4 = 35 bytes per symbol record. With the 22-byte header, symbol record
        ''' i sits at 22 + 35 × i, so record 3 starts at byte 127.
        ''' </summary>
        Public Shared Function SymbolSize() As Integer

            SymbolSize = SYM_LEN + COUNTRY_LEN + EXCHANGE_LEN + _
                         1 * Len(CType(Nothing, Byte)) + _
                         1 * Len(CType(Nothing, Integer))

        End Function

        ''' <summary>
        ''' A bar block is an Int32 count followed by room for nNumBars bars. The slot is sized from
        ''' the bar limit, not from the symbol's actual count, so every slot has the same length and
        ''' can be rewritten in place.
        ''' </summary>
        Public Shared Function DataSize(ByVal nNumBars As Integer) As Integer
            DataSize = Len(CType(Nothing, Integer)) + nNumBars * TypeBar.Size(enuPriceType.enuOHLC)
        End Function


        ''' <summary>
        ''' Frees the bars only. The name and file offsets remain, so the record can still be saved
        ''' in place.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            mnNumBars = 0
            madDate = Nothing
            mafOpen = Nothing
            mafHigh = Nothing
            mafLow = Nothing
            mafClose = Nothing
            mafVolume = Nothing
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Never changes mnNumBars. With bPreserve False the old bars are discarded, so the caller
        ''' must reset the count itself.
        ''' </summary>
        Private Sub AllocateData(ByVal nNumBars As Integer, ByVal bPreserve As Boolean)
            ' allocates a specific number of bars
            If bPreserve Then
                ReDim Preserve madDate(nNumBars - 1)
                ReDim Preserve mafOpen(nNumBars - 1)
                ReDim Preserve mafHigh(nNumBars - 1)
                ReDim Preserve mafLow(nNumBars - 1)
                ReDim Preserve mafClose(nNumBars - 1)
                ReDim Preserve mafVolume(nNumBars - 1)
                ' If bPreserve is True we don't need to reset mnNumBars
            Else
                ReDim madDate(nNumBars - 1)
                ReDim mafOpen(nNumBars - 1)
                ReDim mafHigh(nNumBars - 1)
                ReDim mafLow(nNumBars - 1)
                ReDim mafClose(nNumBars - 1)
                ReDim mafVolume(nNumBars - 1)
                ' Do not set it to zero to maintain the previous value
            End If

        End Sub

#End Region

    End Class

#End Region

End Class
