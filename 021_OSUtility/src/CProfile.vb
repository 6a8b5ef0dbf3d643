' Holds one profile's identity and settings and exposes them as COM-visible properties, several of
' which also implement IWorld. Setting Name derives the short name and the profile's .otp database
' path, and ConfigurationDatabase then chooses either that path or the shared configuration
' database according to the global-scope flag. Most mode, type, scope and description getters call
' Initialize before reading their field, while the DSS, scope and description setters write
' straight through moIni so the stored settings follow each change. Getters wrap their read in a
' filtered Try, so a failure is logged and the property returns its type's default; setters have
' no such guard. A pipe-delimited grey list is built by GreyColumn and emptied by GreyReset.
' Dispose releases moIni and the update queries and clears the initialized flag, after which
' setters that use moIni would throw because it is Nothing.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports EldeLin.modUtils
Imports EldeLin.modOTError
Imports EldeLin.modOTFileIO
Imports EldeLin.ModOTRegistry
Imports EldeLin.modRegistryCrypt

Imports EldeLin.ModXMLSerialize
Imports EldeLin.ModExceptions
Imports EldeLin.modCrypto
Imports EldeLin.enuErrorLogLevel

Imports EldeLin

<ComClass(CProfile.ClassId, CProfile.InterfaceId)> _
Partial Public Class CProfile
    Implements IDisposable, IWorld

    ''' <summary>
    ''' COM class and interface GUIDs consumed by the ComClass attribute on the class; changing
    ''' either one changes the COM identity under which CProfile is registered.
    ''' </summary>
    Public Const ClassId As String = "37B8245F-D5E5-4D5A-BDE7-9FB3CEED8048"
    Public Const InterfaceId As String = "E02B52EE-7830-4632-96EE-D6C43536B7C5"

#Region "Public Variables"
    ''' <summary>
    ''' Only enuNone (0) is defined, so a default-initialized Settings.nRetraceMode already equals
    ''' enuNone.
    ''' </summary>
    Public Enum enuRetraceBehaviorMode
        enuNone = 0
    End Enum

    'Scans as well...
    Public Structure Settings
        ''' <summary>
        ''' Value-type bundle of per-category processing switches plus backtest length and type;
        ''' because it is a Structure, assigning it to another variable copies every field.
        ''' </summary>
        Dim bProcessDR As Boolean
        Dim bProcessDRRelative As Boolean
        Dim nRetraceMode As enuRetraceBehaviorMode
        Dim bProcessIDR As Boolean
        Dim bProcessCIR As Boolean
        Dim bProcessOSC As Boolean
        Dim bProcessCH As Boolean
        Dim bProcessMA As Boolean
        Dim nLenBT As Integer 'number of periods to give to profile assignment proc during backtest/reviewsignals
        ''' <summary>
        ''' Declared As Object, so any value, including Nothing, can be stored here and readers must
        ''' convert it themselves.
        ''' </summary>
        Dim nBTType As Object 'Backtest type
    End Structure
#End Region

