' Declares the state of a strategy flow chart user control built on EldeLin.ctlBase. This state
' covers designer-created labels, combo boxes, a timeframe grid and option controls, plus a
' private set of ctlBlockLabel instances and the voting trees, timeframe lists, drag flags and
' zoom-scaled layout sizes that they share. The constructor only runs InitializeComponent, and the
' Dispose override releases the designer component container before handing off to the base
' control. Option Strict Off permits late binding and implicit narrowing conversions throughout
' the class.
Option Strict Off
Option Explicit On

Imports OSVBA
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctlStrategyFlowChart
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base class Dispose run even if releasing the component
        ' container throws.
        Try
            ' Managed components are released only when disposing is True; when it is False, only
            ' the base cleanup runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These designer fields are declared WithEvents, so handlers with Handles clauses on them are
    ''' attached whenever a control is assigned to the field.
    ''' </summary>
    Friend WithEvents lblctlBlockNSP33 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockNSP31 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockTradePlans As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockARM2R3 As Label
    Friend WithEvents lblctlBlockFilters As Label
    Friend WithEvents lblctlBlockARM2R2 As Label
    Friend WithEvents lblctlBlockScoring As Label
    Friend WithEvents lblctlBlockVoting As Label
    Friend WithEvents lblctlBlockOrders As Label
    Friend WithEvents lblctlBlockConfirmation As Label
    Friend WithEvents lblctlBlockGASignals As Label
    Friend WithEvents lblctlBlockPerformance As Label
    Friend WithEvents lblctlBlockSystemTesting As Label
    Friend WithEvents lblAdvisorVoting As Label
    Friend WithEvents fraSetup As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSetup As System.Windows.Forms.ComboBox
    Friend WithEvents fraTimeFrames As System.Windows.Forms.GroupBox
    Friend WithEvents tdbTimeframes As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents optTimeFrameCustom As System.Windows.Forms.RadioButton
    Friend WithEvents optTimeframeAll As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuSDK As System.Windows.Forms.ContextMenu
    Friend WithEvents pnlBlocks As Panel
    Friend WithEvents chkDynamicOptimization As CheckBox
    Friend WithEvents fraChartTemplate As GroupBox
    Friend WithEvents cmbChartTemplate As ComboBox
    Friend WithEvents lblctlBlockSeasonality As Label
    Friend WithEvents lblctlBlockRTTrading As Label
    Friend WithEvents lblctlBlockTradeScope As Label
    Friend WithEvents lblctlBlockExpectancy As Label
    Friend WithEvents fraNotes As GroupBox
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents lblctlBlockFulgentAI As Label


#Region " Events "

#End Region


