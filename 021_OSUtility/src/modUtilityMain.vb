' Holds the program's naming constants and Public module fields that share service objects across
' the whole project, so every caller reads and writes the same references. Only the data cache and
' the entitlement event are built when the module initializes; every other field must be assigned
' before code calls a member through it.
Option Strict On
Option Explicit On

Imports EldeLin

''' <summary>
''' Shared service references for the application. Fields not created with New are Nothing until
''' something assigns them.
''' </summary>
Public Module modUtilityMain
    '========================================================================================================================================
    'Description constants
    '========================================================================================================================================
    Friend Const PROJECT_NAME As String = "Utility"
    ''' <summary>
    ''' Holds the same text as PROJECT_NAME, so code choosing between the two sees no difference
    ''' until one value changes.
    ''' </summary>
    Friend Const PROJECT_NAME_SHORT As String = "Utility"
    Friend Const PROJECT_NAMESPACE As String = "OSUtility"

    '========================================================================================================================================
    'PUBLIC Global Objects
    '========================================================================================================================================
    Public goGlobals As CGlobals
    ''' <summary>
    ''' Typed as IStrategyManager despite its name, so any object implementing that interface can be
    ''' stored here.
    ''' </summary>
    Public goVote As IStrategyManager
    Public goTradePeriodMgr As ITradePeriodMgr
    Public goProfileIni As CIni
    Public goProfile As CProfile
    Public goWorld As IWorld
    Public goBrokerManager As IBrokerManager
    Public goAlertManager As IAlertManager
    Public goMainWindow As IWindowInfo
    Public goChartTemplateManager As IChartTemplateManager
    Public goEasySetupManager As IEasySetupManager
    Public goOmniDataDownload As IOmniDataDownload
    Public goOmniDataBatchDownload As IOmniDataBatchDownload
    Public goOptionsTelvoDexager As IOptionsTelvoDexager
    Public goLanraFen As ILanraFen
    Public goCysaTro As ICysaTro
    ''' <summary>
    ''' This and goRTTracing are separate CTracing references; assigning one does not set the other.
    ''' </summary>
    Public goOptionsDataTracing As CTracing
    Public goRTTracing As CTracing
    '========================================================================================================================================

    Public goDataArraysCache As New CCustomDataCache
    Public goOTProcessCallback As IOTProcessCallback
    Public gfrmThreadSynch As frmThreadSynch
    Public goEventProcessingManager As CEventProcessingManager
    Public goCIDE As ICIDE
    ''' <summary>
    ''' Starts unsignalled, so any wait on it blocks until Set is called.
    ''' </summary>
    Public goCheckEntitlementsFinished As New System.Threading.ManualResetEvent(False)

End Module
