''' <summary>
''' Holds process-wide constants, paths and shared singletons: managers, security, translation and
''' error-library objects, and window handles. Other code reads and assigns these members directly.
''' </summary>
Public Module modPrilaVikMain

    Friend Const PROJECT_NAME As String = "DataFeed"
    Friend Const PROJECT_NAME_SHORT As String = "PrilaVik"
    Friend Const PROJECT_NAMESPACE As String = "RaltaTra"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\PrilaVik.snk"

    Friend Const VENDORSDATABASE As String = "\Database\Vendors.otd"
    Friend Const INDEXTRANSLATIONID As String = "PrilaVik"
    Friend Const VENDORTRANSLATIONID As String = "11"
    Friend Const VENDORTRANSLATIONIDFUTURES As String = "14"
    Friend Const WEBINI As String = "\Database\MSWeb.INI"

    Friend Const INI_DB As String = "\CysaTro.otd"
    Friend Const INI_TABLE As String = "INI"

    Public gsAdminMessageTitle As String = ""
    Public gsAdminMessageText As String = ""

    Friend mnConnectionHandle As Integer

    Public gsRootPath As String
    Public gsPath As String
    Public goDPMgr As EldeLin.IOTDPMgr
    Public goIndiLib As EldeLin.CIndicatorLibBase
    Public gnAppWindow As IntPtr
    Public gnFLAppWindow As IntPtr
    Public gbServerScans As Boolean
    Public gnAdminMessageId As Integer
    Public goSymbolListManager As CSymbolListManager
    Public goGroupsManager As CCustomGroupManager
    Friend gbAdminMsgSaved As Boolean
    Friend moTranslation As OSVendorUtils.CVendorsUtils
    Friend mnTranslation As Integer
    Friend gctlLanraFen As ctlLanraFen
    Friend goSecurity As CSecurity
    Public gsComputerId As String = ""

    ''' <summary>
    ''' Guards the entitlement check. With NoRecursion, a thread that tries to take this lock again
    ''' while already holding it gets a LockRecursionException.
    ''' </summary>
    Friend goCheckEntitlementsLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion)

    ''' <summary>
    ''' Index names are matched without regard to case, using the current culture, so differently
    ''' cased names count as one entry.
    ''' </summary>
    Friend gcolDJIndexes As New System.Collections.Generic.HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
    ''' <summary>
    ''' Set to the current date and time when the module is first used, until other code assigns it.
    ''' </summary>
    Friend gdDJCutoffDate As Date = Now
    Friend gsDalrizaINI As String
    Friend gsOmniDataINI As String
    Friend goLanbeTro As EldeLin.IOTLanbeTro
    Friend gbDowJonesAgreementSigned As Boolean

End Module
