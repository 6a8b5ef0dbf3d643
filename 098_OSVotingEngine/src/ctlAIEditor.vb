' Declares the shared state of an editor control that inherits ctlBase: its constructor, its
' disposal, and the events it raises to its host. Two grids are each backed by a DataTable, a
' DataView and a CGrid wrapper: one for the main editor rows and one for frequency-domain rows.
' Boolean fields hold display and mode flags, and an input array holds the entries being edited.
' The designer components must exist before the grids can be used, so InitializeComponent has to
' run first.
#Region " Imports "

Imports EldeLin.CBase
Imports EldeLin.CStrategyBlockBase
Imports OSDataStoreAPI.CDataStores
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithmSolver
Imports MiviVio.CReportingEngine
Imports OSUtility.CColumnAttributes
Imports OSUtility.CConversions
Imports OSUtility.CGrid
Imports OSUtility.CGridAttributes
Imports OSUtility.CGridColors
Imports OSUtility.CLicensing
Imports OSUtility.CLicensing.enumFeatures
Imports OSUtility.CMessages
Imports OSUtility.CommonAIFileDisplayRoutines
Imports OSUtility.CMathDoubles
Imports OSUtility.CMathVariants
Imports OSUtility.CMathStats
Imports OSUtility.CFileSystem
Imports OSUtility.CAIEditor
Imports OSUtility.modAIEditor
Imports OSUtility.modAITypes
Imports OSUtility.CModuleTypes
Imports OSUtility.CStrings
Imports OSUtility.CVariants
Imports OSUtility.Utilities
Imports OSUtility.enumAIOutputType
Imports OSVotingEngine.modAIConstants
Imports OSVotingEngineResource.modResources
Imports OSEditor.ctlAIVariable

#End Region 'Imports

Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' The {0} placeholder has to be filled in by formatting before the text is shown. vbCrLf
    ''' breaks the prompt into two lines, and the second line tells the user that answering No
    ''' enters every item as a separate gene.
    ''' </summary>
    Private Const FREQUENCY_DOMAIN_MESSAGE As String = "Do you want to enter this {0} as a Frequency Domain?" & vbCrLf & "Choose 'No' to enter all as individual genes."

    Private mbShowLong As Boolean
    Private mdvAIEditor As DataView
    Private mdvFrequencyDomain As DataView
    Private mdtAIEditor As DataTable
    Private mdtFrequencyDomain As DataTable
    Private matInputs() As TypeInput
    Private msProject As String
    Private msVBABaseName As String
    Private mnAIType As OSUtility.enuAIType
    Private mbDataFilters As Boolean
    Private mbDisplay As Boolean
    Private mbCopyPaste As Boolean
    Private mbPostTraining As Boolean
    Private mbGADisplayGeneStats As Boolean
    Private manDisabled() As Integer

    ''' <summary>
    ''' Because these fields are WithEvents, any Handles clauses on them follow the object currently
    ''' assigned. Assigning a new CGrid moves those handlers to the new instance.
    ''' </summary>
    Private WithEvents moGridAIEditor As OSUtility.CGrid
    Private WithEvents moGridFrequencyDomain As OSUtility.CGrid
    Friend WithEvents cmdCondition As System.Windows.Forms.Button
    Friend WithEvents tdbFrequencyDomain As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private mbSemaphore As Boolean

    Friend WithEvents mnuAddFilter As System.Windows.Forms.MenuItem
    Friend WithEvents chkPreserveGene As System.Windows.Forms.CheckBox
    Private mbKBEditor As Boolean
    Friend WithEvents mnuImport As System.Windows.Forms.MenuItem
    Private mbDynamic As Boolean

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyBase.New has to run before InitializeComponent. Until InitializeComponent returns, the
    ''' designer-created controls are Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tdbAIEditor As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents cmdAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuAdd As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMeasurement As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBoolean As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSymbol As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGroup As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnuCopyPaste As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents chkDisable As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The components container is disposed only when disposing is True, that is, on an explicit
    ''' Dispose call rather than during finalization. The Nothing check covers a form with no
    ''' container components. MyBase.Dispose runs in both cases.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Events"

    'Events Passed to the Strategy Editor.

    Public Event AddNewInput As AddNewInputEventHandler
    ''' <summary>
    ''' These events are Friend, so only code in the same assembly can handle them. AddNewInput, by
    ''' contrast, is Public and can be handled from any assembly.
    ''' </summary>
    Friend Event EditInput As EditInputEventHandler
    Friend Event SelectedInputChanged As SelectedInputChangedEventHandler
    Friend Event RemoveGeneFromKBs As RemoveGeneFromKBsEventHandler
    Friend Event DisableFrequencyDomain As DisableFrequencyDomainEventHandler
    Friend Event IsTrained As IsTrainedEventHandler

#End Region

End Class
