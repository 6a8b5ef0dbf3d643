''' <summary>
''' The progress window's constructors: the designer's controls, and the fitness plot that
''' InitializeNSComponents lays over lblctlCurvePlot1.
''' </summary>
Partial Public Class frmGARun

    Public Sub New()
        InitializeComponent()
        ctlCurvePlot1 = New OSUtility.ctlCurvePlot
    End Sub

    ''' <summary>
    ''' The window for a run of oGA (Run is then given the same GA).
    ''' </summary>
    Public Sub New(ByVal oGA As CGeneticAlgorithm)
        Me.New()
        moGA = oGA
    End Sub

End Class