#Region " Constants "

    ''' <summary>
    ''' These are unscaled layout sizes, and the matching mn fields further down start from them.
    ''' </summary>
    Private Const ORIG_BLOCK_WIDTH As Integer = 100
    Private Const ORIG_BLOCK_HEIGHT As Integer = 60
    Private Const ORIG_SPACING_X As Integer = 25
    Private Const ORIG_SPACING_Y As Integer = 25
    Private Const ORIG_LINE_SPACING_X As Integer = 15
    Private Const ORIG_LINE_SPACING_Y As Integer = 10
    Private Const ORIG_ARROW_SIZE As Integer = 4
    Private Const MIN_VERT_LEVELS As Integer = 2
    Private Const ORIG_VERT_OFFSET As Integer = 34

    ''' <summary>
    ''' These cap the zoom steps in each direction and pair with the mnZoomInCount and
    ''' mnZoomOutCount counters.
    ''' </summary>
    Private Const MAX_ZOOM_INs As Integer = 5
    Private Const MAX_ZOOM_OUTS As Integer = 5
    ''' <summary>
    ''' The two factors are reciprocals: a block width of 100 scaled by ZInFactor becomes 110, and
    ''' 110 scaled by ZOutFactor comes back to about 100.
    ''' </summary>
    Private Const ZOutFactor As Single = 0.9090909F
    Private Const ZInFactor As Single = 1.1F

    ''' <summary>
    ''' With no As clause, these constants take the type of their literal, which is Integer.
    ''' </summary>
    Private Const REGWIDTH = 104
    Private Const SHORTWIDTH = 92

    ''' <summary>
    ''' These are resource names stored as strings in a prefix, file name and extension form.
    ''' </summary>
    Private Const DRAG_CURSOR_PATH As String = "OSVotingEngineResource.drag.cur"
    Private Const LONG_SIGNAL_PATH As String = "OSVotingEngineResource.long.gif"
    Private Const SHORT_SIGNAL_PATH As String = "OSVotingEngineResource.short.gif"

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Each block label is created by its field initializer, which runs before the constructor body
    ''' and so before InitializeComponent. WithEvents lets Handles clauses bind to each label's
    ''' events.
    ''' </summary>
    Private WithEvents ctlBlockSystemTesting As New ctlBlockLabel
    Private WithEvents ctlBlockARM2R2 As New ctlBlockLabel
    Private WithEvents ctlBlockARM2R3 As New ctlBlockLabel
    Private WithEvents ctlBlockConfirmation As New ctlBlockLabel
    Private WithEvents ctlBlockVoting As New ctlBlockLabel
    Private WithEvents ctlBlockFilters As New ctlBlockLabel
    Private WithEvents ctlBlockSeasonality As New ctlBlockLabel
    Private WithEvents ctlBlockGASignals As New ctlBlockLabel
    Private WithEvents ctlBlockPerformance As New ctlBlockLabel
    Private WithEvents ctlBlockOrders As New ctlBlockLabel
    Private WithEvents ctlBlockScoring As New ctlBlockLabel
    Private WithEvents ctlBlockTradePlans As New ctlBlockLabel
    Private WithEvents ctlBlockFulcrum As New ctlBlockLabel
    Private WithEvents ctlBlockNSP31 As New ctlBlockLabel
    Private WithEvents ctlBlockNSP33 As New ctlBlockLabel
    Private WithEvents ctlBlockNSP35 As New ctlBlockLabel
    Private WithEvents ctlBlockNSP41 As New ctlBlockLabel
    Private WithEvents ctlBlockConsensus As New ctlBlockLabel
    Private WithEvents ctlBlockRTTrading As New ctlBlockLabel
    Private WithEvents ctlBlockTradeScope As New ctlBlockLabel
    Private WithEvents ctlBlockExpectancy As New ctlBlockLabel
    Private WithEvents ctlBlockFulgentAI As New ctlBlockLabel

    '' This is the Strategy Voting tree taken from the SC file
    Private moTree As CVotingTree
    Private moTreeOriginal As CVotingTree
    Private maoTrees() As CVotingTree
    Private mcolStrategies As SortedList
    Private mcolAllTimeFrames As SortedList
    Private mcolEnabledTimeFrames As SortedList
    Private mbAllTimeFrames As Boolean
    Private mdtTimeFrames As DataTable
    Private mdSettingsDate As Date
    Private mbEditMode As Boolean
    Private moDP As EldeLin.CNSDPBase
    Private moSymbol As EldeLin.INSSymbol
    Private mnRec As Integer
    Private moSignals As EldeLin.CVotingSignalsBase
    Private moResult As EldeLin.CVotingResultBase
    Private mtAnalyzeSettings As EldeLin.TypeAnalyzeSettings

    ' These drag keys are used to drag and drop a block from a form with more than one block.
    Private moDragCursor As Cursor
    Private moBlockOrigLocation As Point
    Private mbDrawRect As Boolean
    Private mbDragging As Boolean
    Private mbIgnoreMouseUp As Boolean

    ''' <summary>
    ''' This flag starts True, unlike the other Boolean flags, which default to False.
    ''' </summary>
    Private mbPaintFlowChart As Boolean = True

    ''' <summary>
    ''' These hold the current, zoom-adjusted layout sizes, and each begins equal to its ORIG
    ''' constant. An unzoomed chart therefore uses blocks of 100 by 60 with gaps of 25.
    ''' </summary>
    Private mnCurrentBlockWidth As Integer = ORIG_BLOCK_WIDTH
    Private mnCurrentBlockHeight As Integer = ORIG_BLOCK_HEIGHT
    Private mnArrowSize As Integer = ORIG_ARROW_SIZE
    Private mnSpacingX As Integer = ORIG_SPACING_X
    Private mnSpacingY As Integer = ORIG_SPACING_Y
    Private mnLineSpacingX As Integer = ORIG_LINE_SPACING_X
    Private mnLineSpacingY As Integer = ORIG_LINE_SPACING_Y
    Private mnVerticalLineOffSet As Integer = ORIG_VERT_OFFSET

    ''' <summary>
    ''' Both counters default to zero and are meant to stay within MAX_ZOOM_INs and MAX_ZOOM_OUTS.
    ''' </summary>
    Private mnZoomInCount As Integer
    Private mnZoomOutCount As Integer

    Private mnX As Integer
    Private mnY As Integer
    Private mnOffsetX As Integer
    Private mnOffsetY As Integer
    ''' <summary>
    ''' The field is a Single, so it can hold a fractional point size such as 7.5.
    ''' </summary>
    Private mfFontSize As Single = 7.5

    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private mdelAddBlock As EldeLin.CStrategyBlockBase.DelegateAddStrategyMakerBlock

    ' Strings.
    Private msProfileName As String = ""
    ''' <summary>
    ''' The string fields start as empty strings, so they are never Nothing before their first
    ''' assignment.
    ''' </summary>
    Private msStrategyName As String = ""
    Private msStrategyPath As String = ""
    Private msProfilePath As String = ""
    Private msResultsPath As String = ""

    Private msAddProgID As String = ""

    ''' <summary>
    ''' The block identifier strings also all start empty.
    ''' </summary>
    Private msBlockID As String = ""
    Private msLastParentBlockID As String = ""
    Private msLastChildBlockID As String = ""
    Private msStartParentBlockID As String = ""
    Private msStartChildBlockID As String = ""

    Private maoLbl() As Label
    Private mbInitialized As Boolean

    ' This variable is solely for keeping track of the  
    ' blocks that are checked in autoselect mode.
    Private moDisabledBlockTypes As List(Of String)
    Private mbAutoSelectChcked As Boolean
    Private mbStrategyEnabled As Boolean
    Private moTemplateCheckedBlockTypes As List(Of String)
    Private mbDynamicOptimization As Boolean

#End Region

    ''' <summary>
    ''' The constructor body runs after the field initializers, so the block labels already exist
    ''' when InitializeComponent builds the designer controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