#Region "Private Members"
    Private moDSSSettings As CProfileDSSSettings

    ''' <summary>
    ''' Change timestamps that callers set through ChangedData, ChangedSignals and ChangedBackTest;
    ''' only the backtest one is adjusted when read, being pulled back to the current time if it
    ''' lies in the future.
    ''' </summary>
    Private mdChangedData As DateTime
    Private mdChangedSignals As DateTime
    Private mdChangedBackTest As DateTime  'IDs new backtested signals (added to those existing db), which forces db save on close procedure (in CProfiles)

    Private mnProfileType As enuProfileType

    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Text form of the symbol type, returned by SymbolType after Initialize runs; mnSymbolType is
    ''' the enum form, returned by SymbolTypeEnum without calling Initialize.
    ''' </summary>
    Private msSymbolType As String

    Private mnProfileMode As enuProfileMode 'whether or not the current profile is a realtime profile or a longterm profile
    ''' <summary>
    ''' When True, ConfigurationDatabase returns the shared configuration database path instead of
    ''' this profile's own file.
    ''' </summary>
    Private mbGlobalScope As Boolean


    ''' <summary>
    ''' Built by the Name setter as AppPath\PROFILES\&lt;name&gt;.otp and returned unchanged by both
    ''' ProfileDatabase and ProfileDB.
    ''' </summary>
    Private msProfileDatabase As String


    Private mtSettings As TypeAnalyzeSettings
    Private mbProcessDSS As Boolean
    Private mbFLUsesDSSView As Boolean
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Settings store written by the ProcessDSS, FLUsesDSSView, GlobalScope and Description
    ''' setters; Dispose disposes it and sets it to Nothing, after which those setters would raise a
    ''' NullReferenceException.
    ''' </summary>
    Private moIni As CIni 'Added for storing and serializing
    Private msDescription As String
#End Region

