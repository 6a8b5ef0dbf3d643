''' <summary>
''' Gathers compile-time constants for version numbers, product and company names, file names and
''' extensions, directories and namespace names. Most strings are built by concatenation from a few
''' base values, chiefly PRODUCT_MAJOR, PRODUCT_NAME and PRODUCT_NAME_SHORT, so editing one base
''' constant changes every string derived from it. Because these are Const, their values are
''' compiled into the code that uses them, so code in other assemblies must be rebuilt to see a
''' change.
''' </summary>
Public Module modGlobalConstants

    Public Const RELEASETYPE As enuReleaseType = enuReleaseType.PRERELEASE

    ' Note: The _Main should always be included in the version to indicate End of Major version.
    '       System uses it to allow for apps to read the development version in development.

    ' ------------------------
    ' Version Constants
    ' Note: PRODUCT_VERSION_RELEASE represents a "Release Number" (1-n), not a product version
    ' ------------------------
    Public Const PRODUCT_MAJOR As String = "12"
    Public Const PRODUCT_VERSION_RELEASE As String = "2"
    Public Const REVISION_LETTER As String = "F"
    Public Const PRODUCT_VERSION_BUILD As String = "15"

    ' Number of revisions to subtract from ODS Revision field for internal numbering only
    Public Const PRODUCT_VERSION_BUILD_OFFSET As Integer = 0

    ' ------------------------
    ' Product Names and Extensions
    ' ------------------------
    Public Const PRODUCT_NAME As String = "VisualTrader"
    Public Const PRODUCT_NAME_SHORT As String = "VT"
    ''' <summary>
    ''' Both Xpress names are derived from the base names, so renaming PRODUCT_NAME or
    ''' PRODUCT_NAME_SHORT renames them too, the short one just gaining an "X" suffix.
    ''' </summary>
    Public Const PRODUCT_XPRESS_NAME As String = PRODUCT_NAME & " Xpress"
    Public Const PRODUCT_XPRESS_NAME_SHORT As String = PRODUCT_NAME_SHORT & "X"

    ' ------------------------
    ' Version Strings: Display, Full, Assembly
    ' ------------------------
    Public Const PRODUCT_DISPLAY_VERSION As String = PRODUCT_MAJOR & "0"
    ''' <summary>
    ''' PRODUCT_DISPLAY_VERSION has no separator ("120") and is the form glued into file and
    ''' namespace names, while this dotted form ("12.0") goes into the readable full names below.
    ''' </summary>
    Public Const PRODUCT_NAME_VERSION As String = PRODUCT_MAJOR & ".0"

    ' -----------------------
    ' Dependencies on the Above Constants
    ' -----------------------
    Public Const DISPLAY_VER As String = PRODUCT_MAJOR & ".0"
    Public Const PRODUCT_VERSION_Main As String = PRODUCT_MAJOR
    Public Const PRODUCT_DRIVE As String = "U:"

    ' ------------------------
    ' Full
    ' ------------------------
    Public Const PRODUCT_VERSION_FULL As String = PRODUCT_MAJOR & "." & PRODUCT_VERSION_RELEASE & "." & PRODUCT_VERSION_BUILD & ".0"
    ''' <summary>
    ''' The full names put a space before the dotted version, giving PRODUCT_NAME followed by "
    ''' 12.0", while the short full name has no space and uses the display form, giving
    ''' PRODUCT_NAME_SHORT followed by "120".
    ''' </summary>
    Public Const PRODUCT_NAME_FULL As String = PRODUCT_NAME & " " & PRODUCT_NAME_VERSION
    Public Const PRODUCT_NAME_FULL_SHORT As String = PRODUCT_NAME_SHORT & PRODUCT_DISPLAY_VERSION
    Public Const PRODUCT_XPRESS_NAME_FULL As String = PRODUCT_XPRESS_NAME & " " & PRODUCT_NAME_VERSION

    ' Text used for UI elements
    ' ------------------------
    Public Const COMPANY_NAME As String = "Northwind Analytics Corp."
    Public Const COMPANY_NAME_SHORT As String = "Northwind"
    Public Const COPYWRITE_DATE As String = "2019"
    Public Const COPYWRITE As String = "Copyright(c) " & COPYWRITE_DATE & " " & COMPANY_NAME


    ' ------------------------
    ' Product General Defines
    ' ------------------------
    Public Const PRODUCTEXENAME As String = PRODUCT_NAME & PRODUCT_DISPLAY_VERSION
    ''' <summary>
    ''' The license file name carries the display version, so a new PRODUCT_MAJOR changes which file
    ''' name is produced, whereas LICENSE_FILEX below has no version in it.
    ''' </summary>
    Public Const LICENSE_FILE As String = PRODUCT_NAME_SHORT & PRODUCT_DISPLAY_VERSION & ".lfi"
    Public Const LICENSE_FILEX As String = PRODUCT_XPRESS_NAME_SHORT & ".lfi"
    Public Const WEBINI_FILE As String = "VTWeb.INI"

    Public Const LIBRARY_EXT As String = ".nsl"
    ''' <summary>
    ''' Directory constants start with a backslash and extensions with a dot, so appending a
    ''' directory to a base path that already ends in a backslash yields a doubled separator.
    ''' </summary>
    Public Const PROFILE_DIR As String = "\PROFILES"
    Public Const PROFILE_EXT As String = ".vtp"
    Public Const RESULTS_DIR As String = "\RESULTS"
    Public Const RESULTS_EXT As String = ".otr"
    Public Const STRATEGY_DIR As String = "\Strategies"
    Public Const STRATEGY_EXT As String = ".ots"

    ''' <summary>
    ''' Namespace names follow the pattern short name, then a part name, then the display version,
    ''' e.g. PRODUCT_NAME_SHORT followed by "Indi120".
    ''' </summary>
    Public Const INDI_NAMESPACE As String = PRODUCT_NAME_SHORT & "Indi" & PRODUCT_DISPLAY_VERSION
    Public Const SYSTEM_NAMESPACE As String = PRODUCT_NAME_SHORT & "Systems" & PRODUCT_DISPLAY_VERSION

    ' ------------------------
    ' Product Defines
    ' ------------------------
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

    ''' <summary>
    ''' The middle parts are repeated literals rather than the product-define constants above, so
    ''' renaming one of those does not rename its namespace.
    ''' </summary>
    Public Const GMMA_NAMESPACE As String = PRODUCT_NAME_SHORT & "GMMA" & PRODUCT_DISPLAY_VERSION
    Public Const WELVOVEX_NAMESPACE As String = PRODUCT_NAME_SHORT & "Welvovex" & PRODUCT_DISPLAY_VERSION
    Public Const FVE_NAMESPACE As String = PRODUCT_NAME_SHORT & "FVE" & PRODUCT_DISPLAY_VERSION
    Public Const DBOX_NAMESPACE As String = PRODUCT_NAME_SHORT & "DBox" & PRODUCT_DISPLAY_VERSION
    Public Const VOLUMESYSTEM_NAMESPACE As String = PRODUCT_NAME_SHORT & "VolumeSystems" & PRODUCT_DISPLAY_VERSION
    Public Const ARMSUPPORT_NAMESPACE As String = PRODUCT_NAME_SHORT & "ARMSupport" & PRODUCT_DISPLAY_VERSION
    Public Const CAMPIVOT_NAMESPACE As String = PRODUCT_NAME_SHORT & "CamPivot" & PRODUCT_DISPLAY_VERSION
    Public Const RISINGSTOP_NAMESPACE As String = PRODUCT_NAME_SHORT & "RisingStop" & PRODUCT_DISPLAY_VERSION
    Public Const RSITLB_NAMESPACE As String = PRODUCT_NAME_SHORT & "RSITLB" & PRODUCT_DISPLAY_VERSION
    Public Const NSP31_NAMESPACE As String = PRODUCT_NAME_SHORT & "NSP31" & PRODUCT_DISPLAY_VERSION
    Public Const TRENDBREAK_NAMESPACE As String = PRODUCT_NAME_SHORT & "TrendBreak" & PRODUCT_DISPLAY_VERSION
    Public Const TLB_NAMESPACE As String = PRODUCT_NAME_SHORT & "TLBSystems" & PRODUCT_DISPLAY_VERSION
    Public Const TLB2_NAMESPACE As String = PRODUCT_NAME_SHORT & "TLBSystemsTwo" & PRODUCT_DISPLAY_VERSION
    Public Const CANDLEPS_NAMESPACE As String = PRODUCT_NAME_SHORT & "CandlePatternSystems" & PRODUCT_DISPLAY_VERSION
    Public Const CPS_NAMESPACE As String = PRODUCT_NAME_SHORT & "PatternSystems" & PRODUCT_DISPLAY_VERSION
    Public Const CPS2_NAMESPACE As String = PRODUCT_NAME_SHORT & "PatternSystemsTwo" & PRODUCT_DISPLAY_VERSION
    ''' <summary>
    ''' These three omit the PRODUCT_NAME_SHORT prefix, so the result is e.g. "RMStop120".
    ''' </summary>
    Public Const VALIDTL_NAMESPACE As String = "ValidTrendLine" & PRODUCT_DISPLAY_VERSION
    Public Const RMSTOP_NAMESPACE As String = "RMStop" & PRODUCT_DISPLAY_VERSION
    Public Const TRADABILITY_NAMESPACE As String = "TradabilityIndex" & PRODUCT_DISPLAY_VERSION

End Module
