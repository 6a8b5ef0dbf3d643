Option Strict On
Option Explicit On

''' <summary>
''' The voting engine's globals: the libraries it starts (CVotingEngineLib.InitError), the
''' indicator library its blocks plot with, the host's trade-plan and fulcrum managers, the
''' optimisation trace switch and the licence object it reads.
''' </summary>
Public Module modMain

    Friend Const CR As String = vbCrLf
    Friend Const CR2 As String = vbCrLf & vbCrLf

    Public goGeneticAlgorithmLib As OSGeneticAlgorithmSolver.CGeneticAlgorithmLib
    Public goNeuralNetworkLib As OSNeuralNetworkSolver.CNeuralNetworkLib

    Public goIndiLib As EldeLin.CIndicatorLibBase

    ' Set by the host through CVotingEngineLib.SetTradePlanManager / SetFulcrumManager.
    Public goTradePlanManager As EldeLin.ITradePlanManager
    Public goFulcrumManager As EldeLin.IFulcrumManager

    ' The kind of user the formula editors open for (the host's edition); an end user unless
    ' the host says otherwise.
    Public gnProgramType As Editor.Enums.UserType = Editor.Enums.UserType.EndUser

    ' Whether CBlockStops keeps its exits between runs; the strategy manager turns it off.
    Public gbCacheExits As Boolean

    ' Traces the optimisers (COptimizator, the blocks' optimisation); level from the config file.
    Public gtsOptimize As New TraceSwitch("Optimize", "Voting engine optimisation")

    ''' <summary>
    ''' The licence object the reporting engine initializes: the voting engine reads the same
    ''' authorizations.
    ''' </summary>
    Public ReadOnly Property goSecurity() As OSIndi.CSecurity
        Get
            Return MiviVio.modMain.SharedSecurity
        End Get
    End Property

End Module