#Region "Public Methods"
    Public Property Name() As String Implements IWorld.Name
        Get
            Dim sNativeStack As String = String.Empty

            ' The When filter runs FilterNativeException with the exception pointers before the
            ' stack unwinds; only exceptions it accepts are caught and logged with the native
            ' stack text appended, and the property then returns its default. The same pattern
            ' guards every getter below.
            Try
                Name = msProfileName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal sProfileName As String)

            'do not allow duplicate profile short names for different profiles.  this is sort of
            'a safety that prevents larger problems from occuring with duplicate short names
            'in the registry.  when a new profile is created and an existing profile exists with
            'the same short name, this code changes the new short name to be unique
            msProfileName = sProfileName

            msProfileShortName = UniqueProfileShortName(sProfileName, "1")
            ' Built from the full name, not the short name, so a profile named Daily maps to
            ' AppPath\PROFILES\Daily.otp whatever UniqueProfileShortName returned.
            msProfileDatabase = AppPath & "\PROFILES\" & msProfileName & ".otp"

        End Set
    End Property


    ''' <summary>
    ''' Teardown runs in a fixed order: dispose moIni, drop the reference, clear the pending update
    ''' queries, then clear mbInitialized; a second call skips the dispose because moIni is already
    ''' Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeStack As String = String.Empty

        Try
            'for reaccessing the current profile and its child objects

            If moIni IsNot Nothing Then
                moIni.Dispose()
            End If

            moIni = Nothing
            mcolUpdateQueries.Clear()

            ' Reset last, so the flag is cleared only after the resources are released; if an
            ' earlier step throws and the filter catches it, the flag stays set.
            mbInitialized = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public ReadOnly Property DSSSettings() As CProfileDSSSettings
        Get
            Dim sNativeStack As String = String.Empty

            Try
                DSSSettings = moDSSSettings
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property




    Public Property ProcessDSS() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ProcessDSS = mbProcessDSS
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)

            ' The field is updated before the save, so if SaveData throws, the in-memory value has
            ' still changed and the exception reaches the caller because this setter has no Try.
            mbProcessDSS = Value
            moIni.SaveData("DSS", "Process", mbProcessDSS)

        End Set
    End Property

    Public Property FLUsesDSSView() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                FLUsesDSSView = mbFLUsesDSSView
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)

            ' Saved before the field is assigned, the reverse of ProcessDSS, so a failed save
            ' leaves mbFLUsesDSSView at its old value.
            moIni.SaveData("DSS", "FLUsesDSSView", Value)
            mbFLUsesDSSView = Value

        End Set
    End Property

    Public Property Shortname() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Shortname = msProfileShortName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal sName As String)

            ' Assigned verbatim; unlike the Name setter, this path does not go through
            ' UniqueProfileShortName, so a duplicate short name is not adjusted here.
            msProfileShortName = sName

        End Set
    End Property

    Public ReadOnly Property ProfileDatabase() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Returns the same field as ProfileDB, so the two properties always agree.
                ProfileDatabase = msProfileDatabase
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property ProfileType() As enuProfileType
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Initialize(False) is called on every read of this property, not only the first.
                Initialize(False)
                ProfileType = mnProfileType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get

    End Property
    Public ReadOnly Property SymbolType() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                SymbolType = msSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property
    Public ReadOnly Property SymbolTypeEnum() As enuSymbolType
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Unlike SymbolType, this getter does not call Initialize, so it returns whatever
                ' mnSymbolType holds at the moment, which may still be the enum default.
                SymbolTypeEnum = mnSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property ProfileDB() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ProfileDB = msProfileDatabase
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public Property GlobalScope() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                GlobalScope = mbGlobalScope
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal bScope As Boolean)

            'Global Profiles can be utilized by all DB Profiles.  Global profiles have registry values declared in
            'the HKLM registry instead of the more standard HKCU

            Initialize(True)

            ' Initialize(True) runs before the save, and the value is persisted under
            ' PROFILE_SECT_DESC before the field changes, so a failed save leaves mbGlobalScope
            ' unchanged and the exception reaches the caller.
            moIni.SaveData(PROFILE_SECT_DESC, PROFILE_GLOBAL, bScope)
            mbGlobalScope = bScope

        End Set
    End Property


    ''' <summary>
    ''' Initialize runs first so that the choice is made on mbGlobalScope as it stands after
    ''' initialization; on a caught exception the function returns Nothing.
    ''' </summary>
    Public Function ConfigurationDatabase() As String
        Dim sNativeStack As String = String.Empty

        Try
            Initialize(False)
            If mbGlobalScope Then
                ConfigurationDatabase = goGlobals.ConfigDatabasePath
            Else
                ConfigurationDatabase = msProfileDatabase
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Public ReadOnly Property SignalsRunDate() As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' When this object is the program-wide current profile (goProfile, compared by
                ' reference), the date is read from goProfileIni; any other profile initializes
                ' itself and reads its own moIni. Both reads pass #1/1/1998# as the default for
                ' the Signal Date Long entry.
                If goProfile Is Me Then
                    SignalsRunDate = goProfileIni.LoadData(INI_SECT_TASK_LIST, "Signal Date Long", #1/1/1998#)
                Else
                    Initialize(True)
                    SignalsRunDate = moIni.LoadData(INI_SECT_TASK_LIST, "Signal Date Long", #1/1/1998#)
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public Sub GreyReset()
        Dim sNativeStack As String = String.Empty

        Try
            ' Emptying the list makes every later GreyColumn read return False until names are
            ' added again.
            msProfileList = ""
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    ''' <summary>
    ''' Membership test against msProfileList, where each entry is wrapped as |name|. The getter
    ''' reduces sProfile to its base name when CPeriod.DeductPrefix returns True, but the setter
    ''' stores the name as given, so a name stored with a prefix is searched for by its base name
    ''' and is not found unless that base name was stored too.
    ''' </summary>
    Public Property GreyColumn(ByVal sProfile As String) As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short
            Dim sBaseProfileName As String

            Try
                If CPeriod.DeductPrefix(sProfile, nPeriodicity, nCompression, sBaseProfileName) Then sProfile = sBaseProfileName

                ' Example: after setting A and then B, the list is |A||B|; looking up B finds |B|
                ' at position 4, so the result is True, while looking up AB finds nothing and
                ' returns False.
                If InStr(msProfileList, "|" & sProfile & "|") > 0 Then GreyColumn = True Else GreyColumn = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal bFlag As Boolean)

            ' Only True adds a name; setting False never removes one, and setting the same name
            ' twice appends a second copy without changing lookups. Entries are cleared only by
            ' GreyReset.
            If bFlag Then msProfileList = msProfileList & "|" & sProfile & "|"

        End Set
    End Property

    Public Property ChangedData() As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ChangedData = mdChangedData
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal dNewDate As Date)

            mdChangedData = dNewDate

        End Set
    End Property
    Public Property ChangedSignals() As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ChangedSignals = mdChangedSignals
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal dNewDate As Date)

            mdChangedSignals = dNewDate

        End Set
    End Property

    Public Property ChangedBackTest() As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' A stored date later than Now is replaced with goGlobals.OT_Now() and written
                ' back, so reading this property can change the field; the comparison uses the
                ' system clock, while the replacement value comes from OT_Now.
                If mdChangedBackTest > Now Then mdChangedBackTest = goGlobals.OT_Now()
                ChangedBackTest = mdChangedBackTest
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal dNewDate As Date)

            mdChangedBackTest = dNewDate

        End Set
    End Property

    Public ReadOnly Property ProfileMode() As enuProfileMode Implements IWorld.ProfileMode
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Initialize runs before the field is read, as in the IsEODProfile, IsRTProfile
                ' and IsTestProfile getters that follow, each of which compares mnProfileMode with
                ' a single enuProfileMode value.
                Initialize(False)
                'Return the profile mode for this profile
                ProfileMode = mnProfileMode
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property
    Public ReadOnly Property IsEODProfile() As Boolean Implements IWorld.IsEODProfile
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                IsEODProfile = (mnProfileMode = enuProfileMode.enuEOD)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property
    Public ReadOnly Property IsRTProfile() As Boolean Implements IWorld.IsRTProfile
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                IsRTProfile = (mnProfileMode = enuProfileMode.enuRT)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property IsOmniScanProfile() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                'Return whether the profile is an OmniScan or Live Scans profile ...
                IsOmniScanProfile = (mnProfileMode = enuProfileMode.enuEOD)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property IsTestProfile() As Boolean Implements IWorld.IsTestProfile
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                IsTestProfile = (mnProfileMode = enuProfileMode.enuTest)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property IsUsingRTLoadSave() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                'If the addin mode is RT or if the profile is formatted for longterm real time then
                IsUsingRTLoadSave = AllowsIntradayPeriodicities
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property AllowsIntradayPeriodicities() As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Initialize(False) is reached more than once per read here: once directly, again
                ' through IsRTProfile, and a third time through IsTestProfile when IsRTProfile is
                ' False, because OrElse evaluates its right side only in that case.
                Initialize(False)
                ' Realtime and test profiles always allow intraday periodicities, and any other
                ' mode defers to goGlobals.DalrizaInternal.
                If (IsRTProfile OrElse IsTestProfile) Then AllowsIntradayPeriodicities = True Else AllowsIntradayPeriodicities = goGlobals.DalrizaInternal
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    Public Property Description() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                Initialize(False)
                Description = msDescription
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal sDescription As String)

            ' The field is set before SaveData, as in ProcessDSS, and this setter calls no
            ' Initialize, so moIni must already exist when it runs.
            msDescription = sDescription
            moIni.SaveData(PROFILE_SECT_DESC, PROFILE_ITEM_DESC, sDescription)

        End Set
    End Property

    Public ReadOnly Property MinPeriodicity() As enuPeriodicity Implements IWorld.MinPeriodicity
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Neither MinPeriodicity nor MinCompression calls Initialize; both return their
                ' fields as currently held.
                MinPeriodicity = mnMinPeriodicity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

    End Property

    Public ReadOnly Property MinCompression() As Short Implements IWorld.MinCompression
        Get
            Dim sNativeStack As String = String.Empty

            Try
                MinCompression = mnMinCompression
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

    End Property

    Public ReadOnly Property BTLength() As Integer
        Get
            Dim sNativeStack As String = String.Empty

            Try
                ' Reads nLenBT from mtSettings, which is a TypeAnalyzeSettings, not from the
                ' Settings structure declared in this class.
                BTLength = mtSettings.nLenBT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

#End Region

End Class
