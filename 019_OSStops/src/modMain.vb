Option Explicit On

Module modMain
#Region "CONSTANTS"

#Region "Project Constants"
    '-----------------------------------------------------------
    'Name of the library
    '-----------------------------------------------------------
    Friend Const PROJECT_NAME = "Stops Library"
    Friend Const PROJECT_NAME_SHORT = "Stops"

    ''' <summary>
    ''' Must match the Namespace OSStops declared in these files.
    ''' </summary>
    Friend Const PROJECT_NAMESPACE = "OSStops"

    '-----------------------------------------------------------
    'Project Assembly Key (use for strong name in .NET programs)
    '-----------------------------------------------------------     
    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\Stops.snk"

#End Region

#End Region

End Module
