Option Explicit On
Option Strict Off ' cheat a bit internally, but not externally

Friend Module modMain

    Friend Const PROJECT_NAME As String = "Web Communications Library"
    Friend Const PROJECT_NAME_SHORT As String = "Web"
    ''' <summary>
    ''' Kept equal to the Namespace declared around these modules, RenbeLix.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE As String = "RenbeLix"
    ' the project key
    Friend Const PROJECT_ASSEMBLY_KEY As String = "X:\VB60\Dlls\GalriRix.snk"

End Module
