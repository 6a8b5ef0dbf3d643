Public Module modGlobalConstants

    '===============================================================
    'This is used for reporting a bug through menu under HELP
    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.PRERELEASE
    '==============================================================

    Public Const PRODUCT_MAJOR As String = "20"

    'There were two proudct versions until 12.0 ALPHA. This is not the case any longer.
    'So for versions after 12.0 ALPHA please look at the PRODUCT_VERSION_MAIN (which is the same as PRODUCT_MAJOR).
    Public Const PRODUCT_VERSION_RELEASE As String = "2" 'when in doubt check %Y (for year)

    'This happens at the second last number
    Public Const PRODUCT_VERSION_BUILD As String = "20" 'build number - a new number is reserved for every release (including duplicates which did not go to beta). Please search in OTWebiste for the latest number (for the next build)
    Public Const REVISION_LETTER As String = "F"        'has to be updated manually when moving between releases
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 1


    Public Const PRODUCT_NAME As String = "OmniTrader"
    Public Const PRODUCT_NAME_SHORT As String = "OT"
    Public Const PRODUCT_XPRESS_NAME As String = "OmniTrader Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = "OTX"

    Public Const DISPLAY_VER As String = "2014" 'see PRODUCT_VERSION_RELEASE above for how to update
    Public Const PRODUCT_DISPLAY_VERSION As String = DISPLAY_VER
    Public Const PRODUCT_VERSION_MAIN As String = PRODUCT_MAJOR
    Public Const PRODUCT_VERSION_FULL As String = PRODUCT_MAJOR & "." & PRODUCT_VERSION_RELEASE & "." & PRODUCT_VERSION_BUILD & ".0"

    Public Const PRODUCT_NAME_FULL As String = PRODUCT_NAME & " " & "2014" 'actual name of the product as it shows in the window title on screen
    Public Const PRODUCT_NAME_FULL_SHORT As String = PRODUCT_NAME_SHORT & "2014"
    Public Const PRODUCT_XPRESS_NAME_FULL As String = PRODUCT_XPRESS_NAME & " " & "2014" 'actual name of the product as it shows in the window title on screen
    Public Const COMPANY_NAME As String = "Contoso Ltd."
    Public Const COMPANY_NAME_SHORT As String = "Contoso"


    Public Const COPYWRITE_DATE As String = "2013"
    Public Const COPYWRITE As String = "Copyright(c) 2013 Contoso Ltd."


    ''' <summary>
    ''' The process name, the exe name and LICENSE_FILE all come from PRODUCT_NAME_FULL_SHORT, so
    ''' renaming it renames all three together.
    ''' </summary>
    Public Const PRODUCT_PROCESS_NAME_NO_EXT As String = PRODUCT_NAME_FULL_SHORT
    'ProductExeName.vdproj - keyfile property
    Public Const PRODUCT_PROCESS_NAME_WITH_EXT As String = PRODUCTEXENAME & ".exe"

    Public Const PRODUCTEXENAME As String = PRODUCT_NAME_FULL_SHORT '****as of now not a constant for OT - 12/31/2007 some dramatic change is expected soon then this can be used

    Public Const LICENSE_FILE As String = PRODUCT_NAME_FULL_SHORT & ".lfi"
    Public Const PRODUCT_DRIVE As String = "W:"
    Public Const WEBINI_FILE As String = "GalriRix.INI"

    ''' <summary>
    ''' The year suffix here, in the product names and in the package namespaces is a literal of its
    ''' own and is not taken from DISPLAY_VER, so changing DISPLAY_VER alone leaves all of these
    ''' unchanged.
    ''' </summary>
    Public Const INDI_NAMESPACE As String = "OTIndi" & "2014"
    Public Const SYSTEM_NAMESPACE As String = "OTSystems" & "2014"

    Public Const LIBRARY_EXT As String = ".nsl"
    ''' <summary>
    ''' The folder names start with a backslash, so they are meant to be appended to a base path
    ''' that does not already end in one.
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".otp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"

    Public Const GMMA As String = "GMMA"
    Public Const WELVOVEX As String = "Welvovex"
    Public Const FVE As String = "FVE"
    Public Const DBOX As String = "DBox"
    Public Const VOLUMESYSTEM As String = "VolumeSystems"
    Public Const ARMSUPPORT As String = "ARMSupport"
    Public Const CAM As String = "CamPivot"
    Public Const RISINGSTOP As String = "RisingStop"
    Public Const RSITLB As String = "RSITLB"
    Public Const NSP31 As String = "NSP31"
    Public Const TB As String = "TrendBreak"
    Public Const TLB As String = "TLBSystems"
    Public Const TLB2 As String = "TLBSystemsTwo"
    Public Const CANDLEPS As String = "CandlePatternSystems"
    Public Const CPS As String = "PatternSystems"
    Public Const CPS2 As String = "PatternSystemsTwo"
    Public Const VALIDTL As String = "ValidTrendLine"
    Public Const RMSTOP As String = "RMStop"
    Public Const TRADABILITY As String = "TradabilityIndex"
    Public Const SELRETIA As String = "SelretiaCCI"

    ''' <summary>
    ''' Each package namespace is "OT", then the short name above, then the year suffix, so renaming
    ''' a short name also renames its namespace.
    ''' </summary>
    Public Const GMMA_NAMESPACE As String = "OT" & GMMA & "2014"
    Public Const WELVOVEX_NAMESPACE As String = "OT" & WELVOVEX & "2014"
    Public Const FVE_NAMESPACE As String = "OT" & FVE & "2014"
    Public Const DBOX_NAMESPACE As String = "OT" & DBOX & "2014"
    Public Const VOLUMESYSTEM_NAMESPACE As String = "OT" & VOLUMESYSTEM & "2014"
    Public Const ARMSUPPORT_NAMESPACE As String = "OT" & ARMSUPPORT & "2014"
    Public Const CAMPIVOT_NAMESPACE As String = "OT" & CAM & "2014"
    Public Const RISINGSTOP_NAMESPACE As String = "OT" & RISINGSTOP & "2014"
    Public Const RSITLB_NAMESPACE As String = "OT" & RSITLB & "2014"
    Public Const NSP31_NAMESPACE As String = "OT" & NSP31 & "2014"
    Public Const TRENDBREAK_NAMESPACE As String = "OT" & TB & "2014"
    Public Const SELRETIACCI_NAMESPACE As String = "OT" & SELRETIA & "2014"
    Public Const TLB_NAMESPACE As String = "OT" & TLB & "2014"
    Public Const TLB2_NAMESPACE As String = "OT" & TLB2 & "2014"
    Public Const CANDLEPS_NAMESPACE As String = "OT" & CANDLEPS & "2014"
    Public Const CPS_NAMESPACE As String = "OT" & CPS & "2014"
    Public Const CPS2_NAMESPACE As String = "OT" & CPS2 & "2014"
    ''' <summary>
    ''' Unlike the namespaces above, these three have no "OT" prefix.
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = VALIDTL & "2014"
    Public Const RMSTOP_NAMESPACE As String = RMSTOP & "2014"
    Public Const TRADABILITY_NAMESPACE As String = TRADABILITY & "2014"

    'for reference here is the link for product page for creating a new release:
    'http://support.microsoft.com/kb/555353
End Module
