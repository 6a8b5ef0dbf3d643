' Exposes CGlobals' run-mode flags, game and lab dates, the configuration path, open DAO
' databases, the profile list and references to pluggable modules as read/write properties. Every
' getter except the two auto-implemented table-name properties returns its backing value inside a
' Try. That Try's Catch filter hands the native exception pointers to
' EldeLin.modOTError.FilterNativeException, and when the filter accepts, LogError records both
' stacks and the getter ends with its type's default value. Setters store the value directly with
' no guard. Some properties are not per-instance: gbExit, goMouseVB6 and goOmniDataDownload go
' through module-level variables, and goIni and goIniVB6 share one field.
Imports System.Runtime.InteropServices

Partial Public Class CGlobals

#Region "Members"
#End Region

#Region "Public Properties"

    Public Property OmniDataDividendsAdjustment As Boolean
        Get
            ' Starts empty so that LogError still receives a defined string if the filter does not
            ' fill in any native details.
            Dim sNativeInfo As String = String.Empty
            ' The field read itself is not expected to fail; the Try routes any exception raised
            ' here through the filter. A When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers() can still see the faulting context at that point.
            Try
                Return mbOmniDataDividendsAdjustment
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' VB fills Err.Number and Err.Description from ex on entering the Catch. After
                ' logging, control falls past End Try and reaches End Get with no Return, so the
                ' caller gets False instead of an exception. If the filter returns False, this
                ' Catch is skipped and the exception propagates to the caller without being logged
                ' here.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' The setter has no Try, so nothing thrown while setting passes through the
            ' native-exception filter or LogError.
            mbOmniDataDividendsAdjustment = value
        End Set
    End Property

    ''' <summary>
    ''' This flag is stored separately from OmniDataDividendsAdjustment, and setting one never
    ''' changes the other.
    ''' </summary>
    Public Property OmniDataDistributionsAdjustment As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbOmniDataDistributionsAdjustment
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbOmniDataDistributionsAdjustment = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain flag with no side effects. Setting it does not touch GameModeShowSymbols,
    ''' GameModeShowGroups or GameMarketDate.
    ''' </summary>
    Public Property ServerGameMode As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbServerGameMode
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbServerGameMode = value
        End Set
    End Property

    ''' <summary>
    ''' This is independent of ServerGameMode in the code shown here, so it can be True while game
    ''' mode is off.
    ''' </summary>
    Public Property GameModeShowSymbols As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbGameModeShowSymbols
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbGameModeShowSymbols = value
        End Set
    End Property

    ''' <summary>
    ''' This is stored separately from GameModeShowSymbols, so both flags, one of them, or neither
    ''' can be set.
    ''' </summary>
    Public Property GameModeShowGroups As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbGameModeShowGroups
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbGameModeShowGroups = value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not check that value is a defined enuBadTicksFilter member, so any
    ''' underlying integer is stored as given. On a logged failure, the getter returns the enum's
    ''' zero value.
    ''' </summary>
    Public Property BadTicksFilter As EldeLin.enuBadTicksFilter
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnBadTicksFilter
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.enuBadTicksFilter)
            mnBadTicksFilter = value
        End Set
    End Property

    ''' <summary>
    ''' On a logged failure, this returns Nothing for Date, which is Date.MinValue, not an error.
    ''' </summary>
    Public Property GameMarketDate As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdGameMarketDate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdGameMarketDate = value
        End Set
    End Property

    ''' <summary>
    ''' This is kept apart from GameMarketDate, so lab mode and game mode can each sit on a
    ''' different market date.
    ''' </summary>
    Public Property LabMarketDate As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdLabMarketDate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdLabMarketDate = value
        End Set
    End Property

    ''' <summary>
    ''' This holds only the path text. Assigning it does not open, close or replace gdbConfig, so
    ''' the path and the open database can fall out of step until the caller reopens.
    ''' </summary>
    Public Property ConfigDatabasePath() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msConfigDatabase
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            msConfigDatabase = value
        End Set
    End Property

    ' Names of the scan lists' definition table (system lists database) and of the profile's lists table (084_RaltaTra).
    Public Property gsSymbolListTable As String = "Lists"
    ''' <summary>
    ''' This is an auto-implemented property, so reads and writes skip the Try and filter used by
    ''' the other properties.
    ''' </summary>
    Public Property gsProfileListTable As String = "OmniScanLists"

    ''' <summary>
    ''' This exempts the member from CLS compliance checks, since its type comes from the dao
    ''' library. The same attribute is repeated on gdbConfig and gdbSymbols.
    ''' </summary>
    <CLSCompliant(False)>
    Public Property gdbProfile As dao.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This returns the stored Database reference itself, so every caller shares one
                ' object, and closing it through any caller closes it for all of them.
                Return mdbProfile
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As dao.Database)
            ' The previous Database is simply dropped from this property and is not closed here.
            ' Assigning Nothing is accepted, and later reads then return Nothing.
            mdbProfile = value
        End Set
    End Property

    <CLSCompliant(False)>
    Public Property gdbConfig As dao.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdbConfig
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As dao.Database)
            ' As with gdbProfile, replacing the handle does not close the one it displaces.
            mdbConfig = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain Boolean flag; the getter and setter do nothing else.
    ''' </summary>
    Public Property GroupTrader As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbGroupTrader
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbGroupTrader = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes EldeLin.modOTError.gbExitingApplication rather than a field of this object,
    ''' so it is shared process state. It is separate from ExitStarted, which lives in
    ''' mbExitStarted; setting one never changes the other.
    ''' </summary>
    Public Property gbExit As Boolean
        Get
            ' The pattern is the same as the other getters, but the value read is the shared
            ' module flag, so a logged failure here returns False for every caller's view of exit
            ' state.
            Dim sNativeInfo As String = String.Empty
            Try
                Return EldeLin.modOTError.gbExitingApplication
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            EldeLin.modOTError.gbExitingApplication = value
        End Set
    End Property

    Public Property ExitStarted As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This reads the per-instance mbExitStarted only, so setting gbExit leaves this
                ' value unchanged.
                Return mbExitStarted
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbExitStarted = value
        End Set
    End Property

    ''' <summary>
    ''' This is one of several lab-mode flags, each stored in its own field. Setting one does not
    ''' change the others or LabModeStartDate.
    ''' </summary>
    Public Property LabShowPatterns As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbLabShowPatterns
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbLabShowPatterns = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain flag; setting it performs no dump itself.
    ''' </summary>
    Public Property LabmodeDump As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbLabmodeDump
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbLabmodeDump = value
        End Set
    End Property

    ''' <summary>
    ''' No ordering check links this to LabModeEndDataDate. A start later than the end is stored as
    ''' given, and a logged failure yields Date.MinValue.
    ''' </summary>
    Public Property LabModeStartDate As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdLabModeStartDate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdLabModeStartDate = value
        End Set
    End Property

    ''' <summary>
    ''' This is set independently of LabModeStartDate and LabMarketDate, and the setter does not
    ''' compare them.
    ''' </summary>
    Public Property LabModeEndDataDate As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdLabModeEndDataDate
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdLabModeEndDataDate = value
        End Set
    End Property

    ''' <summary>
    ''' This is separate from LabShowPatterns, and setting it does not change that flag.
    ''' </summary>
    Public Property LabModePatternStats As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbLabModePatternStats
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbLabModePatternStats = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain Boolean flag with no side effects in its getter or setter.
    ''' </summary>
    Public Property LanraFen As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbLanraFen
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbLanraFen = value
        End Set
    End Property

    ''' <summary>
    ''' This is a plain Boolean flag; the setter stores it with no other effect.
    ''' </summary>
    Public Property OnDemand As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbOnDemand
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            mbOnDemand = value
        End Set
    End Property

    ''' <summary>
    ''' Like BadTicksFilter, this stores any enuPeriodicity value, including undefined ones, without
    ''' validation.
    ''' </summary>
    Public Property MainPeriodicity As EldeLin.enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnMainPeriodicity
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.enuPeriodicity)
            mnMainPeriodicity = value
        End Set
    End Property

    ''' <summary>
    ''' This is a Short, so values must lie between -32768 and 32767. A larger Integer assigned by a
    ''' caller overflows at the conversion, before this setter runs. Zero and negatives are stored
    ''' as given.
    ''' </summary>
    Public Property MainCompression As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mnMainCompression
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Short)
            mnMainCompression = value
        End Set
    End Property

    ''' <summary>
    ''' This stores the text verbatim: no trailing separator is added and nothing checks that the
    ''' folder exists.
    ''' </summary>
    Public Property SymbolDir() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msSymbolDir
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            msSymbolDir = value
        End Set
    End Property

    ''' <summary>
    ''' This holds a Database handle like gdbProfile and gdbConfig. The setter neither opens nor
    ''' closes anything, and SymbolDir is not consulted.
    ''' </summary>
    <CLSCompliant(False)>
    Public Property gdbSymbols As dao.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mdbSymbols
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As dao.Database)
            mdbSymbols = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the SortedList itself, not a copy. Adding or removing profiles through
    ''' any caller changes the one list all callers see, and assigning Nothing is accepted.
    ''' </summary>
    Public Property gcolProfiles As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mcolProfiles
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As SortedList)
            mcolProfiles = value
        End Set
    End Property

    ''' <summary>
    ''' Obsolete makes the compiler warn at each use of this property, but reads and writes still go
    ''' to the same goMouse variable.
    ''' </summary>
    <Obsolete("Use goMouse directly!")>
    Public Property goMouseVB6() As CBusy
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' DirectCast requires the runtime object to be a CBusy or a subclass of it. When
                ' goMouse holds another type, an InvalidCastException is raised here and goes
                ' through the filter; when goMouse is Nothing, Nothing is returned.
                Return DirectCast(EldeLin.modMain.goMouse, CBusy)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As CBusy)
            ' Writes the module-level goMouse directly, so the change is seen by every reader of
            ' EldeLin.modMain.goMouse, not just through this property.
            EldeLin.modMain.goMouse = value
        End Set
    End Property

    ''' <summary>
    ''' This shares the moIni field with goIniVB6, so an assignment through either property is seen
    ''' by both.
    ''' </summary>
    Public Property goIni() As CIni
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIni
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As CIni)
            moIni = value
        End Set
    End Property

    ''' <summary>
    ''' This is an obsolete view of moIni typed as EldeLin.INSINI, kept alongside goIni.
    ''' </summary>
    <Obsolete("Please use goIni / CIni")>
    Public Property goIniVB6() As EldeLin.INSINI
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIni
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.INSINI)
            ' CType to CIni raises InvalidCastException for any INSINI implementation that is not
            ' a CIni. Only CIni instances or Nothing can therefore be stored through this
            ' property.
            moIni = CType(value, CIni)
        End Set
    End Property

    ''' <summary>
    ''' The property is typed by interface, so any implementation of EldeLin.ISeasonalityModuleBase
    ''' can be stored. Nothing is also accepted and is returned as Nothing.
    ''' </summary>
    Public Property goSeasonalityModule() As EldeLin.ISeasonalityModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moSeasonality
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.ISeasonalityModuleBase)
            moSeasonality = value
        End Set
    End Property

    ''' <summary>
    ''' This follows the same rules as goSeasonalityModule, with its own field: any
    ''' EldeLin.IMoneyZoneModuleBase implementation, or Nothing.
    ''' </summary>
    Public Property goMoneyZoneModule() As EldeLin.IMoneyZoneModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moMoneyZone
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.IMoneyZoneModuleBase)
            moMoneyZone = value
        End Set
    End Property

    ''' <summary>
    ''' This follows the same rules for EldeLin.IPairTraderModuleBase, stored in moPairTrader.
    ''' </summary>
    Public Property goPairTraderModule() As EldeLin.IPairTraderModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moPairTrader
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.IPairTraderModuleBase)
            moPairTrader = value
        End Set
    End Property

    Public Property goOmniDataDownload() As EldeLin.IOmniDataDownload
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This reads the module-level modUtilityMain.goOmniDataDownload rather than a
                ' field of this object. Code that uses that variable directly sees every change
                ' made through this property, and the reverse is also true.
                Return modUtilityMain.goOmniDataDownload
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.IOmniDataDownload)
            modUtilityMain.goOmniDataDownload = value
        End Set
    End Property
#End Region
End Class
