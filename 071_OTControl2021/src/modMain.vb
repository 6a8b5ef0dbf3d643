Option Explicit On
Option Strict On

''' <summary>
''' MODULE:           modMain
''' 
''' Description:      The main module for the Control Library project (control hooks for accessing
'''                   core OT functionality).
''' </summary>
''' <remarks></remarks>
Friend Module modMain
    ''' <summary>
    ''' Friend constants naming this library; they are visible only inside this assembly.
    ''' </summary>
    Friend Const PROJECT_NAME As String = "Control Library"
    Friend Const PROJECT_NAME_SHORT As String = "Control"
    Friend Const PROJECT_NAMESPACE As String = "OTControl2021"
    ''' <summary>
    ''' Path of the strong-name key file, kept as a string constant.
    ''' </summary>
    Friend Const PROJECT_ASSEMBLY_KEY As String = "W:\VB60\Dlls\Control.snk"

End Module
