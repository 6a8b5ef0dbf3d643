' Analyzes a trained long and short neural network by varying one input at a time over sampled
' data, recording for each input the lowest and highest average output score, and then graying out
' or removing inputs whose scores fail three user thresholds. Initialize must run first: it stores
' the caller's settings and networks, reads saved preferences, and builds the editor, the plot
' list and the three threshold rows. InitSampleData loads and caches rescaled samples, and
' DisplayStats fills the per-input score arrays from them. GetInputListByParams compares those
' arrays with the thresholds, and ApplyParameters feeds the result to the editor. mbShowLong picks
' which network every step works on, and the reset flags stop work on a network that is absent or
' was just reset.
Imports System.Data.OleDb

Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports EldeLin.modCommonTypes
Imports EldeLin.modOTError

Imports OSUtility
Imports OSUtility.modAITypes
Imports OSUtility.modCommonEnums
Imports OSUtility.modNumericFunctions
Imports OSUtility.modMiningUtils

Imports OSVotingEngineResource.CResourceManager
Imports OSNeuralNetworkSolver
Imports OSNeuralNetworkSolver.CNeuralNetwork

Friend Class frmBlockScoreAnalysis

    Inherits EldeLin.frmBase

    'Global Constants
    Private Const RANGE As String = "Network Range"
    ''' <summary>
    ''' Together with RANGE and REGRESSION, this is both an entry in the plot list and the key that
    ''' ShowPlot and cmbPlot_SelectedIndexChanged select on.
    ''' </summary>
    Private Const SENSITIVITY As String = "Input Sensitivity"
    Private Const REGRESSION As String = "Data Mining"
    ''' <summary>
    ''' INI section under which this form's preferences are loaded and saved in the file at msPath,
    ''' keyed by msUniqueID.
    ''' </summary>
    Private Const SECTION As String = "NNAnalysis"

    'Program variables
    Private msUniqueID As String
    ''' <summary>
    ''' Path of the Jet database that holds the network tables; it also serves as the preference
    ''' file path for CIni.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Copy of mcolInputs indexed from 1 to Count, with element 0 unused, so an index equals the
    ''' input number.
    ''' </summary>
    Private matInputs() As TypeInput
    Private mcolInputs As Collection

    'Network analysis data
    Private mafLongMinScore() As Single
    ''' <summary>
    ''' These four arrays are indexed by input number (element 0 unused) and hold percent scores
    ''' filled by DisplayStats and read by GetInputListByParams and the Score Range plot.
    ''' </summary>
    Private mafLongMaxScore() As Single
    Private mafShortMinScore() As Single
    Private mafShortMaxScore() As Single

    ''' <summary>
    ''' Rescaled samples for each network, one row per record and one column per network input,
    ''' filled by InitSampleData.
    ''' </summary>
    Private mafSamplesLong(,) As Single
    Private mafSamplesShort(,) As Single
    Private mafTargetLong() As Single
    Private mafTargetShort() As Single

    'Neural Networks to Analyze
    Private moLongNN As OSNeuralNetworkSolver.CNeuralNetwork
    Private moShortNN As OSNeuralNetworkSolver.CNeuralNetwork
    ''' <summary>
    ''' Number of sample rows in use for each network after the data set is resized.
    ''' </summary>
    Private mnLongSamples As Integer
    Private mnShortSamples As Integer
    ''' <summary>
    ''' Set once Analyze All has run for that network; until then GetInputListByParams returns
    ''' Nothing and no input is grayed out.
    ''' </summary>
    Private mbLongAnalyzed As Boolean
    Private mbShortAnalyzed As Boolean
    ''' <summary>
    ''' True when that network is absent or has been reset; InitSampleData and DisplayStats refuse
    ''' to work on a network while its flag is set.
    ''' </summary>
    Private mbLongReset As Boolean
    Private mbShortReset As Boolean
    ''' <summary>
    ''' True when the long network is the one shown; nearly every method branches on it.
    ''' </summary>
    Private mbShowLong As Boolean
    Private mbShowRegression As Boolean
    ''' <summary>
    ''' Gates the refresh in optShowLongs_CheckedChanged; set by InitSampleData, or at once by
    ''' Initialize for data mining networks.
    ''' </summary>
    Private mbInitialized As Boolean
    Private msVBABaseName As String

    'Plot variables
    Private mbPercentFitness As Boolean

    'UI Elements
    Private ctlCurvePlot1 As New OSUtility.ctlCurvePlot
    ''' <summary>
    ''' These plot and editor controls are sized onto placeholder labels by InitializeNSComponents.
    ''' </summary>
    Private ctlHistoPlot1 As New OSUtility.ctlHistogramPlot
    Private WithEvents ctlAIEditor1 As New ctlAIEditor
    Private WithEvents ctlAIStats1 As New ctlAIStats

    'Dynamic UI controls added to the parameters frame
    Private maoName() As Label
    ''' <summary>
    ''' Parallel arrays built by InitScrolls, one element per threshold row (0 minimum, 1 maximum, 2
    ''' range); each control's Tag holds its row index.
    ''' </summary>
    Private maoValueRange() As ScrollBar
    Private maoRangeEdit() As TextBox
    Private manRangeParam() As Integer

    ''' <summary>
    ''' Sample counts from the last load, used by InitSampleData to skip reloading; they hold the
    ''' count ResizeDataSet returned, compared against the next requested count.
    ''' </summary>
    Private mnLastLongSamples As Integer
    Private mnLastShortSamples As Integer

    'Network Symbol, Start and End Date, and Individual
    Private msSymbol As String
    Private mdStartDate As Date
    Private mdEndDate As Date
    Private mnIndividual As Integer
    Private mbResearch As Boolean

    'Form Methods
#Region "Form Methods"
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Initialize the Form
    Public Sub Initialize(ByVal colInputs As Collection, ByVal sPath As String, ByVal sUniqueID As String, ByVal sVBABaseName As String, _
                          ByVal bLongData As Boolean, ByVal bShortData As Boolean, ByVal bLongReg As Boolean, ByVal bShortReg As Boolean, _
                          ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, _
                          ByVal bShowLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, _
                          ByVal bResearch As Boolean)

        ' Stores the caller's settings, sizes the working arrays, decides which networks can be
        ' analyzed and names them in the title, then loads preferences and builds the editor,
        ' stats panel, plot list and threshold rows in that order.
        Dim oIni As CIni
        Dim nIndex As Integer

        'Initialize settings
        Me.msPath = sPath
        ' msUniqueID prefixes every table name used by this form and keys the preference entries.
        Me.msUniqueID = sUniqueID
        Me.msVBABaseName = sVBABaseName
        Me.mbShowLong = bShowLong
        Me.mcolInputs = colInputs

        Me.msSymbol = sSymbol
        Me.mdStartDate = dStartDate
        Me.mdEndDate = dEndDate
        Me.mnIndividual = nIndividual

        Me.mbResearch = bResearch

        ' The data dump button only appears in research mode.
        cmdCreateDataDump.Visible = mbResearch

        'Initialize working arrays
        ReDim Me.matInputs(mcolInputs.Count)
        ' Element 0 stays empty so input numbers can index the array directly.
        For nIndex = 1 To mcolInputs.Count
            Me.matInputs(nIndex) = mcolInputs.Item(nIndex)
        Next nIndex

        ' Sized Count + 1 so each input number from 1 to Count has a slot.
        ReDim Me.mafLongMinScore(colInputs.Count)
        ReDim Me.mafLongMaxScore(colInputs.Count)

        ReDim Me.mafShortMinScore(colInputs.Count)
        ReDim Me.mafShortMaxScore(colInputs.Count)

        'Limit networks to analyze to those which are present and definable.
        If (bLongData Or bLongReg) Then
            ' A network counts as present when it has data or regression results; the title then
            ' shows the symbol for non-global networks, the one-based individual for clustered
            ' ones and the end date for dynamic ones.
            Me.moLongNN = oLongNN

            'Add Symbol to the network's Title
            If Not Me.moLongNN.Global Then Me.Text = Me.Text & " - Symbol: " & sSymbol

            'Add Individual to the network's Title
            If Me.moLongNN.Cluster Then Me.Text = Me.Text & " - Individual: " & nIndividual + 1

            If Me.moLongNN.Dynamic Then Me.Text = Me.Text & " - End Date: " & dEndDate

            ' Regression is shown only when regression results exist and the network discretizes
            ' its inputs.
            If bLongReg AndAlso Me.moLongNN.Discretize Then Me.mbShowRegression = True
        Else
            ' Without a long network its option button cannot be chosen.
            Me.optLongs.Enabled = False
        End If

        If (bShortData Or bShortReg) Then
            Me.moShortNN = oShortNN

            'Add Symbol, End Date and Individual to the network's Title
            If Not (bLongData Or bLongReg) Then
                'Add Symbol to the network's Title
                If Not Me.moShortNN.Global Then Me.Text = Me.Text & " - Symbol: " & sSymbol

                'Add Individual to the network's Title
                If Me.moShortNN.Cluster Then Me.Text = Me.Text & " - Individual: " & nIndividual + 1

                If Me.moShortNN.Dynamic Then Me.Text = Me.Text & " - End Date: " & dEndDate

                ' The short network only decides the title and regression flag when no long
                ' network is present, so the title never lists the same details twice.
                If bShortReg AndAlso Me.moShortNN.Discretize Then Me.mbShowRegression = True
            End If
        Else
            Me.optShorts.Enabled = False
        End If

        'Get default data from file
        oIni = New CIni(msPath, msUniqueID)

        'Get number of samples to analyze
        txtNumSamples.Text = oIni.LoadData(SECTION, "NumSamples", 1000)

        'Retrieve which network to show from the preference file
        mbShowLong = oIni.LoadData(SECTION, "ShowLong", bShowLong)

        ' The preference file is closed before the controls are built.
        oIni.Dispose()
        oIni = Nothing

        ' Setting Checked raises optShowLongs_CheckedChanged; since mbShowLong already holds the
        ' saved preference, the handler reloads the editor only when the two differ.
        optLongs.Checked = bLongData Or bLongReg

        ' With no short network the view is forced to longs and the short side is marked reset, so
        ' nothing tries to load short data; the next block does the same for a missing long
        ' network.
        If Not (bShortData Or bShortReg) Then
            optLongs.Checked = True
            mbShortReset = True
        End If

        If Not (bLongData Or bLongReg) Then
            optShorts.Checked = True
            mbLongReset = True
        End If

        'Initialize Editor, Statistics and Plot List
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, enuAIType.eNeuralNet, False, True, Me.mbShowLong, IIf(mbShowLong, mbLongReset, mbShortReset), False, Nothing, Nothing)
        ' The editor's reset argument is the flag of whichever network is shown, so a reset
        ' network opens without analysis features.
        ctlAIEditor1.EnableCopyPaste = False

        ctlAIStats1.Initialize()

        ' InitPlotList selects the first plot, which raises cmbPlot_SelectedIndexChanged and draws
        ' it before the threshold rows exist.
        Me.InitPlotList()

        ' Initialize scrollbars
        InitScrolls()

        'If these are data mining go ahead and set up the editor properly
        If Not moLongNN Is Nothing Then
            If Me.moLongNN.DataMining Then
                mbInitialized = True
            End If
        Else
            If Me.moShortNN.DataMining Then
                mbInitialized = True
            End If
        End If
    End Sub

    'Initialize network statistics
    Private Sub InitStats()
        ' Rebuilds the working arrays from mcolInputs and reloads each present network's
        ' statistics from the database; RemoveListOfInputs calls it after inputs are removed so
        ' the arrays and input counts match the shrunken collection.
        Dim nIndex As Integer
        Dim oCon As CADOConnection

        'Initialize working arrays
        ReDim Me.matInputs(mcolInputs.Count)
        For nIndex = 1 To mcolInputs.Count
            Me.matInputs(nIndex) = mcolInputs.Item(nIndex)
        Next nIndex

        ReDim Me.mafLongMinScore(mcolInputs.Count)
        ReDim Me.mafLongMaxScore(mcolInputs.Count)

        ReDim Me.mafShortMinScore(mcolInputs.Count)
        ReDim Me.mafShortMaxScore(mcolInputs.Count)

        ' One shared Jet connection is opened for both networks and closed at the end.
        oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oCon.Open()

        'load LoNN stats data
        If Not Me.moLongNN Is Nothing Then
            ' Path, input count and input types are set before LoadNetworkStatistics; the True or
            ' False passed to CountInputs and GetInputTypes limits them to the long or short
            ' inputs.
            Me.moLongNN.Path = msPath
            Me.moLongNN.Inputs = CountInputs(mcolInputs, True)
            Me.moLongNN.SetBinArray(GetInputTypes(mcolInputs, True))

            Me.moLongNN.LoadNetworkStatistics(oCon, True, Me.msUniqueID, Me.msSymbol, Me.mdEndDate, Me.mnIndividual)
        End If

        'Load ShoNN stats data
        If Not Me.moShortNN Is Nothing Then
            Me.moShortNN.Path = msPath
            Me.moShortNN.Inputs = CountInputs(mcolInputs, False)
            Me.moShortNN.SetBinArray(GetInputTypes(mcolInputs, False))

            Me.moShortNN.LoadNetworkStatistics(oCon, False, Me.msUniqueID, Me.msSymbol, Me.mdEndDate, Me.mnIndividual)
        End If

        oCon.Close()
        oCon.Dispose()
    End Sub

    'Initialize scrollbars
    Private Sub InitScrolls()
        ' Builds three rows of label, text box and scrollbar inside fraParameters for the minimum
        ' score, maximum score and score range thresholds, seeded from preferences (defaults 40,
        ' 60 and 20), then sizes the frame and form to fit.
        Dim sItems() As String

        Dim oIni As CIni

        Dim nScrollIndex As Integer
        Dim nValueIndex As Integer
        Dim nInputIndex As Integer

        Dim nLow As Integer
        Dim nHigh As Integer
        Dim nDelta As Integer

        Dim anScrollMinMax(2) As Integer

        'Get default data from file
        oIni = New CIni(msPath, msUniqueID)

        'Retrieve the low score from the preference file
        nLow = oIni.LoadData(SECTION, "LowScore", 40)
        ' anScrollMinMax holds the three starting values in row order; a saved value outside 0 to
        ' 100 makes the scrollbar's Value assignment below throw.
        anScrollMinMax(0) = nLow

        'Retrieve the high score from the preference file
        nHigh = oIni.LoadData(SECTION, "HighScore", 60)
        anScrollMinMax(1) = nHigh

        'Retrieve the score range from the preference file
        nDelta = oIni.LoadData(SECTION, "DeltaScore", 20)
        anScrollMinMax(2) = nDelta

        oIni.Dispose()
        oIni = Nothing

        sItems = New String() {"Minimum Score <", "Maximum Score >", "Score Range >"}

        ' Empty arrays give Length 0, so each ReDim Preserve below grows them by exactly one
        ' element.
        ReDim maoName(-1)
        ReDim maoValueRange(-1)
        ReDim maoRangeEdit(-1)
        ReDim manRangeParam(-1)

        ' Loop through each of the parameters.
        nScrollIndex = 0

        Do
            ' Create a new control of the proper type and store it in the array.
            ReDim Preserve maoName(maoName.Length)
            maoName(maoName.Length - 1) = New Label
            maoName(maoName.Length - 1).Text = sItems(nScrollIndex)
            maoName(maoName.Length - 1).Parent = fraParameters

            ReDim Preserve maoRangeEdit(maoRangeEdit.Length)
            maoRangeEdit(maoRangeEdit.Length - 1) = New TextBox
            With maoRangeEdit(maoRangeEdit.Length - 1)
                .Parent = fraParameters
                ' The Tag lets ParamEditValue_Leave find the matching scrollbar and parameter.
                .Tag = maoRangeEdit.Length - 1
                .Text = anScrollMinMax(nScrollIndex)
                AddHandler .Leave, AddressOf ParamEditValue_Leave
            End With

            ReDim Preserve maoValueRange(maoValueRange.Length)
            maoValueRange(maoValueRange.Length - 1) = New HScrollBar
            With maoValueRange(maoValueRange.Length - 1)
                .SmallChange = 1
                .LargeChange = 1
                .Minimum = 0
                ' The 0 to 100 range matches the percent scores produced by DisplayStats.
                .Maximum = 100
                .Tag = maoValueRange.Length - 1
                .Parent = fraParameters
                .Value = anScrollMinMax(nScrollIndex)
                ' Value is set before the handler is attached, so building the rows does not
                ' trigger ApplyParameters.
                AddHandler .ValueChanged, AddressOf ParamValue_Changed
            End With

            ReDim Preserve manRangeParam(manRangeParam.Length)
            ' Maps each row to its parameter index, which is the same as the row index here.
            manRangeParam(manRangeParam.Length - 1) = nScrollIndex

            ' Continue with the next parameter.
            nScrollIndex = nScrollIndex + 1
        Loop While nScrollIndex <= 2

        Dim nWidth As Integer
        Dim nHeight As Integer
        Dim nTop As Integer

        ' Label spans 10 to 150, text box 150 to 185, and the scrollbar starts at 185 and takes
        ' the rest of the frame width less 55 pixels.
        nWidth = fraParameters.Width - 140 - 20
        nHeight = 20
        nTop = 15

        For nValueIndex = 0 To maoName.Length - 1
            maoName(nValueIndex).Left = 10
            maoName(nValueIndex).Top = nTop + 5
            maoName(nValueIndex).Height = 15
            maoName(nValueIndex).Width = 140
            maoName(nValueIndex).Show()

            maoValueRange(nValueIndex).Left = 185
            maoValueRange(nValueIndex).Top = nTop
            maoValueRange(nValueIndex).Height = nHeight
            maoValueRange(nValueIndex).Width = nWidth - 35
            maoValueRange(nValueIndex).Show()

            maoRangeEdit(nValueIndex).Left = 150
            maoRangeEdit(nValueIndex).Top = nTop
            maoRangeEdit(nValueIndex).Height = nHeight
            maoRangeEdit(nValueIndex).Width = 35
            maoRangeEdit(nValueIndex).Show()

            ' Each row takes 25 pixels: from top 15, the rows sit at 15, 40 and 65 and nTop ends
            ' at 90.
            nHeight = 20
            nTop = nTop + nHeight + 5
        Next nValueIndex

        fraParameters.Visible = True
        ' With three rows the frame becomes 95 pixels tall, and the form is then made exactly as
        ' tall as the frame's bottom edge.
        fraParameters.Height = nTop + 5

        nHeight = fraParameters.Top + fraParameters.Height
        Me.Height = nHeight
    End Sub

    'Initialize data samples
    Private Function InitSampleData(ByVal nNumSamples As Integer) As Boolean
        ' Loads, rescales and resizes the samples of the shown network, returning False with a
        ' message when that network is reset. Data is reloaded only when nNumSamples differs from
        ' the last loaded count, so repeated analyses with the same request reuse the arrays.
        Dim oNetwork As CNeuralNetwork

        Dim afSamples(,) As Single
        Dim aTars() As Single
        Dim anIndexes() As Integer
        Dim adEndDate() As Date
        Dim asSymbols() As String

        Dim nRecords As Integer
        Dim bFilter As Boolean

        Call goMouse.Busy()

        ' GetDataSetSize sizes the arrays, GetDataSet fills them, RescaleDataSet rescales them in
        ' place and ResizeDataSet writes the chosen samples back into the same arrays, returning
        ' the count in use.
        If mbShowLong Then
            If mbLongReset Then
                Me.mnLongSamples = 0
                MsgBox(TL("There is no Long Network to analyze."), MsgBoxStyle.Exclamation, TL("NN Post-Training Analysis"))
                goMouse.Done()
                Return False
            End If

            If mnLastLongSamples <> nNumSamples Then
                'Get data
                nRecords = moLongNN.GetDataSetSize(msUniqueID, True, msSymbol, mdStartDate, mdEndDate)
                Me.mafSamplesLong = New Single(nRecords - 1, moLongNN.Inputs - 1) {}
                Me.mafTargetLong = New Single(nRecords - 1) {}

                Me.sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Long Network.")
                ' The stored count is one less than the value GetDataSet returns, and that count
                ' is also written to the network's Longs property.
                Me.mnLongSamples = Me.moLongNN.GetDataSet(Me.msUniqueID, Me.moLongNN.Inputs, Me.mafSamplesLong, Me.mafTargetLong, anIndexes, adEndDate, asSymbols, True, msSymbol, mdStartDate, mdEndDate) - 1
                Me.moLongNN.Longs = Me.mnLongSamples
                moLongNN.RescaleDataSet(moLongNN.Inputs, mafSamplesLong, mafTargetLong, Nothing, Nothing, Nothing, Nothing, mnLongSamples, GetSignalTypes(mcolInputs), True)

                'Resize data set
                If mbShowLong Then
                    Me.sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Long Network.")
                    Me.mnLongSamples = moLongNN.ResizeDataSet(moLongNN.Inputs, mafSamplesLong, mafTargetLong, mafSamplesLong, mafTargetLong, mnLongSamples, nNumSamples)
                End If

                ' Caches the resized count so the next call with the same request skips reloading.
                mnLastLongSamples = mnLongSamples
            End If
        Else
            If mbShortReset Then
                Me.mnShortSamples = 0
                MsgBox(TL("There is no Short Network to analyze."), MsgBoxStyle.Exclamation, TL("NN Post-Training Analysis"))
                goMouse.Done()
                Return False
            End If

            If Me.mnLastShortSamples <> nNumSamples Then
                'Get data
                nRecords = moShortNN.GetDataSetSize(msUniqueID, False, msSymbol, mdStartDate, mdEndDate)
                Me.mafSamplesShort = New Single(nRecords - 1, moShortNN.Inputs - 1) {}
                Me.mafTargetShort = New Single(nRecords - 1) {}

                Me.sbMainStatus.Panels(0).Text = TL("Getting Data Samples for Short Network.")
                Me.mnShortSamples = Me.moShortNN.GetDataSet(Me.msUniqueID, Me.moShortNN.Inputs, Me.mafSamplesShort, mafTargetShort, anIndexes, adEndDate, asSymbols, False, msSymbol, mdStartDate, mdEndDate) - 1
                Me.moShortNN.Shorts = Me.mnShortSamples
                moShortNN.RescaleDataSet(moShortNN.Inputs, mafSamplesShort, mafTargetShort, Nothing, Nothing, Nothing, Nothing, mnShortSamples, GetSignalTypes(mcolInputs), True)

                'Resize data set
                If Not mbShowLong Then
                    Me.sbMainStatus.Panels(0).Text = TL("Resizing Data Set for Short Network.")
                    Me.mnShortSamples = moShortNN.ResizeDataSet(moShortNN.Inputs, mafSamplesShort, mafTargetShort, mafSamplesShort, mafTargetShort, mnShortSamples, nNumSamples)
                End If

                mnLastShortSamples = mnShortSamples
            End If
        End If

        Me.sbMainStatus.Panels(0).Text = TL("Ready.")

        ' Marks that sample data exists so later option changes refresh thresholds and plots.
        Me.mbInitialized = True

        goMouse.Done()

        Return True
    End Function

    'Initialize plot list
    Private Sub InitPlotList()
        ' Fills the plot list from the long network, or the short one when no long network exists:
        ' ordinary networks get Network Range and Input Sensitivity, while data mining networks
        ' get only Data Mining and lose Analyze All.
        Dim oNetwork As CNeuralNetwork

        If Not moLongNN Is Nothing Then
            oNetwork = moLongNN
        Else
            oNetwork = moShortNN
        End If

        If Not oNetwork Is Nothing Then
            Me.cmbPlot.Items.Clear()
            If Not oNetwork.DataMining Then
                Me.cmbPlot.Items.Add(TL(RANGE))
                Me.cmbPlot.Items.Add(TL(SENSITIVITY))
            End If

            If oNetwork.DataMining Then
                Me.cmbPlot.Items.Add(TL(REGRESSION))
                Me.cmdAnalyzeAll.Enabled = False
            End If

            ' Selecting index 0 raises cmbPlot_SelectedIndexChanged, which draws the first plot.
            Me.cmbPlot.SelectedIndex = 0
        End If
    End Sub

