Imports System.Windows.Forms
Imports MiviVio.TCLResultsEngine
Imports EldeLin.Security


''' <summary>
''' Friend members here are shared across this assembly and hidden from other assemblies.
''' </summary>
Public Module modMain

    Friend Const PROJECT_NAME As String = "Reporting Engine"
    Friend Const PROJECT_NAME_SHORT As String = "ReportingEngine"
    Friend Const PROJECT_NAMESPACE As String = "MiviVio"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "Z:\VB60\Dlls\ReportingEngine.snk"

    ''' <summary>
    ''' Use this one literal so every use keeps the same spelling.
    ''' </summary>
    Friend Const ALLSTRATEGIES As String = "All Strategies"

    ' Reporting Engine Library
    Friend goReportingEngineLib As CReportingEngineLib

    'New Security Object
    Friend goSecurity As New CSecurity

    ''' <summary>
    ''' The same licence object, for the voting engine, which reads the same authorizations.
    ''' </summary>
    Public ReadOnly Property SharedSecurity() As CSecurity
        Get
            Return goSecurity
        End Get
    End Property

End Module
