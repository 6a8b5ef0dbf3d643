' Gathers the program's compile-time constants in one module: the release type and version parts,
' product and file names, folder and extension pairs, the library extension, and the names of the
' trading systems alongside the namespace strings that go with them. Every member is a Const, so
' each value is copied into the code that uses it when that code is compiled, and a change here
' reaches other assemblies only after they are rebuilt.
Option Strict On
Option Explicit On
Public Module modGlobalConstants
    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.OFFICIALRELEASE
    Public Const PRODUCT_MAJOR As String = "1"
    Public Const PRODUCT_VERSION_RELEASE As String = "1"
    Public Const PRODUCT_VERSION_BUILD As String = "65"
    Public Const REVISION_LETTER As String = ""
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 15


    Public Const PRODUCT_NAME As String = "CysaTro"  'Do not change this value.
    Public Const PRODUCT_NAME_SHORT As String = "OS"
    Public Const DISPLAY_VER As String = ""
    Public Const PRODUCT_DISPLAY_VERSION As String = ""
    Public Const PRODUCT_VERSION_MAIN As String = "1"
    Public Const PRODUCT_VERSION_FULL As String = "1.1.65.0"
    Public Const PRODUCT_NAME_FULL As String = "CysaTro"  'Do not change this value.
    Public Const PRODUCT_NAME_FULL_SHORT As String = "OS"
    Public Const COMPANY_NAME As String = "Contoso Trading Ltd."
    Public Const COMPANY_NAME_SHORT As String = "Contoso"
    Public Const COPYWRITE_DATE As String = "2010"
    Public Const COPYWRITE As String = "Copyright(c) 2010 Contoso Trading Ltd."
    Public Const PRODUCTEXENAME As String = "OS" 'the EXE name for this product
    Public Const LICENSE_FILE As String = "OS.lfi"
    ''' <summary>
    ''' The directory constants below start with a backslash and end without one, so a base with no
    ''' trailing separator joins by plain concatenation, e.g. PRODUCT_DRIVE &amp; PROFILE_DIR gives
    ''' "Z:\PROFILES".
    ''' </summary>
    Public Const PRODUCT_DRIVE As String = "Z:"
    ' Bars of an intermediate-term average true range (at least 2, or no range is built).
    Public Const TERM_INTERMEDIATE As Integer = 14
    Public Const WEBINI_FILE As String = "MSWeb.INI"


    Public Const INDI_NAMESPACE As String = "OSIndi" 'Do not change 
    Public Const SYSTEM_NAMESPACE As String = "WelmeLor" 'Do not change 
    Public Const LIBRARY_EXT As String = ".nsl"
    ''' <summary>
    ''' Each extension keeps its leading dot, so a bare file name takes it by concatenation, e.g.
    ''' "Alpha" &amp; RESULTS_EXT gives "Alpha.otr".
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".otp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"

    'trading systems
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

    'TRADING SYSTEM_NAMESPACE
    Public Const SELRETIA As String = "SelretiaCCI"
    ''' <summary>
    ''' Most namespace values are "OS" followed by the matching system name, e.g. "OS" &amp; DBOX
    ''' gives "OSDBox", and CAM's "CamPivot" gives "OSCamPivot".
    ''' </summary>
    Public Const GMMA_NAMESPACE As String = "OSGMMA"
    Public Const WELVOVEX_NAMESPACE As String = "OSWelvovex"
    Public Const FVE_NAMESPACE As String = "OSFVE"
    Public Const DBOX_NAMESPACE As String = "OSDBox"
    Public Const VOLUMESYSTEM_NAMESPACE As String = "OSVolumeSystems"
    Public Const ARMSUPPORT_NAMESPACE As String = "OSARMSupport"
    Public Const CAMPIVOT_NAMESPACE As String = "OSCamPivot"
    Public Const RISINGSTOP_NAMESPACE As String = "OSRisingStop"
    Public Const RSITLB_NAMESPACE As String = "OSRSITLB"
    Public Const NSP31_NAMESPACE As String = "OSNSP31"
    Public Const TRENDBREAK_NAMESPACE As String = "OSTrendBreak"
    Public Const SELRETIACCI_NAMESPACE As String = "OSSelretiaCCI"
    Public Const TLB_NAMESPACE As String = "OSTLBSystems"
    Public Const TLB2_NAMESPACE As String = "OSTLBSystemsTwo"
    Public Const CANDLEPS_NAMESPACE As String = "OSCandlePatternSystems"
    Public Const CPS_NAMESPACE As String = "OSPatternSystems"
    Public Const CPS2_NAMESPACE As String = "OSPatternSystemsTwo"
    ''' <summary>
    ''' The last three break that pattern: each namespace equals its system name with no "OS"
    ''' prefix.
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine"
    Public Const RMSTOP_NAMESPACE As String = "RMStop"
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex"

End Module
