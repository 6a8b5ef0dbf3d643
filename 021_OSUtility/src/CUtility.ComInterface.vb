' Declares _CUtility, the COM-visible interface nested in the partial CUtility class. It fixes a
' GUID for the interface and a DispId for each member, so COM clients can bind to the utility
' methods by number. Late-bound callers resolve names to these DispIds. Early-bound callers use
' the vtable built from declaration order, so renumbering, reordering or removing a member breaks
' clients that are already compiled. Parameters use COM-friendly shapes: arrays travel as
' SAFEARRAYs, ByRef arguments carry extra results back, and enums travel as 32-bit integers.
Option Strict On
Option Explicit On
Imports EldeLin
Imports EldeLin.Exceptions
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class CUtility

#Region " COM "
    'Declaration of everything here needs be kept in sync with the _CUtility interface
    <Runtime.InteropServices.Guid("00B29F8F-F474-4D97-AA58-01BA3C8D5A34"), Runtime.InteropServices.ComVisible(True)> _
    Public Interface _CUtility
        ' Important!!
        ' new methods need to be added at the end of this list, same order as in the CUtility class
        ' GUIDs will be automatically generated
        ' to obtain the GUID for this interface, open the .tlh file and search for VTable; it will contain the interface GUID
        <Runtime.InteropServices.DispId(1)> Function ProcessIsRunning(ByVal sProcessName As String) As Boolean
        <Runtime.InteropServices.DispId(2)> Function ProcessIsRunningNET(ByVal sProcessName As String) As Boolean
        ''' <summary>
        ''' There are two outputs: the Boolean result and abRunning, which is passed ByRef so the
        ''' callee can fill or replace the caller's array. nNumProcesses is passed separately from
        ''' the bounds of the asProcessName array.
        ''' </summary>
        <Runtime.InteropServices.DispId(3)> Function AnyProcessIsRunning(ByVal asProcessName() As String, ByVal nNumProcesses As Integer, ByRef abRunning() As Boolean) As Boolean
        <Runtime.InteropServices.DispId(4)> Function PrevInstance() As Boolean
        <Runtime.InteropServices.DispId(5)> Sub SaveLogBackUp()
        ''' <summary>
        ''' PrevInstance is declared twice with different parameters. COM has no overloading, so the
        ''' type-library exporter gives this second one a decorated name, and DispIds 4 and 6 keep
        ''' the two apart for late-bound callers.
        ''' </summary>
        <Runtime.InteropServices.DispId(6)> Function PrevInstance(ByVal sProcessName As String) As Boolean
        <Runtime.InteropServices.DispId(7)> Function PrevInstanceNET() As Boolean
        <Runtime.InteropServices.DispId(8)> Function Split(ByVal sString As String, ByVal sSeparators As String) As String()
        <Runtime.InteropServices.DispId(9)> Function CleanStrategyName(ByVal sStrategyName As String) As String
        <Runtime.InteropServices.DispId(10)> Function OSDescription() As String
        <Runtime.InteropServices.DispId(11)> Function GetDirectoryCommonApplicationData() As String
        <Runtime.InteropServices.DispId(12)> Function GetAssociatedProgram(ByVal sFileExtension As String) As String
        <Runtime.InteropServices.DispId(13)> Sub ReplaceFiles(ByVal sRootPath As String, ByVal sBackupDir As String, ByVal sExtension As String, ByVal sIniDBPath As String, ByVal sIniTable As String, ByVal sIniVersionItem As String, ByVal sMessage As String, ByVal sTitle As String, ByVal bReplaceOnlyIfExists As Boolean)
        ''' <summary>
        ''' The callback arrives as an object implementing EldeLin.INSGenericCallback, passed by
        ''' interface, so a COM client can supply its own implementation. nDelay and nID are plain
        ''' 32-bit integers.
        ''' </summary>
        <Runtime.InteropServices.DispId(14)> Sub DelayCall(ByVal nDelay As Integer, ByVal nID As Integer, ByVal oFunction As EldeLin.INSGenericCallback)

        <Runtime.InteropServices.DispId(15)> Sub InitializeResults(ByVal sProfileName As String)
        <Runtime.InteropServices.DispId(16)> Sub DeleteResults(ByVal sProfileName As String)
        <Runtime.InteropServices.DispId(17)> Sub InitializeResultsDSS(ByVal sProfileName As String, ByVal bForce As Boolean)
        <Runtime.InteropServices.DispId(18)> Sub DeleteResultsDSS(ByVal sProfileName As String)
        <Runtime.InteropServices.DispId(19)> Sub SetAppPath(ByVal sPath As String)
        <Runtime.InteropServices.DispId(20)> Sub SetUserAppPath(ByVal sPath As String)
        ''' <summary>
        ''' These properties are read-only to COM because the interface declares no setter for them.
        ''' The only path-taking members here are the separate SetAppPath and SetUserAppPath subs
        ''' (DispIds 19 and 20).
        ''' </summary>
        <Runtime.InteropServices.DispId(21)> ReadOnly Property AppPath() As String
        <Runtime.InteropServices.DispId(22)> ReadOnly Property UserAppPath() As String

        ''' <summary>
        ''' CLSCompliant(False) marks the three members whose parameters are DAO interop types, so a
        ''' CLS-compliant assembly does not warn about them. The DAO engine and database objects are
        ''' supplied by the caller as arguments.
        ''' </summary>
        <Runtime.InteropServices.DispId(23), CLSCompliant(False)> Sub SetDBEngine(ByVal oDBEngine As DAO.DBEngine)
        <Runtime.InteropServices.DispId(24), CLSCompliant(False)> Sub SetDBResults(ByVal oDBResults As DAO.Database)
        <Runtime.InteropServices.DispId(25), CLSCompliant(False)> Sub SetDBResultsDSS(ByVal oDBResultsDSS As DAO.Database)

        ''' <summary>
        ''' Obsolete only raises a compiler warning for .NET callers. COM clients see the member
        ''' unchanged, so DispIds 26, 28 and 29 stay callable from VB6.
        ''' </summary>
        <Runtime.InteropServices.DispId(26), Obsolete("To be used only from VB6")> Sub JumpToWebVB6(ByVal sCustNumber As String, ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String)
        <Runtime.InteropServices.DispId(27)> Sub JumpToWebGXT(ByVal sSymbol As String, ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String)
        <Runtime.InteropServices.DispId(28), Obsolete("Should only be called from VB6")> Function ReadURLVB6(ByVal sURL As String) As String
        <Runtime.InteropServices.DispId(29), Obsolete("Should only be called from VB6")> Sub ProcessURLDeferred(ByVal sURL As String)


        <Runtime.InteropServices.DispId(30)> Function ReverseColorCOM(ByVal nColor As Integer) As Integer

        ''' <summary>
        ''' Success comes back as the Boolean, and the dimensions come back through the two ByRef
        ''' Integers. A caller must pass variables, not expressions, to receive them.
        ''' </summary>
        <Runtime.InteropServices.DispId(31)> Function GetBitmapSize(ByVal sBitmapPath As String, ByRef nWidth As Integer, ByRef nHeight As Integer) As Boolean
        <Runtime.InteropServices.DispId(32)> Function SingleToUSVB6(ByVal fValue As Single) As String
        <Runtime.InteropServices.DispId(33)> Function DoubleToUSVB6(ByVal fValue As Double) As String
        ''' <summary>
        ''' The parameter is Integer because a VB6 Long is 32 bits, the same size as a .NET Integer.
        ''' This function and the two above it each return the value as a String.
        ''' </summary>
        <Runtime.InteropServices.DispId(34)> Function LongToUSVB6(ByVal nValue As Integer) As String

        <Runtime.InteropServices.DispId(35)> Function AvailableMemory() As Integer
        <Runtime.InteropServices.DispId(36)> Function ConsumedMemory() As Integer
        <Runtime.InteropServices.DispId(37)> Function RunningLowOnMemory(ByVal bForceGC As Boolean, ByVal nMaxAllowed As Integer, ByRef nAvailable As Integer, ByRef nConsumed As Integer) As Boolean
        ''' <summary>
        ''' This is the second RunningLowOnMemory, without nMaxAllowed. As with PrevInstance, COM
        ''' sees the two as separate, renamed members told apart by DispIds 37 and 38. nAvailable
        ''' and nConsumed come back ByRef in both.
        ''' </summary>
        <Runtime.InteropServices.DispId(38)> Function RunningLowOnMemory(ByVal bForceGC As Boolean, ByRef nAvailable As Integer, ByRef nConsumed As Integer) As Boolean

        <Runtime.InteropServices.DispId(39)> Function GetMACAddress() As String
        <Runtime.InteropServices.DispId(40)> Function NeedToCompact(ByVal oINI As CIni, ByVal sSection As String, ByVal sPathDB As String) As Boolean
        <Runtime.InteropServices.DispId(41)> Function DBCompact(ByVal sPath As String) As Boolean
        <Runtime.InteropServices.DispId(42)> Sub UpdateCompactedStatistics(ByVal oIni As CIni, ByVal sSection As String, ByVal sPathDB As String)
        ''' <summary>
        ''' tCommissions is a structure passed ByRef, so it is marshaled as a record pointer and the
        ''' callee may update it; the computed value comes back as a Double.
        ''' </summary>
        <Runtime.InteropServices.DispId(43)> Function CalculateCommissions(ByRef tCommissions As TypeTradeCommissions, ByVal oProfitData As IProfitData, ByVal fEntryValue As Single, ByVal fExitValue As Single) As Double
        <Runtime.InteropServices.DispId(44)> Function SelectDirectory(ByVal sDescription As String, ByVal bAllowNewFolder As Boolean, ByRef sPath As String) As Boolean
        ''' <summary>
        ''' enuGroupVotingMethod and enuSignals are exported as type-library enums and travel as
        ''' 32-bit integers.
        ''' </summary>
        <Runtime.InteropServices.DispId(45)> Function GenerateGroupSignalVB6(ByVal nVoteMethod As enuGroupVotingMethod, ByVal fVotePct As Single, ByVal nNumSources As Integer, ByVal nNumLongs As Integer, ByVal nNumShorts As Integer) As enuSignals
        <Runtime.InteropServices.DispId(46)> Function GetDataSourceId(ByVal sServiceId As String) As String
        <Runtime.InteropServices.DispId(47)> Function DataSourceIdToName(ByVal nDataSourceId As Integer) As String
        <Runtime.InteropServices.DispId(48)> Function BadTicksFilterString(ByVal nBadTicksFilter As enuBadTicksFilter) As String

        'Added 2010/07/14 for Simulation Object ChartingSystem
        <Runtime.InteropServices.DispId(49)> Sub LoadAllTimeFrames(ByRef oIni As CIni)
        <Runtime.InteropServices.DispId(50), CLSCompliant(False)> Sub LoadAllGroups(ByRef oDb As DAO.Database)
        <Runtime.InteropServices.DispId(51)> Function GetRemovedTimeframes() As String()
        <Runtime.InteropServices.DispId(52)> Function GetRemovedGroups() As String()
        ''' <summary>
        ''' DispIds 53 and 57 are not assigned. Gaps are allowed, but a number must never be reused
        ''' for a different member, or existing clients would call the wrong one.
        ''' </summary>
        <Runtime.InteropServices.DispId(54)> ReadOnly Property GetGroups() As List(Of String)
        <Runtime.InteropServices.DispId(55)> Sub ClearTimeframesAndGroups()
        ''' <summary>
        ''' Int16 matches the VB6 Integer type. Both arrays are ByRef, so the callee can replace or
        ''' resize them for the caller.
        ''' </summary>
        <Runtime.InteropServices.DispId(56)> Function LoadPCs(ByRef anPeriod() As EldeLin.enuPeriodicity, ByRef anCompression() As Int16) As Boolean
        ''' <summary>
        ''' The Boolean reports whether parsing succeeded. The option's parts come back through the
        ''' four ByRef arguments.
        ''' </summary>
        <Runtime.InteropServices.DispId(58)> Function ParseOptionSymbol(ByVal sSymbol As String, ByRef bCall As Boolean, ByRef sUnderlyingSymbol As String, ByRef dExpirationDate As Date, ByRef fStrikePrice As Single) As Boolean
        <Runtime.InteropServices.DispId(59)> Function IsOptionSymbolDalrizaFormat(ByVal sSymbol As String) As Boolean
        <Runtime.InteropServices.DispId(60)> Function BuildOptionSymbolDalriza(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String
        <Runtime.InteropServices.DispId(61)> Function BuildOptionSymbolDalrizaFromOSI(ByVal sSymbol As String) As String
        <Runtime.InteropServices.DispId(62)> Function BuildOptionSymbolOSI(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String
        <Runtime.InteropServices.DispId(63)> Function BuildOptionName(ByVal bCall As Boolean, ByVal sUnderlyingSymbol As String, ByVal dExpirationDate As Date, ByVal fStrikePrice As Single) As String
        <Runtime.InteropServices.DispId(64)> Function OptionContractDescriptionShort(ByVal sContractSymbol As String, ByVal bIncludeUnderlyingSymbol As Boolean) As String
        ''' <summary>
        ''' The SQL text is converted in place through the ByRef argument, and nothing is returned.
        ''' </summary>
        <Runtime.InteropServices.DispId(65)> Sub ConvertSQLToANSI92(ByRef sSQL As String)
        ''' <summary>
        ''' sDiffs is an output string filled through ByRef alongside the Boolean comparison result.
        ''' </summary>
        <Runtime.InteropServices.DispId(66)> Function CompareVotedSignals(ByVal oSig1 As INSVotingSignals, ByVal oSig2 As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef sDiffs As String) As Boolean
        <Runtime.InteropServices.DispId(67)> Sub DumpDPForDate(ByVal oDP As INSDP, ByVal dForDate As Date)
        <Runtime.InteropServices.DispId(68)> Sub DumpDP(ByVal oDP As INSDP)
        <Runtime.InteropServices.DispId(69)> Sub DumpVotedSignals(ByVal oSig As INSVotingSignals, ByVal adDates() As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef sDump As String)
        <Runtime.InteropServices.DispId(70)> Function GetLastModifiedTime(ByVal sFile As String) As Date


        '2012/01/05 new methods
        <Runtime.InteropServices.DispId(71)> Function DateFormatToUS(ByVal dDate As Date) As String
        <Runtime.InteropServices.DispId(72)> Function DateStringToUS(ByVal sDate As String) As Date
        ''' <summary>
        ''' COM clients bind to the name exactly as spelled here. Correcting the spelling would
        ''' break late-bound callers that look the member up by name.
        ''' </summary>
        <Runtime.InteropServices.DispId(73)> Function RoundDateToSeccond(ByVal dDate As Date, ByRef bRounded As Boolean) As Date
        <Runtime.InteropServices.DispId(74)> Function RoundDateToMinute(ByVal dDate As Date, ByRef bRounded As Boolean) As Date
        ''' <summary>
        ''' This member and the three after it all take the same sUniqueID and sStrategy pair. The
        ''' date that AddGASignalsToCache takes by value comes back ByRef here through
        ''' dStrategyLastUpdated.
        ''' </summary>
        <Runtime.InteropServices.DispId(75)> Function GASignals(ByVal sUniqueID As String, ByVal sStrategy As String, ByRef dStrategyLastUpdated As Date) As EldeLin.CStrategyBlockBase
        <Runtime.InteropServices.DispId(76)> Sub AddGASignalsToCache(ByVal sUniqueID As String, ByVal sStrategy As String, ByVal dStrategyLastUpdated As Date, ByVal oGASignalsBlock As EldeLin.CStrategyBlockBase)
        <Runtime.InteropServices.DispId(77)> Sub RemoveGASignalsFromCache(ByVal sUniqueID As String, ByVal sStrategy As String)
        <Runtime.InteropServices.DispId(78)> Sub ClearGASignalsCache()

    End Interface
#End Region

End Class