#End Region
    ''Translation methods 
#Region "Translate"

    'Translate each of the controls on the screen
    Protected Overrides Sub TranslateForm()
        'translate the close button
        cmdClose.Text = TL("&Close")
        ' Tooltips are reset on each translation so they follow the current language.
        ToolTip1.SetToolTip(Me.cmdClose, TL("Close the NN Post-Training Analyzer."))
        ToolTip1.SetToolTip(Me.cmbPlot, TL("Choose which plot to display."))
    End Sub

#End Region

    ''' <summary>
    ''' Fits the plot, editor and statistics controls to the bounds of their placeholder labels on
    ''' the form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        Call ctlCurvePlot1.SetControlSize(Me.lblctlCurvePlot1)
        Call ctlHistoPlot1.SetControlSize(Me.lblctlHistoPlot1)
        ctlAIEditor1.SetControlSize(Me.lblctlAIEditor)
        ctlAIStats1.SetControlSize(Me.lblctlAIStats)
    End Sub

#Region "Event Handlers"
    ''' <summary>
    ''' Runs when a threshold scrollbar moves: copies the new value into the row's text box and
    ''' recomputes which inputs to gray out. Exceptions are caught only when FilterNativeException
    ''' accepts them, and the native stack text it is passed goes into the logged entry.
    ''' </summary>
    Private Sub ParamValue_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim nScrollIndex As Integer
            Dim nValueIndex As Integer
            Dim nParamIndex As Integer

            Dim nValue As Single

            'Get the current value
            If TypeOf (sender) Is HScrollBar Then
                'Scrollbar parameter
                nScrollIndex = CInt(CType(sender, HScrollBar).Tag)
                ' Tag holds the row index set in InitScrolls.
                nParamIndex = Me.manRangeParam(nScrollIndex)
                nValue = CSng(CType(sender, HScrollBar).Value)
                ' The text box mirrors the scrollbar because GetInputListByParams reads the
                ' thresholds from the text boxes, not the scrollbars.
                Me.maoRangeEdit(nScrollIndex).Text = Format(nValue, "0")
                Me.maoRangeEdit(nScrollIndex).Refresh()
            End If

            ' Thresholds are reapplied on every change, so the editor updates as the scrollbar
            ' moves.
            ApplyParameters()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a threshold text box loses focus: rejects non-numeric text, moves the matching
    ''' scrollbar to the value clamped to its range, and reapplies the thresholds.
    ''' </summary>
    Private Sub ParamEditValue_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim nScrollIndex, nParamIndex As Integer
            Dim sValue As String

            Dim asParamName() As String = New String() {"Minimum Score", "Maximum Score", "Score Range"}
            Dim nValue As Single

            Dim nNewValue As Integer
            Dim bValueIsNumeric As Boolean

            ' Get the current text/numeric value
            If TypeOf (sender) Is TextBox Then
                ' Tag holds the row index, and manRangeParam turns it into the index for
                ' asParamName.
                nScrollIndex = CInt(CType(sender, TextBox).Tag)
                nParamIndex = manRangeParam(nScrollIndex)
                sValue = CType(sender, TextBox).Text
            Else
                'Unknown
                Throw New NotImplementedException("Parameter type not implemeneted.")
            End If

            ' Make sure the value is numeric and within the range
            bValueIsNumeric = IsNumeric(sValue)

            ' On non-numeric text the message is shown and the box keeps the bad text;
            ' GetInputListByParams then returns Nothing until it is corrected.
            If bValueIsNumeric = False Then
                'set a new value and remove focus from the edittext
                MsgBox(TL("Please enter a valid number for '%1'.", asParamName(nParamIndex)), _
                       MsgBoxStyle.Exclamation, "NN Post-Training Analysis")
                Exit Sub
            End If


            'Read Values from screen.
            nValue = Single.Parse(sValue)

            ' Detached so setting Value does not fire ParamValue_Changed, which would overwrite
            ' the text box with the clamped value and apply the thresholds a second time.
            RemoveHandler Me.maoValueRange(nScrollIndex).ValueChanged, AddressOf ParamValue_Changed
            ' CInt rounds half to even, so 12.5 becomes 12 and 13.5 becomes 14.
            nNewValue = CInt(nValue)
            ' Only the scrollbar is clamped: typing 150 moves it to 100, but the text box keeps
            ' 150 and that is the value used as a threshold.
            If nNewValue < maoValueRange(nScrollIndex).Minimum Then
                maoValueRange(nScrollIndex).Value = maoValueRange(nScrollIndex).Minimum
            ElseIf nNewValue > maoValueRange(nScrollIndex).Maximum Then
                maoValueRange(nScrollIndex).Value = maoValueRange(nScrollIndex).Maximum
            Else
                maoValueRange(nScrollIndex).Value = nNewValue
            End If
            ' The handler is attached again so later scrollbar moves still update the text box.
            AddHandler Me.maoValueRange(nScrollIndex).ValueChanged, AddressOf ParamValue_Changed

            ' Thresholds are reapplied once here, after the scrollbar is settled.
            Call ApplyParameters()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Close button: when the sample count is valid it saves the shown network, the
    ''' sample count and any numeric thresholds, then closes; an invalid count keeps the form open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim oIni As CIni

            Dim nSamples As Integer

            ' A bad sample count shows a message and stops the close, so nothing is saved.
            If Not ValidateNumSamples(nSamples) Then Exit Sub

            'Save setting for next time
            oIni = New CIni(msPath, msUniqueID)
            ' These keys are the ones Initialize and InitScrolls read back next time.
            oIni.SaveData(SECTION, "ShowLong", mbShowLong)
            oIni.SaveData(SECTION, "NumSamples", nSamples)
            ' Each threshold is saved only when its text box holds a number, leaving the previous
            ' saved value in place otherwise.
            If IsNumeric(maoRangeEdit(0).Text) Then oIni.SaveData(SECTION, "LowScore", NumericToUS(CInt(maoRangeEdit(0).Text)))
            If IsNumeric(maoRangeEdit(1).Text) Then oIni.SaveData(SECTION, "HighScore", NumericToUS(CInt(maoRangeEdit(1).Text)))
            If IsNumeric(maoRangeEdit(2).Text) Then oIni.SaveData(SECTION, "DeltaScore", NumericToUS(CInt(maoRangeEdit(2).Text)))
            oIni.Dispose()
            oIni = Nothing

            'Hide the form
            Me.Close()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both option buttons raise this event when either changes; comparing with mbShowLong means
    ''' the editor is reloaded only once per switch.
    ''' </summary>
    Private Sub optShowLongs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optLongs.CheckedChanged, optShorts.CheckedChanged
        Dim sNativeCallStack As String = String.Empty
        Try

            'Hide changes to other inputs
            If Me.mbShowLong <> Me.optLongs.Checked Then
                'Reload editor
                Me.mbShowLong = Me.optLongs.Checked
                ' The editor is rebuilt for the newly shown network, using that network's reset
                ' flag.
                ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName, False, enuAIType.eNeuralNet, False, True, Me.mbShowLong, IIf(mbShowLong, mbLongReset, mbShortReset), False, Nothing, Nothing)
                ' Copy and paste are enabled only when both networks are reset.
                ctlAIEditor1.EnableCopyPaste = mbLongReset And mbShortReset

                ' Before any sample data exists there are no scores to apply or plot.
                If Me.mbInitialized Then

                    Me.ApplyParameters()

                    'Update plot
                    Me.cmbPlot.SelectedIndex = 0
                    ' Called directly because setting SelectedIndex to a value it already has
                    ' raises no change event.
                    ShowPlot()
                End If
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the buttons that fit the chosen plot and redraws it; the selected item is compared
    ''' with the untranslated constants.
    ''' </summary>
    Private Sub cmbPlot_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPlot.SelectedIndexChanged
        Dim sNativeCallStack As String = String.Empty
        Try

            'Display this kind of plot
            Me.cmdUpdate.Enabled = Not (Me.cmbPlot.SelectedItem.ToString = RANGE)
            ' Analyze All is disabled while the data mining summary is shown, and Update is
            ' disabled for the range plot.
            Me.cmdAnalyzeAll.Enabled = Not (Me.cmbPlot.SelectedItem.ToString = REGRESSION)

            'These don't update automatically!
            ShowPlot()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Redraws analysis for the single selected input: data mining networks just redraw their
    ''' stored statistics, while other networks load samples, recompute that input's sensitivity
    ''' with a plot, and reapply the thresholds.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim sNativeCallStack As String = String.Empty
        Dim nSamples As Integer
        Try

            'Update data set
            If Me.ctlAIEditor1.tdbAIEditor.SelectedRows.Count = 1 Then
                ' AndAlso binds tighter than OrElse, so this reads as the long network being shown
                ' and data mining, or the short network being shown and data mining.
                If mbShowLong AndAlso Me.moLongNN.DataMining OrElse _
                   Not mbShowLong AndAlso Me.moShortNN.DataMining Then
                    ShowPlot()
                Else
                    ' Validation stops here with a message when the sample count is not a positive
                    ' number.
                    If Not ValidateNumSamples(nSamples) Then Exit Sub
                    If InitSampleData(nSamples) Then
                        Dim nInputs() As Integer
                        Dim bIsSorted, bIsAcending As Boolean
                        nInputs = ctlAIEditor1.GetSelection(bIsSorted, bIsAcending)
                        ' Only the first selected input is analyzed; its scores overwrite that
                        ' input's min and max entries.
                        DisplayStats(nInputs(0), True)
                        Me.ApplyParameters()
                    End If
                End If
            Else
                MsgBox(TL("Select one input to analyze!"), MsgBoxStyle.Exclamation, TL("NN Post-Training Analysis"))
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Computes score ranges for every input of the shown network: loads samples, clears that
    ''' network's min and max arrays, runs DisplayStats without plotting for each of its inputs,
    ''' marks it analyzed, then reapplies thresholds and redraws.
    ''' </summary>
    Private Sub cmdAnalyzeAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalyzeAll.Click
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim nSamples As Integer
            Dim nItem As Integer
            Dim nIndex As Integer
            Dim oInput As TypeInput

            If Not ValidateNumSamples(nSamples) Then Exit Sub

            'Get data samples
            If Not InitSampleData(nSamples) Then Exit Sub

            'Clear analysis data
            If mbShowLong Then
                ' Fresh arrays start at zero, so inputs that belong to the other network keep min
                ' and max of 0.
                ReDim Me.mafLongMinScore(mcolInputs.Count)
                ReDim Me.mafLongMaxScore(mcolInputs.Count)
            Else
                ReDim Me.mafShortMinScore(mcolInputs.Count)
                ReDim Me.mafShortMaxScore(mcolInputs.Count)
            End If

            'Analyze All
            For nIndex = 1 To mcolInputs.Count
                ' Inputs tagged for the other signal type are skipped; inputs of any other type
                ' are analyzed for both networks.
                oInput = mcolInputs.Item(nIndex)

                ' Each DisplayStats call runs the network nSamples squared times: 1000 samples and
                ' 10 inputs give 10,000,000 evaluations.
                If IIf(mbShowLong, Not oInput.nSignal = enuAISignalType.enuShort, Not oInput.nSignal = enuAISignalType.enuLong) Then
                    'Analyze this input
                    DisplayStats(nIndex, False)
                End If
            Next nIndex

            ' Setting the flag before ApplyParameters lets GetInputListByParams return failing
            ' inputs.
            If mbShowLong Then
                mbLongAnalyzed = True
            Else
                mbShortAnalyzed = True
            End If

            ' Grays out the inputs that fail the thresholds, then redraws the current plot with
            ' the new scores.
            Me.ApplyParameters()

            'Refresh the plot
            Me.ShowPlot()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shown only in research mode: loads the shown network's samples and writes them, with targets
    ''' and network predictions, to a new database table.
    ''' </summary>
    Private Sub cmdCreateDataDump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateDataDump.Click
        Dim sNativeCallStack As String = String.Empty
        Try

            ' The very large count asks ResizeDataSet for far more samples than the usual request.
            If InitSampleData(100000000) Then
                CreateRescaledDataTable()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per loaded sample to a table named after msUniqueID with an -L or -S suffix,
    ''' replacing any existing one; each row holds the record number, rescaled and original target,
    ''' rescaled and original prediction, and every rescaled input.
    ''' </summary>
    Private Sub CreateRescaledDataTable()
        Dim oCon As CADOConnection
        Dim sSQL, sSQL2 As String

        Dim x, y, nRecs As Integer
        Dim sTableName As String

        Dim nInputs As Integer

        Dim nPredictedTarget As Single
        Dim anInputs() As Single

        goMouse.Busy()

        'Create table
        oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & Me.msPath)

        ' The suffix matches the shown network, so long and short dumps go to separate tables.
        sTableName = msUniqueID & IIf(mbShowLong, "_RescaledData-L", "_RescaledData-S")

        If mbShowLong Then
            nInputs = moLongNN.Inputs
            nRecs = mnLongSamples
        Else
            nInputs = moShortNN.Inputs
            nRecs = mnShortSamples
        End If

        sSQL = "CREATE TABLE [" & sTableName
        ' Five fixed columns come first, followed by RescaledInput1 up to RescaledInputN, one per
        ' network input.
        sSQL &= "] ([Rec]                  INT NOT NULL, [RescaledTarget]       FLOAT NOT NULL, [Target]                FLOAT NOT NULL, [PredictedRescaledTarget] FLOAT NOT NULL, [PredictedTarget]        FLOAT NOT NULL, "

        For x = 1 To nInputs
            sSQL &= "[RescaledInput" & x & "]   FLOAT NOT NULL, "
        Next x

        ' Rec is the key, so each sample row needs a distinct record number.
        sSQL &= "Primary Key ([Rec]))"

        oCon.Open()

        ' An existing dump is dropped before the table is recreated.
        If oCon.TableExists(sTableName) Then oCon.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
        oCon.ExecuteNonQuery(sSQL)

        'Populate with data
        sSQL = "INSERT INTO [" & sTableName & "]"
        sSQL &= " ([Rec], [RescaledTarget], [Target], [PredictedRescaledTarget], [PredictedTarget]"
        For x = 1 To nInputs
            sSQL &= ", [RescaledInput" & x & "]"
        Next x
        ' anInputs is reused for every row and holds one sample's inputs for RunNetwork.
        ReDim anInputs(nInputs - 1)

        sSQL &= ") VALUES ('"
        For y = 0 To nRecs - 1
            ' Rec is y + 1, so records are numbered from 1; the five fixed values are written as
            ' quoted text, while the inputs are added unquoted through NumericToUS.
            sSQL2 = sSQL & y + 1 & "', '"

            For x = 0 To nInputs - 1
                If mbShowLong Then
                    anInputs(x) = mafSamplesLong(y, x)
                Else
                    anInputs(x) = mafSamplesShort(y, x)
                End If
            Next x

            If mbShowLong Then
                ' First value: the stored rescaled target of this sample.
                nPredictedTarget = mafTargetLong(y)
            Else
                nPredictedTarget = mafTargetShort(y)
            End If

            sSQL2 &= nPredictedTarget & "', '"

            If mbShowLong Then
                ' InvRescale is passed the input count as its column, the slot after the last
                ' input, which maps the target back to its original scale.
                nPredictedTarget = moLongNN.InvRescale(mafTargetLong(y), moLongNN.Inputs)
            Else
                nPredictedTarget = moShortNN.InvRescale(mafTargetShort(y), moShortNN.Inputs)
            End If

            sSQL2 &= nPredictedTarget & "', '"

            If mbShowLong Then
                ' RunNetwork gives the network's prediction on the rescaled inputs; the next block
                ' runs it again and maps the result back to the original scale.
                nPredictedTarget = moLongNN.RunNetwork(anInputs)
            Else
                nPredictedTarget = moShortNN.RunNetwork(anInputs)
            End If

            sSQL2 &= nPredictedTarget & "', '"

            If mbShowLong Then
                nPredictedTarget = moLongNN.InvRescale(moLongNN.RunNetwork(anInputs), moLongNN.Inputs)
            Else
                nPredictedTarget = moShortNN.InvRescale(moShortNN.RunNetwork(anInputs), moShortNN.Inputs)
            End If

            sSQL2 &= nPredictedTarget & "'"

            For x = 0 To nInputs - 1
                ' A row for 3 inputs ends like ..., 0.1, 0.2, 0.3).
                sSQL2 &= ", " & NumericToUS(anInputs(x))
            Next x

            sSQL2 &= ")"

            ' Each row is sent as its own statement, so a table of N samples takes N inserts.
            oCon.ExecuteNonQuery(sSQL2)
        Next y

        ' Each row is written as soon as it is built, so rows already sent stay in the table if a
        ' later insert fails.
        oCon.Close()
        oCon = Nothing

        goMouse.Done()
    End Sub

    ''' <summary>
    ''' Checks the sample count when the box loses focus so a bad value is reported at once; the
    ''' parsed number is not used here.
    ''' </summary>
    Private Sub txtNumSamples_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumSamples.Leave
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim nSamples As Integer

            ValidateNumSamples(nSamples)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    'Update from Editor
    Private Sub ctlAIEditor1_SelectedInputChanged() Handles ctlAIEditor1.SelectedInputChanged
        ' Redraws the current plot for the newly selected input; with Input Sensitivity selected
        ' this reruns the full sensitivity analysis for that input.
        Dim sNativeCallStack As String = String.Empty
        Try

            'Display this kind of plot
            ShowPlot()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    'Update from Editor
    Private Sub ctlAIEditor1_RemoveListOfInputs() Handles ctlAIEditor1.RemoveListOfInputs
        ' Removes inputs from the shown network after confirmation: a reset network just has the
        ' editor's selection removed, otherwise the list comes from the editor selection before
        ' analysis or from the failing inputs after it. On Yes it clears scores, deletes or
        ' rewrites the network's tables, marks both networks as data miners and reloads the
        ' editor, statistics and plot.
        Dim sNativeCallStack As String = String.Empty
        Try

            Dim sMsg As String
            Dim sInputList As String = Nothing

            Dim nIndex, nItem, nOriginalIndex, nLastPosition As Integer
            Dim anInputList() As Integer

            Dim sSQL As String
            Dim oCon As CADOConnection

            Dim sTrainingName As String
            Dim sWeightsName As String
            Dim sStatsName As String
            Dim sUnitName As String
            Dim sOutputWeightsName As String
            Dim sGridName As String
            Dim sCertaintyName As String
            Dim sPostfix As String

            Dim nInput, nInputs, nPosition As Integer

            Dim bTableExists, bGridExists As Boolean
            Dim bSorted, bAscending As Boolean

            ' A reset network has no tables to rewrite, so only the editor and collection change.
            If mbShowLong AndAlso mbLongReset OrElse Not mbShowLong AndAlso mbShortReset Then
                'Network is reset no need to remove inputs.
                'Just tell the editor
                Call Me.RemoveInputList(Me.ctlAIEditor1.GetSelection(bSorted, bAscending))
                Exit Sub
            End If

            'Get which input to remove
            If mbShowLong AndAlso Not mbLongAnalyzed OrElse Not mbShowLong AndAlso Not mbShortAnalyzed Then
                ' Before Analyze All there are no scores to test, so the inputs selected in the
                ' editor are removed.
                anInputList = Me.ctlAIEditor1.GetSelection(bSorted, bAscending)
                If anInputList Is Nothing OrElse anInputList.Length = 0 Then
                    sMsg = TL(IIf(moLongNN.DataMining, "", "Post-Training Analysis was not yet run on the %1 Network." & vbCrLf) & "Are you sure you want to reset the Network without removing any Inputs?", IIf(mbShowLong, "Long", "Short"))
                Else
                    nInputs = anInputList.Length
                    For nIndex = 0 To nInputs - 1
                        sInputList &= anInputList(nIndex) & ", "
                    Next nIndex

                    If sInputList.EndsWith(", ") Then
                        sInputList = sInputList.Substring(0, sInputList.Length - 2)
                    End If

                    sMsg = TL(IIf(moLongNN.DataMining, "", "Post-Training Analysis was not yet run on the %1 Network." & vbCrLf) & "Are you sure you want to reset the Network and remove the following input" & IIf(nInputs > 1, "s: ", ": ") & sInputList & "?", IIf(mbShowLong, "Long", "Short"))
                End If
            Else
                ' After Analyze All the inputs failing the thresholds are removed; Nothing means
                ' none fail, which leads to deleting the whole network.
                anInputList = Me.GetInputListByParams()

                If anInputList Is Nothing Then
                    sMsg = TL("Are you sure you want to reset the %1 Network without removing any Inputs?", IIf(mbShowLong, "Long", "Short"))
                Else
                    'Make a list of all the inputs to delete
                    nInputs = anInputList.Length
                    For nIndex = 0 To nInputs - 1
                        sInputList &= anInputList(nIndex) & ", "
                    Next nIndex

                    If sInputList.EndsWith(", ") Then
                        sInputList = sInputList.Substring(0, sInputList.Length - 2)
                    End If

                    ' The list names the inputs by input number, for example 'input3, 7' for
                    ' anInputList {3, 7}.
                    sMsg = TL("You are about to remove the following input" & IIf(nInputs > 1, "s: ", ": ") & sInputList & ", and reset the %1 Network." & vbCrLf & "Do you want to proceed?", IIf(mbShowLong, "Long", "Short"))
                End If
            End If

            'Confirm
            If MsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, _
                      TL("NN Post-Training Analysis")) = MsgBoxResult.Yes Then
                'Remove statistics for this network.
                If mbShowLong Then
                    ' The network is marked reset and its scores erased before any table changes,
                    ' so later analysis is refused.
                    mbLongReset = True
                    Erase mafLongMinScore
                    Erase mafLongMaxScore
                Else
                    mbShortReset = True
                    Erase mafShortMinScore
                    Erase mafShortMaxScore
                End If

                'Remove inputs from network
                If anInputList Is Nothing Then
                    ' With no inputs listed the whole network is deleted instead of being trimmed.
                    CNeuralNetwork.DeleteNetwork(msPath, msUniqueID, mbShowLong, False)
                Else
                    ' Table names follow msUniqueID plus a kind and an -L or -S suffix; all shift
                    ' and drop statements below use these names.
                    sTrainingName = msUniqueID & IIf(Me.mbShowLong, "_Data-L", "_Data-S")

                    sWeightsName = msUniqueID & IIf(Me.mbShowLong, "_Winputhidden-L", "_Winputhidden-S")
                    sUnitName = msUniqueID & IIf(Me.mbShowLong, "_Whiddenhidden-L", "_Whiddenhidden-S")
                    sOutputWeightsName = msUniqueID & IIf(Me.mbShowLong, "_Whiddenoutput-L", "_Whiddenoutput-S")

                    sGridName = msUniqueID & IIf(Me.mbShowLong, "_Grid-L", "_Grid-S")

                    sCertaintyName = msUniqueID & IIf(Me.mbShowLong, "_Certainty-L", "_Certainty-S")

                    sStatsName = msUniqueID & "_Stats"

                    sPostfix = IIf(Me.mbShowLong, "-L", "-S")

                    ' Network column count of the last input; it is decremented after each removed
                    ' input because the training table has one column fewer each time.
                    nLastPosition = modMiningUtils.GetInputIndex(matInputs, matInputs.Length - 1, mbShowLong)

                    ' Each input gets its own connection, opened and closed within the loop.
                    For nItem = 0 To anInputList.Length - 1
                        nOriginalIndex = anInputList(nItem)

                        oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & Me.msPath)
                        oCon.Open()

                        ' Existence of the training and grid tables is read before anything is
                        ' dropped, since the grid decides whether a column position is computed.
                        bTableExists = oCon.TableExists(sTrainingName)
                        bGridExists = oCon.TableExists(sGridName)

                        'Remove weights
                        If oCon.TableExists(sWeightsName) Then
                            sSQL = "DROP TABLE [" & sWeightsName & "]"
                            oCon.ExecuteNonQuery(sSQL)
                        End If

                        'Remove units
                        If oCon.TableExists(sUnitName) Then
                            sSQL = "DROP TABLE [" & sUnitName & "]"
                            oCon.ExecuteNonQuery(sSQL)
                        End If

                        'Remove output weights
                        If oCon.TableExists(sOutputWeightsName) Then
                            sSQL = "DROP TABLE [" & sOutputWeightsName & "]"
                            oCon.ExecuteNonQuery(sSQL)
                        End If

                        'Remove Certainty Info
                        If oCon.TableExists(sCertaintyName) Then
                            sSQL = "DROP TABLE [" & sCertaintyName & "]"
                            oCon.ExecuteNonQuery(sSQL)
                        End If

                        'Remove grid
                        If bGridExists Then
                            sSQL = "DROP TABLE [" & sGridName & "]"
                            oCon.ExecuteNonQuery(sSQL)
                        End If

                        ' With only one column left nothing is shifted and the input count stays
                        ' the same.
                        If nLastPosition > 1 Then
                            ' Column positions are one-based; nPosition is one less than the
                            ' input's network position.
                            If bGridExists Then nPosition = GetInputIndex(matInputs, nOriginalIndex, mbShowLong) - 1

                            If bTableExists Then
                                'Shift inputs after to the left
                                For nInput = nPosition + 1 To nLastPosition - 1
                                    ' Each column after the removed one takes the next column's
                                    ' values, then the last is dropped: with nPosition 2 and
                                    ' nLastPosition 5, Input3 = Input4 and Input4 = Input5, then
                                    ' Input5 is dropped.
                                    sSQL = "UPDATE [" & sTrainingName & "] SET [Input" & _
                                            nInput & "] = [Input" & nInput + 1 & "]"

                                    oCon.ExecuteNonQuery(sSQL)
                                Next nInput

                                ' The trailing column now holds a copy of its left neighbor, so
                                ' dropping it leaves no data lost.
                                sSQL = "ALTER TABLE [" & sTrainingName & "] DROP [Input" & _
                                         nLastPosition & "]"
                                oCon.ExecuteNonQuery(sSQL)
                            End If

                            'Shift statistics sheets
                            If oCon.TableExists(sStatsName) Then
                                'First delete the first sheet after the input to remove
                                sSQL = "DROP TABLE [" & sStatsName & (nPosition + 1) & sPostfix & "]"
                                ' Per-input statistics tables are numbered like the columns: for
                                ' the example above, sheet 3 is dropped and sheets 4 and 5 are
                                ' copied to 3 and 4, each copied sheet then being dropped.
                                oCon.ExecuteNonQuery(sSQL)

                                'Then move sheets one position to the left
                                For nInput = nPosition + 2 To nLastPosition
                                    ' Copying before dropping keeps each sheet's data under its
                                    ' new number.
                                    oCon.CopyTable(msPath, sStatsName & nInput & sPostfix, sStatsName & nInput - 1 & sPostfix)
                                    sSQL = "DROP TABLE [" & sStatsName & nInput & sPostfix & "]"
                                    oCon.ExecuteNonQuery(sSQL)
                                Next nInput
                            End If

                            ' The network's input count must shrink in step with the training
                            ' table columns.
                            If mbShowLong Then
                                moLongNN.Inputs = moLongNN.Inputs - 1
                            Else
                                moShortNN.Inputs = moShortNN.Inputs - 1
                            End If
                        End If

                        oCon.Close()
                        oCon.Dispose()

                        ' Later removals see the table one column shorter.
                        nLastPosition = nLastPosition - 1
                    Next nItem
                End If

                'Reset flags if all inputs got removed
                If mbShowLong Then
                    ' Scores were erased, so the network must be analyzed again before thresholds
                    ' apply.
                    mbLongAnalyzed = False
                Else
                    mbShortAnalyzed = False
                End If

                'Revert a data miner
                If Not Me.moLongNN Is Nothing Then Me.moLongNN.DataMining = True
                ' Both networks, when present, become data miners again, which changes the plot
                ' list and analysis path used afterwards.
                If Not Me.moShortNN Is Nothing Then Me.moShortNN.DataMining = True

                'Tell the Editor what to do next.
                Call Me.RemoveInputList(anInputList)
                ' The editor updates mcolInputs first, so InitStats rebuilds the arrays and
                ' statistics for the reduced input set.
                Call Me.InitStats()
                Call Me.ShowPlot()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

#End Region

    'Display the analysis of an input
    Private Sub DisplayStats(ByVal nInput As Integer, ByVal bPlot As Boolean)
        ' Sensitivity analysis of one input: for each sample x, input nInput takes sample x's
        ' value while every other input takes sample y's value, and the network output is averaged
        ' over all y. The lowest and highest of these averages become the input's min and max
        ' score; bPlot draws score against the input's value.
        If (IIf(mbShowLong, mbLongReset, mbShortReset)) Then Exit Sub

        Dim oNetwork As CNeuralNetwork
        Dim afSamples(,) As Single

        Dim x, y, z, nNetworkIndex, nSamples, nSample, nTarget, nClasses As Integer
        Dim bActivate As Boolean

        Dim afInputs() As Single

        Call goMouse.Busy()

        'Get data
        If mbShowLong Then
            ' Samples and count come from the shown network, as loaded by InitSampleData.
            oNetwork = Me.moLongNN
            nSamples = Me.mnLongSamples
            afSamples = Me.mafSamplesLong
        Else
            oNetwork = Me.moShortNN
            nSamples = Me.mnShortSamples
            afSamples = Me.mafSamplesShort
        End If

        ' Holds one network row; only inputs belonging to the shown network get a slot.
        ReDim afInputs(oNetwork.Inputs - 1)

        ' Index x in these arrays is the sample whose nInput value is held fixed.
        Dim afInputScores(nSamples - 1) As Single
        Dim afInputTargets(nSamples - 1) As Single    'Average Output score
        Dim afInputErrors(nSamples - 1) As Single
        Dim afLowerInputErrors(nSamples - 1) As Single
        Dim afUpperInputErrors(nSamples - 1) As Single

        'Reset the minimum and maximum Input score.
        If mbShowLong Then
            ' Starting at 100 and 0 means any average within 0 to 100 replaces them on the first
            ' sample.
            mafLongMinScore(nInput) = 100
            mafLongMaxScore(nInput) = 0
        Else
            mafShortMinScore(nInput) = 100
            mafShortMaxScore(nInput) = 0
        End If

        Dim oInput As TypeInput

        ' This double loop runs the network nSamples squared times; DoEvents keeps the form
        ' responsive between outer passes.
        For x = 0 To nSamples - 1
            Call goProcess.DoEvents(True)

            ' The status bar shows progress as the sample number out of the total for this input.
            sbMainStatus.Panels(0).Text = TL("Analyzing Data Samples for %1 Network: %2 of %3. Input: %4.", IIf(mbShowLong, "Long", "Short"), x + 1, nSamples, nInput)

            For y = 0 To nSamples - 1
                'Get modified inputs
                nClasses = 0
                ' z runs over the whole collection, while nClasses counts only the shown network's
                ' inputs and so is the column in the sample row.
                For z = 1 To mcolInputs.Count
                    oInput = mcolInputs.Item(z)

                    If IIf(mbShowLong, Not oInput.nSignal = enuAISignalType.enuShort, Not oInput.nSignal = enuAISignalType.enuLong) Then
                        ' The analyzed input takes its value from sample x; every other input
                        ' keeps sample y's value.
                        nSample = IIf(z = nInput, x, y)
                        ' Both indexes use column nClasses, so the row is assembled column by
                        ' column from the two samples.
                        afInputs(nClasses) = afSamples(nSample, nClasses)

                        nClasses = nClasses + 1
                    End If
                Next z

                ' Scores for this x are kept per y so the spread can be computed after the
                ' average.
                afInputScores(y) = oNetwork.RunNetwork(afInputs)
                ' The sum over y is turned into a percent average after the loop: outputs 0.4 and
                ' 0.6 give (1.0 / 2) * 100 = 50.
                afInputTargets(x) += afInputScores(y)
            Next y

            'Average score
            afInputTargets(x) = afInputTargets(x) / nSamples * 100

            'Note the input's minimum and maximum neuron values.
            If mbShowLong Then
                ' The percent average for this x widens the input's score range when it falls
                ' outside it.
                If afInputTargets(x) < mafLongMinScore(nInput) Then
                    mafLongMinScore(nInput) = afInputTargets(x)
                End If

                If afInputTargets(x) > mafLongMaxScore(nInput) Then
                    mafLongMaxScore(nInput) = afInputTargets(x)
                End If
            Else
                If afInputTargets(x) < mafShortMinScore(nInput) Then
                    mafShortMinScore(nInput) = afInputTargets(x)
                End If

                If afInputTargets(x) > mafShortMaxScore(nInput) Then
                    mafShortMaxScore(nInput) = afInputTargets(x)
                End If
            End If

            'Calculate Error
            For y = 0 To nSamples - 1
                ' Squared distance of each output, in percent, from the average for this x.
                afInputErrors(x) += (afInputScores(y) * 100 - afInputTargets(x)) ^ 2
            Next y

            ' Half the standard deviation: outputs 0.4 and 0.6 around 50 give squares 100 and 100,
            ' mean 100, root 10, halved to 5.
            afInputErrors(x) = ((afInputErrors(x) / nSamples) ^ 0.5) / 2

            'Calculate Values to Plot
            afLowerInputErrors(x) = oNetwork.InvRescale(afSamples(x, GetNetworkIndex(nInput) - 1), GetNetworkIndex(nInput) - 1)
            ' Lower band of the plot: average less half the deviation, 50 - 5 = 45 in the example
            ' above.
            afUpperInputErrors(x) = afInputTargets(x) - afInputErrors(x)
        Next x

        'Sort by score
        Dim afScore, afError, afLowerError, afUpperError As Single()
        ' afLowerInputErrors holds the input's value in original units for each x, used as the
        ' plot's horizontal axis.
        Dim fTemp As Double

        ' afScore refers to the same array as afInputTargets, so sorting it reorders the averages
        ' too.
        afScore = afInputTargets

        ' Exchange sort on the input value, carrying the score and lower band along so each point
        ' keeps its values.
        For x = 0 To nSamples - 1
            For y = x + 1 To nSamples - 1
                ' Sorting by input value makes the curve run left to right across the input's
                ' range.
                If (afLowerInputErrors(x) > afLowerInputErrors(y)) Then

                    'Swap values.
                    fTemp = afScore(y)
                    afScore(y) = afScore(x)
                    afScore(x) = fTemp

                    fTemp = afUpperInputErrors(y)
                    afUpperInputErrors(y) = afUpperInputErrors(x)
                    afUpperInputErrors(x) = fTemp

                    fTemp = afLowerInputErrors(y)
                    afLowerInputErrors(y) = afLowerInputErrors(x)
                    afLowerInputErrors(x) = fTemp
                End If
            Next y
        Next x

        ' The status bar is set to Done once sorting ends, whether or not a plot follows.
        sbMainStatus.Panels(0).Text = TL("Done.")

        ' Analyze All passes False, so only the min and max arrays are updated.
        If bPlot Then
            'Set up the plot.
            If mbShowLong Then
                ' Long results fill the first series of the curve plot; short results go to the
                ' second, with the long count passed as 0.
                Me.ctlCurvePlot1.Initialize(TL("Avg Score: Input " & nInput), "", TL("Input Range"), 99, True, Me.mnLongSamples, afLowerInputErrors, afUpperInputErrors, afScore, 0, Nothing, Nothing, True)
            Else
                ' Short results use the second series, with the first series left empty.
                Me.ctlCurvePlot1.Initialize(TL("Avg Score: Input " & nInput), "", TL("Input Range"), 99, True, 0, afLowerInputErrors, Nothing, Nothing, Me.mnShortSamples, afUpperInputErrors, afScore, True)
            End If

            Me.ctlCurvePlot1.Refresh()
        End If

        goMouse.Done()
    End Sub

    'Display plot list
    Private Sub ShowPlot()
        ' Redraws the plot chosen in cmbPlot: when exactly one input is selected it also shows
        ' that input's grid statistics for data mining networks, then draws the range histogram,
        ' the sensitivity curve or the data mining average target chart.
        Dim oNetwork As CNeuralNetwork
        Dim nSelection, nClasses As Integer

        Dim afData() As Single
        Dim nPosition, nTarget, nMaximum As Integer
        ' Stays -1 unless exactly one input is selected, which makes the nInput > 0 tests below
        ' fail.
        Dim nInput As Integer = -1
        Dim x As Integer
        Dim oStats As tVariableStatistics
        Dim fOverallError, fOverallMagnitude As Single
        Dim fWeight As Single
        Dim afValues() As Single
        Dim sInput As String
        Dim bSelected As Boolean
        Dim bSorted, bAscending As Boolean

        If Me.ctlAIEditor1.tdbAIEditor.SelectedRows.Count = 1 Then
            'Get selected input
            nInput = ctlAIEditor1.GetSelection(bSorted, bAscending)(0)

            'Get network's statistics
            oNetwork = IIf(mbShowLong, Me.moLongNN, Me.moShortNN)
            ' nInput is the input number and selects the collection item; nPosition is the
            ' selected row in the editor and selects the statistics entry.
            nTarget = CType(mcolInputs.Item(nInput), TypeInput).nType
            nPosition = ctlAIEditor1.tdbAIEditor.SelectedRows.Item(0)
            ' Grid statistics exist only for data mining networks; oStats stays empty otherwise.
            If oNetwork.DataMining Then
                oStats = oNetwork.matVariableStats(nPosition)
                ctlAIStats1.DisplayGridStats(oStats, nTarget)
            End If
        End If

        'Get current entry selected in the list.
        Select Case Me.cmbPlot.SelectedItem.ToString
            ' The range histogram draws every input's min and max score from the arrays filled by
            ' DisplayStats.
            Case RANGE
                'Display a range plot
                Me.ctlCurvePlot1.Hide()
                Me.ctlHistoPlot1.Show()

                If mbShowLong Then
                    ' The long-or-short argument is True here and False in the short branch below.
                    Me.ctlHistoPlot1.Initialize(TL("Score Range"), "", TL("Inputs"), Me.mafLongMinScore, Me.mafLongMaxScore, True, False, 0, False, False, 100, 100, 0, 0, True, False)
                Else
                    Me.ctlHistoPlot1.Initialize(TL("Score Range"), "", TL("Inputs"), Me.mafShortMinScore, Me.mafShortMaxScore, False, False, 0, False, False, 100, 100, 0, 0, True, False)
                End If

                Me.ctlHistoPlot1.Refresh()

            Case SENSITIVITY
                ' Without a single selected input the plot is cleared and shows a prompt instead.
                If nInput > 0 Then
                    Me.ctlHistoPlot1.CenterLabel = False
                    Me.ctlHistoPlot1.Clear = False
                    ' Reruns the full sensitivity analysis for the selected input and draws its
                    ' curve.
                    DisplayStats(nInput, True)
                Else
                    Me.ctlHistoPlot1.CenterLabel = True
                    Me.ctlHistoPlot1.LabelMessage = "Select an Input"
                    Me.ctlHistoPlot1.Clear = True
                End If

                'Display Average Score (curve plot)
                Me.ctlHistoPlot1.Hide()
                Me.ctlCurvePlot1.Show()

            Case REGRESSION
                'Display data mining stats summary
                Me.ctlCurvePlot1.Hide()
                Me.ctlHistoPlot1.Show()
                ' Data Mining is offered only for data mining networks, whose statistics were read
                ' into oStats above.
                Me.ctlHistoPlot1.Clear = False

                ' Without a single selected input the histogram shows a prompt.
                If nInput > 0 Then
                    Me.ctlHistoPlot1.CenterLabel = False
                    'Average Target
                    ReDim afData(UBound(oStats.afAvg) + 1)
                    ' Element 0 of afData stays 0 and averages start at 1; fOverallMagnitude
                    ' tracks the smallest average and fOverallError the largest.
                    fOverallMagnitude = Single.PositiveInfinity
                    fOverallError = Single.NegativeInfinity
                    ' For afAvg {0.2, 0.5}: afData becomes {0, 0.2, 0.5}, fOverallMagnitude 0.2
                    ' and fOverallError 0.5.
                    For x = 0 To UBound(oStats.afAvg)
                        afData(x + 1) = oStats.afAvg(x)
                        fOverallMagnitude = Math.Min(fOverallMagnitude, afData(x + 1))
                        fOverallError = Math.Max(fOverallError, afData(x + 1))
                    Next x
                    ' A largest average of 0 is replaced by 0.0001 so the plot's scaling never
                    ' divides by zero.
                    If fOverallError = 0 Then fOverallError = 0.0001 'Divide by zero error
                    Me.ctlHistoPlot1.Initialize("Average Target", "Average Target", TL("Input " & nInput), afData, afData, mbShowLong, False, nTarget, True, True, fOverallError, fOverallError, fOverallMagnitude, fOverallMagnitude, False, False)
                Else
                    Me.ctlHistoPlot1.CenterLabel = True
                    Me.ctlHistoPlot1.LabelMessage = "Select an Input"
                    Me.ctlHistoPlot1.Clear = True
                End If

                Me.ctlHistoPlot1.Refresh()

        End Select
    End Sub

    'Apply parameters to gray out inputs in editor
    Private Sub ApplyParameters()
        ' Passes the failing inputs to the editor to be grayed out; before analysis or with a
        ' non-numeric threshold the list is Nothing.
        Dim anInputs() As Integer
        anInputs = GetInputListByParams()
        ctlAIEditor1.GrayOutInputs(anInputs)
    End Sub

    ''' <summary>
    ''' Returns the input numbers whose scores fail any threshold, or Nothing when the shown network
    ''' is not analyzed, a threshold box is not numeric, or no input fails.
    ''' </summary>
    Private Function GetInputListByParams() As Integer()
        Dim nIndex, nInput As Integer
        Dim nItem As Integer
        Dim nMinScore, nMaxScore, nDelta As Integer
        Dim anInputs() As Integer = Nothing
        Dim afMinScore(), afMaxScore() As Single

        'Exit if we never analyzed
        If Not IIf(mbShowLong, mbLongAnalyzed, mbShortAnalyzed) Then Return Nothing

        'Get values
        If Not IsNumeric(maoRangeEdit(0).Text) Then Return Nothing
        ' CInt rounds each threshold to a whole number before comparing.
        nMinScore = CInt(maoRangeEdit(0).Text)
        If Not IsNumeric(maoRangeEdit(1).Text) Then Return Nothing
        nMaxScore = CInt(maoRangeEdit(1).Text)
        If Not IsNumeric(maoRangeEdit(2).Text) Then Return Nothing
        nDelta = CInt(maoRangeEdit(2).Text)

        'Retrieve the statistics
        If mbShowLong Then
            afMinScore = Me.mafLongMinScore
            afMaxScore = Me.mafLongMaxScore
        Else
            afMinScore = Me.mafShortMinScore
            afMaxScore = Me.mafShortMaxScore
        End If

        'Check all neurons for a match with the parameters
        For nIndex = 1 To mcolInputs.Count
            ' Only inputs belonging to the shown network are tested, matching those scored by
            ' Analyze All.
            With CType(mcolInputs.Item(nIndex), TypeInput)
                ' Inputs tagged for the other signal type are skipped.
                If IIf(mbShowLong, Not .nSignal = enuAISignalType.enuShort, Not .nSignal = enuAISignalType.enuLong) Then
                    ' An input passes only when its min is at most the minimum, its max is at
                    ' least the maximum and its spread is at least the range. With defaults 40, 60
                    ' and 20: min 30 and max 65 pass; min 45 and max 70 fail on the minimum.
                    If (afMinScore(nIndex) > nMinScore) OrElse _
                       (afMaxScore(nIndex) < nMaxScore) OrElse _
                       (afMaxScore(nIndex) - afMinScore(nIndex) < nDelta) Then

                        'One of the criteria fail
                        ReDim Preserve anInputs(nItem)
                        anInputs(nItem) = nIndex
                        nItem = nItem + 1
                    End If
                End If
            End With
        Next nIndex

        ' Inputs come back in ascending input-number order, since the loop adds them as found.
        Return anInputs
    End Function

    'Get the index of the neuron given the input number
    Private Function GetNetworkIndex(ByVal nIndex As Integer) As Integer
        ' Returns the one-based column of input number nIndex among the shown network's inputs.
        ' With numbers 1 long, 2 short, 3 long shown as long, nIndex 3 returns 2 and nIndex 2
        ' returns 1; the function returns 0 when no input is reached.
        Dim oInput As TypeInput
        Dim nInput, nNetwork, nUsefulIndex As Integer

        For nInput = 1 To mcolInputs.Count
            oInput = mcolInputs.Item(nInput)
            If IIf(mbShowLong, Not oInput.nSignal = enuAISignalType.enuShort, Not oInput.nSignal = enuAISignalType.enuLong) Then
                ' An input numbered past nIndex ends the search with the count so far.
                If oInput.nNumber > nIndex Then
                    Return nUsefulIndex
                End If

                nUsefulIndex += 1
            End If

            ' Reaching nIndex returns the count, which includes nIndex itself when it belongs to
            ' the network.
            If oInput.nNumber >= nIndex Then
                Return nUsefulIndex
            End If
        Next nInput
    End Function

    'Validate the number of samples
    Private Function ValidateNumSamples(ByRef nNumSamples As Integer) As Boolean
        ' Reads txtNumSamples into nNumSamples and returns True only for a positive number,
        ' showing a message otherwise.
        Dim sCaption As String = TL("NN Post-Training Analysis")

        'Validate number of samples
        If txtNumSamples.Text.Length = 0 Then nNumSamples = 100000
        ' CSng uses the current culture, so the accepted decimal separator follows the system
        ' settings.
        If Not IsNumeric(txtNumSamples.Text) OrElse CSng(txtNumSamples.Text) <= 0 Then
            MsgBox(TL("The 'Number of Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, sCaption)
            Return False
        Else
            ' CInt rounds: 1000.6 becomes 1001.
            nNumSamples = CInt(txtNumSamples.Text)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Removes the listed inputs in the editor, reads the updated inputs back into mcolInputs and
    ''' refills the editor's list; the read-back must follow the removal so the collection reflects
    ''' it.
    ''' </summary>
    Private Sub RemoveInputList(ByVal anInputList() As Integer)
        'Tell the editor to remove the input
        Call ctlAIEditor1.RemoveInputs(anInputList, mbShowLong)

        'Update local collection
        Call Me.ctlAIEditor1.GetValues(mcolInputs)

        'Update list
        Call Me.ctlAIEditor1.InitData(mcolInputs, mbShowLong)
    End Sub


    'Retrieve values from control
    Public Sub GetValues(ByRef colInputs As Collection, ByRef oLongNN As OSNeuralNetworkSolver.CNeuralNetwork, ByRef oShortNN As OSNeuralNetworkSolver.CNeuralNetwork)
        ' Lets the caller collect the edited inputs and networks after the form closes; a network
        ' that was never present leaves the caller's argument unchanged.
        Call Me.ctlAIEditor1.GetValues(colInputs)

        If Not Me.moLongNN Is Nothing Then
            oLongNN = moLongNN
        End If

        If Not Me.moShortNN Is Nothing Then
            oShortNN = moShortNN
        End If
    End Sub

    ''' <summary>
    ''' Default property: frm(True) reports whether the long network was reset and frm(False) the
    ''' short one, so the caller can tell which networks lost their training.
    ''' </summary>
    Default Friend ReadOnly Property NNReset(ByVal bLong As Boolean) As Boolean
        Get
            If bLong Then
                Return mbLongReset
            Else
                Return mbShortReset
            End If
        End Get
    End Property
End Class
