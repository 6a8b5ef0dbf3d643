''' <summary>
''' All members are Const, so their values are copied into each assembly that reads them at compile
''' time; rebuild those assemblies after a change or they keep the old text.
''' </summary>
Public Module modGlobalConstants

    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.OFFICIALRELEASE

    '-------------------------------------------------------------
    'DO NOT MODIFY DIRECTLY. THESE CONSTANTS ARE POPULATED
    'BY A BUILD PROCESS. ALL MODIFICATIONS WILL BE TRASHED AT
    'BUILD TIME. MODIFY PRODUCTVERSIONS TXT FILE IN OTBASE30
    'DIRECTORY

    ' Python scripts located at OTPython/Scripts will utilize the 
    ' following data token version numbers when creating import files
    ' for data aggregation.
    '
    ' If any change is required to the following version constants, 
    ' be sure to also update the productversions_*.txt token file
    ' in the logs directory so that
    ' our Python scripts may continue to operate.
    Public Const PRODUCT_MAJOR As String = "27"
    ''' <summary>
    ''' PRODUCT_VERSION_FULL joins PRODUCT_MAJOR, this value and PRODUCT_VERSION_BUILD with dots and
    ''' a fixed 0, so the present values give 27.1.10.0.
    ''' </summary>
    Public Const PRODUCT_VERSION_RELEASE As String = "1"
    Public Const PRODUCT_VERSION_BUILD As String = "10"
    Public Const REVISION_LETTER As String = ""

    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 1

    ' ALL CHANGES BELOW THIS LINE ARE CONTROLLED BY
    ' PRODUCT_VERSION_RELEASE, PRODUCT_VERSION_BUILD
    ' and auto generating the following constants.
    '-------------------------------------------------------------


    '----------------------------------------------------------------------------------
    'Product
    Public Const PRODUCT_NAME As String = "OmniTrader"
    Public Const PRODUCT_NAME_SHORT As String = "OT"

    Public Const PRODUCT_XPRESS_NAME As String = "OmniTrader Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = "OTX"

    ''' <summary>
    ''' DISPLAY_VER suffixes every namespace below, while PRODUCT_DISPLAY_VERSION builds the process
    ''' names; changing only one lets the two sets of names drift apart.
    ''' </summary>
    Public Const DISPLAY_VER As String = "2021"
    Public Const PRODUCT_DISPLAY_VERSION As String = "2021"

    'the main version number
    Public Const PRODUCT_VERSION_MAIN As String = "27"

    'the full version string of this build
    Public Const PRODUCT_VERSION_FULL As String = PRODUCT_MAJOR & "." & PRODUCT_VERSION_RELEASE & "." & PRODUCT_VERSION_BUILD & "." & "0"

    'the full product name and version of this build
    Public Const PRODUCT_NAME_FULL As String = PRODUCT_NAME & " 2021"
    ''' <summary>
    ''' Unlike PRODUCT_NAME_FULL, no space separates the short name from the version text.
    ''' </summary>
    Public Const PRODUCT_NAME_FULL_SHORT As String = PRODUCT_NAME_SHORT & "2021"

    'the full XPress product name only (just leave the version # off)
    Public Const PRODUCT_XPRESS_NAME_FULL As String = PRODUCT_XPRESS_NAME & " 2021"

    '----------------------------------------------------------------------------------
    'Legal

    'The company name
    Public Const COMPANY_NAME As String = "Fabrikam Trading Labs LLC"
    Public Const COMPANY_NAME_SHORT As String = "Fabrikam"

    Public Const COPYWRITE_DATE As String = "2021"
    ''' <summary>
    ''' Company name and year are literal text here, so this does not follow COMPANY_NAME or
    ''' COPYWRITE_DATE and must be edited alongside them.
    ''' </summary>
    Public Const COPYWRITE As String = "Copyright(c) 2021 Fabrikam Trading Labs LLC"

    '------------------------------------------------------------------------
    'Processes

    'main app process names
    Public Const PRODUCT_PROCESS_NAME_NO_EXT As String = PRODUCT_NAME_SHORT & PRODUCT_DISPLAY_VERSION
    Public Const PRODUCT_PROCESS_NAME_WITH_EXT As String = PRODUCT_NAME_SHORT & PRODUCT_DISPLAY_VERSION & ".exe"

    'helix process names
    Public Const PRODUCTEXENAME As String = "OT2021"
    ''' <summary>
    ''' These are literals and do not follow PRODUCT_NAME_SHORT or PRODUCT_DISPLAY_VERSION, even
    ''' though PRODUCTEXENAME now equals PRODUCT_PROCESS_NAME_NO_EXT.
    ''' </summary>
    Public Const LICENSE_FILE As String = "OT2021.lfi"
    Public Const PRODUCT_DRIVE As String = "W:"

    Public Const WEBINI_FILE As String = "GalriRix.INI"

    ' Namespaces used with Python scripts for importing and exporting data
    Public Const INDI_NAMESPACE As String = "OTIndi" + DISPLAY_VER
    Public Const SYSTEM_NAMESPACE As String = "OTSystems" + DISPLAY_VER

    'extension for script libraries
    Public Const LIBRARY_EXT As String = ".nsl"

    'FileIO names
    Public Const PROFILE_DIR As String = "\PROFILES"
    ''' <summary>
    ''' Folder names start with a backslash and extensions with a dot, so append them straight to a
    ''' path without a trailing separator or to a bare file name.
    ''' </summary>
    Public Const PROFILE_EXT As String = ".otp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"

    'indicator group names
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

    'namespaces
    Public Const GMMA_NAMESPACE As String = "OTGMMA" & DISPLAY_VER
    ''' <summary>
    ''' Each namespace is OT, then the group name, then DISPLAY_VER; GMMA gives OTGMMA followed by
    ''' DISPLAY_VER.
    ''' </summary>
    Public Const WELVOVEX_NAMESPACE As String = "OTWelvovex" & DISPLAY_VER
    Public Const FVE_NAMESPACE As String = "OTFVE" & DISPLAY_VER
    Public Const DBOX_NAMESPACE As String = "OTDBox" & DISPLAY_VER
    Public Const VOLUMESYSTEM_NAMESPACE As String = "OTVolumeSystems" & DISPLAY_VER
    Public Const ARMSUPPORT_NAMESPACE As String = "OTARMSupport" & DISPLAY_VER
    Public Const CAMPIVOT_NAMESPACE As String = "OTCamPivot" & DISPLAY_VER
    Public Const RISINGSTOP_NAMESPACE As String = "OTRisingStop" & DISPLAY_VER
    Public Const RSITLB_NAMESPACE As String = "OTRSITLB" & DISPLAY_VER
    Public Const NSP31_NAMESPACE As String = "OTNSP31" & DISPLAY_VER
    Public Const TRENDBREAK_NAMESPACE As String = "OTTrendBreak" & DISPLAY_VER
    Public Const SELRETIACCI_NAMESPACE As String = "OTSelretiaCCI" & DISPLAY_VER
    Public Const TLB_NAMESPACE As String = "OTTLBSystems" & DISPLAY_VER
    Public Const TLB2_NAMESPACE As String = "OTTLBSystemsTwo" & DISPLAY_VER
    Public Const CANDLEPS_NAMESPACE As String = "OTCandlePatternSystems" & DISPLAY_VER
    Public Const CPS_NAMESPACE As String = "OTPatternSystems" & DISPLAY_VER
    Public Const CPS2_NAMESPACE As String = "OTPatternSystemsTwo" & DISPLAY_VER
    ''' <summary>
    ''' These three lack the OT prefix used above, so they cannot be built by putting OT before the
    ''' group name.
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine" & DISPLAY_VER
    Public Const RMSTOP_NAMESPACE As String = "RMStop" & DISPLAY_VER
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex" & DISPLAY_VER


End Module
