Imports System.Collections.Generic
Imports OSGeneticAlgorithmSolver
Imports OSUtility
Imports EldeLin

Partial Friend Class frmBlockGASignals
    Inherits EldeLin.frmBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    ''' <summary>
    ''' These Public members are still reachable only inside this assembly, because the class itself
    ''' is Friend.
    ''' </summary>
    Public WithEvents fraGASettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblIterations2 As System.Windows.Forms.Label
    Friend WithEvents lblReinitialize As System.Windows.Forms.Label
    Friend WithEvents lblDiscretization As System.Windows.Forms.Label
    Friend WithEvents txtDiscretization As System.Windows.Forms.TextBox
    Public WithEvents txtMutation As System.Windows.Forms.TextBox
    Public WithEvents txtPopSize As System.Windows.Forms.TextBox
    Public WithEvents lblIterations As System.Windows.Forms.Label
    Public WithEvents lblMutation As System.Windows.Forms.Label
    Public WithEvents lblPopSize As System.Windows.Forms.Label
    Public WithEvents txtNumRules As System.Windows.Forms.TextBox
    Public WithEvents lblNumRules As System.Windows.Forms.Label
    Friend WithEvents txtMaxHits As System.Windows.Forms.TextBox
    Friend WithEvents chkMaxHits As System.Windows.Forms.CheckBox
    Friend WithEvents lblIgnoreBars As System.Windows.Forms.Label
    Friend WithEvents chkCombineHits As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optViewShort As System.Windows.Forms.RadioButton
    Friend WithEvents optViewLong As System.Windows.Forms.RadioButton
    Friend WithEvents cmdLoadInputs As System.Windows.Forms.Button
    Friend WithEvents chkAutomaticTuning As System.Windows.Forms.CheckBox
    Friend WithEvents fraAutoReplaceInputs As System.Windows.Forms.GroupBox
    Friend WithEvents txtNumInputReplacement As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumMaxInputs As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoInputs As System.Windows.Forms.CheckBox
    Friend WithEvents chkUploadInputStats As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents optFilterAny As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAutoReplaceInputs As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtMinEC As System.Windows.Forms.TextBox
    Friend WithEvents chkMinEC As System.Windows.Forms.CheckBox
    Friend WithEvents chkDynamicLockTrainedPeriods As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaxGenesEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents cmdInternalValidationSettings As System.Windows.Forms.Button
    Friend WithEvents chkInternalValidation As System.Windows.Forms.CheckBox
    Friend WithEvents cmdTuningSettings As System.Windows.Forms.Button
    Friend WithEvents optCombineExit As System.Windows.Forms.RadioButton
    Friend WithEvents optCombineBars As System.Windows.Forms.RadioButton
    Friend WithEvents lblctlAITarget As System.Windows.Forms.Label

    'Path
    Private msPath As String
    Private msUniqueID As String
    Private msVBABaseName As String
    'Dirty
    Private mbDirty As Boolean
    ''' <summary>
    ''' This flag is separate from mbDirty. An ordinary edit marks the settings changed, while a
    ''' data period change also requires a new pool to be defined.
    ''' </summary>
    Private mbNeedNewSamples As Boolean    'Used when the data period changes; forces the need to redefine the Genetic Algorithm pool

    Private moGA As CGeneticAlgorithm
    'Whether or not we solve for longs, shorts, or both
    Private mbLong As Boolean
    ''' <summary>
    ''' mbLong and mbShort are independent flags. Solving both sides means both are True rather than
    ''' a third value.
    ''' </summary>
    Private mbShort As Boolean
    ''Whether or not we are creating new samples.  If we aren't, then we are reusing the previously created one.
    Private mbSamples As Boolean
    Private mbReset As Boolean    'A boolean for whether or not we want to set the loop back to default values or constrain them
    ''' <summary>
    ''' This flag is only declared here and never set in this part of the class. It keeps its
    ''' default of False until other code assigns it.
    ''' </summary>
    Private mbWindows10 As Boolean

    'Regeneration delegate
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private mbInit As Boolean
    ''' <summary>
    ''' Instance field initializers run after MyBase.New and before the rest of the constructor
    ''' body. So ctlAIEditor1, ctlAIDataFilters1 and ctlAITarget1 already exist when
    ''' InitializeComponent places them on the form.
    ''' </summary>
    Friend WithEvents ctlAIEditor1 As ctlAIEditor = New ctlAIEditor()
    Friend WithEvents ctlAIDataFilters1 As ctlAIEditor = New ctlAIEditor()
    ''' <summary>
    ''' Without WithEvents, Handles clauses cannot bind to ctlAITarget1's events. Any handlers for
    ''' it have to be attached with AddHandler.
    ''' </summary>
    Friend ctlAITarget1 As ctlAITarget = New ctlAITarget()
    'Local variable to track the validation method used for generating data sets
    Private mnDataSetValidationMethod As CGADataSet.EnumDataSetMethod
    '''Stores the number of validation samples desired
    Private mnNumValidationDataSets As Integer
    'Number of bars to use for training (if the validation data set prevents equal sized training samples)
    Private mnValidationTrainNumBars As Integer
    'Number of bars that the signal covers
    Private mnValidateNumBars As Integer
    ''Tuning variables
    Private mbTuning_TunePPT As Boolean = True    'Whether to tune population per target based on the hit rate
    Private mbTuning_TuneHR As Boolean = True    'Whether to tune hitrate based on the hit rate
    Private mbTuning_TuneEC As Boolean = False    'Whether to tune expected move based on the hit rate
    Private mbTuning_TuneAPR As Boolean = False    'Whether to tune average period return based on the hit rate
    Private mbTuning_TuneUniqueness As Boolean = False    'Whether to tune unique rules
    Private mbTuning_TuneHits As Boolean = False    'Whether to tune based on number if hits by the iteration step up
    'Global variables
    Private BLOCK As String = EldeLin.modLocalize.TL("GA Signals Block")

    ''' <summary>
    ''' MyBase.New must come first so that frmBase is set up before the field initializers and
    ''' InitializeComponent touch the form.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' mbInit is True only while InitializeComponent runs. Anything that reads it during that
        ' call sees True, and it is False once construction finishes.
        mbInit = True
        InitializeComponent()
        mbInit = False
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on the Dispose path, not from the finalizer.
        ' components stays Nothing when the designer created no components, hence the check.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Form must always be disposed, whichever path called this, so that its window
        ' handle and child controls are released.
        MyBase.Dispose(disposing)
    End Sub

End Class
