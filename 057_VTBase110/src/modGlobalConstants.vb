''' <summary>
''' Holds compile-time constants for version parts, display names, license and settings file names,
''' folder and extension suffixes, and module namespaces. Most display and file-name values are
''' built by joining the version parts, so a change to PRODUCT_MAJOR, PRODUCT_VERSION_RELEASE or
''' PRODUCT_VERSION_BUILD carries into them with no other edits. Every member is a Public Const, so
''' assemblies that use them get the values copied in at compile time and must be rebuilt to see a
''' change. The executable and namespace names spell their 110 suffix out literally and do not
''' follow PRODUCT_MAJOR.
''' </summary>
Public Module modGlobalConstants
    'Added to remove code that might depend on the Version number
    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.PRERELEASE
    Public Const PRODUCT_MAJOR As String = "11"
    Public Const PRODUCT_VERSION_RELEASE As String = "3"
    Public Const REVISION_LETTER As String = "T"
    Public Const PRODUCT_VERSION_BUILD As String = "47"
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = &H0

    'Product Info
    Public Const PRODUCT_NAME As String = "VisualTrader"
    Public Const PRODUCT_NAME_SHORT As String = "VT"
    Public Const PRODUCT_XPRESS_NAME As String = "VisualTrader Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = "VTX"
    ''' <summary>
    ''' The major digits followed by a literal zero with no dot, so a major of "11" gives "110", the
    ''' same suffix typed by hand in the executable and namespace names below.
    ''' </summary>
    Public Const PRODUCT_DISPLAY_VERSION As String _
                                        = PRODUCT_MAJOR _
                                        & "0"
    ''' <summary>
    ''' Built from the major number and a fixed ".0", giving "11.0", so the release and build parts
    ''' never show here; DISPLAY_VER below has the same value.
    ''' </summary>
    Public Const PRODUCT_NAME_VERSION As String = PRODUCT_MAJOR & "." &
                                                    "0"
    Public Const DISPLAY_VER As String = PRODUCT_MAJOR & "." &
                                                    "0"
    Public Const PRODUCT_VERSION_Main As String = PRODUCT_MAJOR
    Public Const PRODUCT_DRIVE As String = "U:"
    Public Const PRODUCT_VERSION_FULL As String = PRODUCT_MAJOR & "." &
                                                    PRODUCT_VERSION_RELEASE &
                                                    "." &
                                                    PRODUCT_VERSION_BUILD &
                                                    ".0"


    Public Const PRODUCT_NAME_FULL _
                        As String = PRODUCT_NAME & " " & PRODUCT_NAME_VERSION
    ''' <summary>
    ''' The short name and display version are joined with no space, so "VT" &amp; "110" gives
    ''' "VT110", which names the license file below.
    ''' </summary>
    Public Const PRODUCT_NAME_FULL_SHORT _
                        As String = PRODUCT_NAME_SHORT &
                                    PRODUCT_DISPLAY_VERSION
    Public Const PRODUCT_XPRESS_NAME_FULL _
    As String = PRODUCT_XPRESS_NAME & " " & PRODUCT_NAME_VERSION
    Public Const COMPANY_NAME As String = "Fabrikam Trading Corp."
    Public Const COMPANY_NAME_SHORT As String = "Fabrikam"
    Public Const COPYWRITE_DATE As String = "2015"
    Public Const COPYWRITE As String = "Copyright(c) " _
                                        & COPYWRITE_DATE & " " & _
                                        COMPANY_NAME

    'Exe/DLL child naming
    ' * changes for different version of VisualTrader are handled in
    '   programatic constants
    ' * this will allow multiple versions of the product to be installed
    '   side-by-side.  The license file is unique for each VisualTrader
    '   version to support this
    Public Const PRODUCTEXENAME As String = "VisualTrader110"
    ''' <summary>
    ''' Comes to "VT110.lfi", so each major version reads its own license file, while LICENSE_FILEX
    ''' is built from the short Xpress name alone and comes to "VTX.lfi".
    ''' </summary>
    Public Const LICENSE_FILE As String = PRODUCT_NAME_FULL_SHORT & ".lfi"
    Public Const LICENSE_FILEX As String = PRODUCT_XPRESS_NAME_SHORT &
                                           ".lfi"
    Public Const WEBINI_FILE As String = "VTWeb.INI"
    Public Const LIBRARY_EXT As String = ".nsl"
    ''' <summary>
    ''' The folder constants start with a backslash, so they are appended to a base folder path that
    ''' has no trailing separator, and each paired extension starts with a dot.
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".vtp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"
    Public Const INDI_NAMESPACE As String = "VTIndi110"
    Public Const SYSTEM_NAMESPACE As String = "VTSystems110"

    'For testing builds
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

    Public Const GMMA_NAMESPACE As String = "VTGMMA110"
    Public Const WELVOVEX_NAMESPACE As String = "VTWelvovex110"
    Public Const FVE_NAMESPACE As String = "VTFVE110"
    Public Const DBOX_NAMESPACE As String = "VTDBox110"
    Public Const VOLUMESYSTEM_NAMESPACE As String = "VTVolumeSystems110"
    Public Const ARMSUPPORT_NAMESPACE As String = "VTARMSupport110"
    Public Const CAMPIVOT_NAMESPACE As String = "VTCamPivot110"
    Public Const RISINGSTOP_NAMESPACE As String = "VTRisingStop110"
    Public Const RSITLB_NAMESPACE As String = "VTRSITLB110"
    Public Const NSP31_NAMESPACE As String = "VTNSP31110"
    Public Const TRENDBREAK_NAMESPACE As String = "VTTrendBreak110"
    Public Const TLB_NAMESPACE As String = "VTTLBSystems110"
    Public Const TLB2_NAMESPACE As String = "VTTLBSystemsTwo110"
    Public Const CANDLEPS_NAMESPACE As String = "VTCandlePatternSystems110"
    Public Const CPS_NAMESPACE As String = "VTPatternSystems110"
    Public Const CPS2_NAMESPACE As String = "VTPatternSystemsTwo110"
    ''' <summary>
    ''' These last three namespaces are the name plus "110" with no "VT" prefix, so "ValidTrendLine"
    ''' becomes "ValidTrendLine110".
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine110"
    Public Const RMSTOP_NAMESPACE As String = "RMStop110"
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex110"

End Module
