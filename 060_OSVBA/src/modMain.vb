''' <summary>
''' Assembly-wide constants for naming, file locations and dynamic compilation. msReferences and
''' msImports are comma-separated lists of assembly files and namespaces. modSDKWrapper.Compile
''' passes the same import list, and the same reference list plus OSEditor.dll, as literals of its
''' own, so editing these constants does not change that compile. msLanguageDll and masLanguageDll
''' start with one default path each and are replaced by modVBA.InitializeReferences.
''' </summary>
Module modMain

    Friend Const PROJECT_NAME As String = "VBA"
    Friend Const PROJECT_NAME_SHORT As String = "VBA"      ' Used exclusively in the Window Registry under the recent file keys.
    Friend Const PROJECT_NAMESPACE As String = "OSVBA"
    Friend Const PROJECT_ASSEMBLY_KEY = "Z:\VB60\Dlls\" & PROJECT_NAME & ".snk"

    ''' <summary>
    ''' The leading backslash lets the name be appended directly to a folder path.
    ''' </summary>
    Public Const INI_DB As String = "\OmniScanRT.otd"
    Public Const gsPlotFlag As String = "_bPlotFlag"

    Friend Const msReferences As String = "Microsoft.VisualBasic.dll," & _
                                            "System.dll," & _
                                            "System.Data.dll," & _
                                            "System.Drawing.dll," & _
                                            "System.Windows.Forms.dll," & _
                                            "System.Xml.dll," & _
                                            "EldeLin.dll," & _
                                            "OSLanguage.dll" 

    Friend Const msImports As String = "Microsoft.VisualBasic," & _
                                            "System," & _
                                            "System.Collections," & _
                                            "System.Data," & _
                                            "System.Diagnostics," & _
                                            "System.Drawing," & _
                                            "System.Windows.Forms," & _
                                            "System.Drawing.Color," & _
                                            "EldeLin," & _
                                            "OSLanguage," & _
                                            "OSLanguage.Signal"
    Friend Const VOTING_ENG_NAMESPACE As String = "OTVotingEngine"


    ''' <summary>
    ''' These are fields rather than constants so InitializeReferences can swap them at run time.
    ''' Each default entry begins with a backslash, the same form as the relative DLL path that
    ''' modSDKWrapper appends to UserAppPath.
    ''' </summary>
    Friend msLanguageDll() As String = {"\Dlls\OTLanguage.dll"}
    Friend masLanguageDll() As String = {"\Dlls\OTLanguage.dll"}

End Module
