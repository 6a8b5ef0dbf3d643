' Holds the product's compile-time identity as Public Const values: a release-type flag, version
' parts, display names, executable and license file names, directory and extension strings, and
' paired system-name and namespace strings. Nothing here runs, and PRODUCT_VERSION_FULL is the
' only constant assembled from others. Because .NET copies Const values into each assembly that
' reads them, a change here reaches other projects only after they are rebuilt.
#Region " modGlobalConstants.vb "
Imports System.Reflection

Public Module modGlobalConstants
#Region " Build Flag for Release Type "
    ''' <summary>
    ''' Because this is a Const, any comparison against it is settled at compile time, so switching
    ''' release type needs a rebuild rather than a settings change.
    ''' </summary>
    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.PRERELEASE
#End Region

#Region " Global Constants "

#Region " Product Version Constants "
    ''' <summary>
    ''' The version parts are kept as strings so they can be joined into version text without
    ''' conversion; PRODUCT_VERSION_BUILD_OFFSET is the only numeric part.
    ''' </summary>
    Public Const PRODUCT_MAJOR As String = "25"             ' commercial version of product
    Public Const PRODUCT_VERSION_RELEASE As String = "2"         ' Release Ver  (0=BETA or 0 Release Candidate)
    Public Const PRODUCT_VERSION_BUILD As String = "21" ' Build Ver
    Public Const REVISION_LETTER As String = "K"
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 1
#End Region

#Region " Product Name and Description Constants "
    Public Const PRODUCT_NAME As String = "OmniTrader"
    Public Const PRODUCT_NAME_SHORT As String = "OT"
    Public Const PRODUCT_XPRESS_NAME As String = "OmniTrader Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = "OTX"
    Public Const DISPLAY_VER As String = "2019"
#End Region


    Public Const PRODUCT_DISPLAY_VERSION As String = "2019"                 ' the marketing version  
    Public Const PRODUCT_VERSION_MAIN As String = "25"             ' commercial version of product
    Public Const PRODUCT_VERSION_FULL As String = "25" & "." & PRODUCT_VERSION_RELEASE & "." & PRODUCT_VERSION_BUILD & ".0"
    Public Const PRODUCT_NAME_FULL As String = "OmniTrader 2019"
    Public Const PRODUCT_NAME_FULL_SHORT As String = "OT2019"
    Public Const PRODUCT_XPRESS_NAME_FULL As String = "OmniTrader Xpress 2019"

#Region " Company Name and Copywrite "
    Public Const COMPANY_NAME As String = "Dalriza Systems, Inc."
    Public Const COMPANY_NAME_SHORT As String = "Dalriza"
    Public Const COPYWRITE_DATE As String = "2018"
    Public Const COPYWRITE As String = "Copyright(c) 2018 Dalriza Systems, Inc."

#End Region

#Region " Product Exe Name Constants "
    ''' <summary>
    ''' The same base name is repeated in separate literals across these constants, so a rename must
    ''' touch each of them.
    ''' </summary>
    Public Const PRODUCT_PROCESS_NAME_NO_EXT As String = "OT2019"
    Public Const PRODUCT_PROCESS_NAME_WITH_EXT As String = "OT2019.exe"
    Public Const PRODUCTEXENAME As String = "OT2019"
    Public Const LICENSE_FILE As String = "OT2019.lfi"
#End Region

#Region " Directory Structure "
    Public Const PRODUCT_DRIVE As String = "W:"
    Public Const WEBINI_FILE As String = "GalriRix.INI"
    Public Const INDI_NAMESPACE As String = "OTIndi2019"
    Public Const SYSTEM_NAMESPACE As String = "OTSystems2019"
    Public Const LIBRARY_EXT As String = ".nsl"

    ''' <summary>
    ''' Directory constants carry a leading backslash and extension constants a leading dot, so they
    ''' can be appended straight onto a base path or file name with no separator added.
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".otp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"
#End Region

#Region " System Name Constants "
    ''' <summary>
    ''' Each system short name below has a matching namespace constant in the next group, usually
    ''' "OT" plus the short-name string plus the DISPLAY_VER suffix, as in "OTCamPivot" followed by
    ''' that suffix. Constant names do not always match across a pair, as with CAM and
    ''' CAMPIVOT_NAMESPACE or TB and TRENDBREAK_NAMESPACE.
    ''' </summary>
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

    Public Const GMMA_NAMESPACE As String = "OTGMMA2019"
    Public Const WELVOVEX_NAMESPACE As String = "OTWelvovex2019"
    Public Const FVE_NAMESPACE As String = "OTFVE2019"
    Public Const DBOX_NAMESPACE As String = "OTDBox2019"
    Public Const VOLUMESYSTEM_NAMESPACE As String = "OTVolumeSystems2019"
    Public Const ARMSUPPORT_NAMESPACE As String = "OTARMSupport2019"
    Public Const CAMPIVOT_NAMESPACE As String = "OTCamPivot2019"
    Public Const RISINGSTOP_NAMESPACE As String = "OTRisingStop2019"
    Public Const RSITLB_NAMESPACE As String = "OTRSITLB2019"
    Public Const NSP31_NAMESPACE As String = "OTNSP312019"
    Public Const TRENDBREAK_NAMESPACE As String = "OTTrendBreak2019"
    Public Const SELRETIACCI_NAMESPACE As String = "OTSelretiaCCI2019"
    Public Const TLB_NAMESPACE As String = "OTTLBSystems2019"
    Public Const TLB2_NAMESPACE As String = "OTTLBSystemsTwo2019"
    Public Const CANDLEPS_NAMESPACE As String = "OTCandlePatternSystems2019"
    Public Const CPS_NAMESPACE As String = "OTPatternSystems2019"
    Public Const CPS2_NAMESPACE As String = "OTPatternSystemsTwo2019"
    ''' <summary>
    ''' Unlike the other namespaces, these three have no "OT" prefix, so code that forms a namespace
    ''' by prefixing a short name would not produce them.
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine2019"
    Public Const RMSTOP_NAMESPACE As String = "RMStop2019"
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex2019"
#End Region

#End Region
End Module
#End Region
