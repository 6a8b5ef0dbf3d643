' Holds the project's display names, namespace string and strong-name key path as constants.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms


Friend Module modMain
    Friend Const PROJECT_NAME = "Graphical Objects Library"
    Friend Const PROJECT_NAME_SHORT = "Graphs"
    Friend Const PROJECT_NAMESPACE = "OSGraphs"

    Friend Const PROJECT_ASSEMBLY_KEY = "Z:\VB60\Dlls\Graphs.snk"

End Module
