' Builds and fills the input-editor grid and, for genetic-algorithm editors without data filters,
' a linked frequency-domain child grid. The path is InitializeDataTables, then BindDataTables,
' then InitGrids, then InitData. InitData needs the DataViews from BindDataTables because it adds
' rows through them. mnAIType, mbDisplay, mbDataFilters and mbGADisplayGeneStats set which columns
' exist, show and can be edited. matInputs is the 1-based input array shared by all the routines.
' InsertInputs rebuilds that array and refills through InitData, and ParseMultiInput expands range
' notation in a formula into many formulas.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports OSUtility
Imports EldeLin.modOTError
Imports EldeLin.modLocalize

Partial Public Class ctlAIEditor
	Inherits EldeLin.ctlBase

#Region " Declarations "

#End Region

#Region " Initialization Routines "
	''' <summary>
	''' Sets the column layout, editability and selection behaviour of tdbAIEditor, and of
	''' tdbFrequencyDomain when it is used, from the editor type and the mode flags. The columns are
	''' looked up by name, so every name used here must exist on the grid whether or not the
	''' DataTable has a matching column.
	''' </summary>
	Private Sub InitGrids()

		' Applies the shared CGrid defaults first, so the specific settings below override them
		' rather than being overwritten.
		OSUtility.CGrid.InitGrid(tdbAIEditor)

		'Lock columns
		tdbAIEditor.Splits(0).DisplayColumns("#").Locked = True
		tdbAIEditor.Splits(0).DisplayColumns("Input").Locked = True
		' Conditional-learning editors show a read-only Condition column. Every other type hides
		' it.
		If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
			tdbAIEditor.Splits(0).DisplayColumns("Condition").Locked = True

			With tdbAIEditor.Splits(0).DisplayColumns("Input")
				' Makes room for Condition by taking 60% of its width from Input. For example, a
				' Condition width of 100 shrinks Input by 60.
				.Width -= CInt(tdbAIEditor.Splits(0).DisplayColumns("Condition").Width * 0.6)
			End With
		Else
			' The column stays in the grid layout even when it is hidden, because
			' InitializeDataTables adds Condition to the DataTable only for conditional learning.
			tdbAIEditor.Splits(0).DisplayColumns("Condition").Visible = False
		End If
		' In display mode (mbDisplay) these columns are read-only. Setting AllowFocus to False
		' also keeps the cursor from landing on them.
		tdbAIEditor.Splits(0).DisplayColumns("Symbol").Locked = mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Timeframe").Locked = mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Timeframe").AllowFocus = Not mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Dynamic").Locked = mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Dynamic").AllowFocus = Not mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Signal").Locked = mbDisplay
		tdbAIEditor.Splits(0).DisplayColumns("Signal").AllowFocus = Not mbDisplay

		'nucleosome
		If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
			' Fixed widths for # and Input apply only when data filters are off, the same case in
			' which the frequency-domain grid is used.
			If Not mbDataFilters Then
				tdbAIEditor.Splits(0).DisplayColumns("#").Width = 38
				tdbAIEditor.Splits(0).DisplayColumns("Input").Width = 150
			End If
			tdbAIEditor.Splits(0).DisplayColumns("Req").Locked = mbDisplay
			tdbAIEditor.Splits(0).DisplayColumns("Req").AllowFocus = Not mbDisplay

			' The gene-statistics columns are visible only when mbGADisplayGeneStats is set. This
			' matches InitializeDataTables, which creates those DataTable columns only under the
			' same flag.
			tdbAIEditor.Splits(0).DisplayColumns("Iterations").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("Iterations").Width = 52
			tdbAIEditor.Splits(0).DisplayColumns("Used").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("Used").Width = 52
			tdbAIEditor.Splits(0).DisplayColumns("Removed").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("Removed").Width = 52
			tdbAIEditor.Splits(0).DisplayColumns("DeltaFitness").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("DeltaFitness").Width = 72
			tdbAIEditor.Splits(0).DisplayColumns("StDev").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("StDev").Width = 50
			tdbAIEditor.Splits(0).DisplayColumns("CV").Visible = mbGADisplayGeneStats 'GA
			tdbAIEditor.Splits(0).DisplayColumns("CV").Width = 50

			' Sorting is allowed only while gene statistics are shown. Otherwise rows stay in the
			' Number order set by the DataView in BindDataTables.
			tdbAIEditor.AllowSort = mbGADisplayGeneStats 'GA
		Else
			' Outside the genetic-algorithm type, every GA-only column is hidden, because the
			' DataTable has no data for it.
			tdbAIEditor.Splits(0).DisplayColumns("Req").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("Iterations").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("Used").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("Removed").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("DeltaFitness").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("StDev").Visible = False
			tdbAIEditor.Splits(0).DisplayColumns("CV").Visible = False

			'Keep sorting disabled
			tdbAIEditor.AllowSort = False
		End If
		' The binning columns are always hidden here, including for neural nets, which do fill
		' them in InitData.
		tdbAIEditor.Splits(0).DisplayColumns("Method").Visible = False
		tdbAIEditor.Splits(0).DisplayColumns("BinsSamples").Visible = False
		tdbAIEditor.Splits(0).DisplayColumns("Min").Visible = False
		tdbAIEditor.Splits(0).DisplayColumns("Max").Visible = False
		tdbAIEditor.Splits(0).DisplayColumns("BinsSize").Visible = False
		tdbAIEditor.Splits(0).DisplayColumns("Custom").Visible = False
		If mnAIType = OSUtility.enuAIType.eNeuralNet Then
			tdbAIEditor.Splits(0).DisplayColumns("Signal").Visible = False
		End If
		' Hands the painting of the cells in display columns 0 to 17 to the grid's owner-draw
		' event. These columns are picked by position, so the grid must have at least 18 display
		' columns.
		tdbAIEditor.Splits(0).DisplayColumns(0).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(1).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(2).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(3).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(4).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(5).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(6).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(7).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(8).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(9).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(10).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(11).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(12).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(13).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(14).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(15).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(16).OwnerDraw = True
		tdbAIEditor.Splits(0).DisplayColumns(17).OwnerDraw = True
		If Not mbDisplay Then
			' Editing mode creates the CGrid helper only once. Its last argument is True only for
			' a genetic-algorithm editor that is post-training or showing gene statistics.
			If moGridAIEditor Is Nothing Then moGridAIEditor = New OSUtility.CGrid(tdbAIEditor, OSUtility.CGrid.enuMultiSelect.enuMultiSelectNoModify, mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso (mbPostTraining Or mbGADisplayGeneStats)) 'GA
		Else
			' Display mode uses simple multi-select and turns off the cell marquee, so no cell
			' appears active for editing.
			If moGridAIEditor Is Nothing Then moGridAIEditor = New OSUtility.CGrid(tdbAIEditor, OSUtility.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
			tdbAIEditor.MarqueeStyle = MarqueeEnum.NoMarquee
		End If
		' Enabled in both modes, so whole rows can be selected.
		tdbAIEditor.AllowRowSelect = True

		'Frequency Domain
		If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then 'Nucleosome
			' Makes the main grid raise a row-style event for each row, so rows can be styled one
			' by one.
			tdbAIEditor.FetchRowStyles = True

			'Size columns
			tdbFrequencyDomain.Splits(0).DisplayColumns("#").Width = 26
			tdbFrequencyDomain.Splits(0).DisplayColumns("#").Locked = True
			tdbFrequencyDomain.Splits(0).DisplayColumns("Frequency Domain").Locked = True

			'initialize the grid
			tdbFrequencyDomain.AllowSort = False
			' The frequency-domain grid always gets a new helper here, unlike moGridAIEditor,
			' which is created only when it is Nothing.
			moGridFrequencyDomain = New OSUtility.CGrid(tdbFrequencyDomain, OSUtility.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
			moGridFrequencyDomain.PageOneRow = True
			tdbFrequencyDomain.RecordSelectors = False
			tdbFrequencyDomain.MarqueeStyle = MarqueeEnum.NoMarquee
			tdbFrequencyDomain.VScrollBar.Visible = True

			'OwnerDraw
			tdbFrequencyDomain.Splits(0).DisplayColumns(0).OwnerDraw = True
			' Owner-draw is set on both frequency-domain columns, # and Frequency Domain.
			tdbFrequencyDomain.Splits(0).DisplayColumns(1).OwnerDraw = True

		End If

	End Sub

	''' <summary>
	''' Creates the DataTable schemas. Each column that InitData writes must be created here under
	''' the same type and flag conditions, or the write would fail because the column does not
	''' exist.
	''' </summary>
	Private Sub InitializeDataTables()

		'initialize the datatable to link to grid
		mdtAIEditor = New DataTable
		' Number holds the input's index in matInputs, not its stored number, and BindDataTables
		' sorts on it.
		mdtAIEditor.Columns.Add("Number", Type.GetType("System.Int16"))
		mdtAIEditor.Columns.Add("Input", Type.GetType("System.String"))
		If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
			mdtAIEditor.Columns.Add("Condition", Type.GetType("System.String"))
		End If
		mdtAIEditor.Columns.Add("Symbol", Type.GetType("System.String"))
		mdtAIEditor.Columns.Add("Timeframe", Type.GetType("System.String"))
		mdtAIEditor.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
		mdtAIEditor.Columns.Add("Signal", Type.GetType("System.String"))

		' GA
		If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
			' DisabledLong and DisabledShort are created but are never filled by InitData.
			mdtAIEditor.Columns.Add("Req", Type.GetType("System.Boolean"))
			mdtAIEditor.Columns.Add("DisabledLong", Type.GetType("System.Boolean"))
			mdtAIEditor.Columns.Add("DisabledShort", Type.GetType("System.Boolean"))
			mdtAIEditor.Columns.Add("FrequencyDomain", Type.GetType("System.Boolean"))
			mdtAIEditor.Columns.Add("FDParent", Type.GetType("System.Int16"))
			' Statistics columns exist only with mbGADisplayGeneStats. InitData checks the same
			' flag before writing them.
			If mbGADisplayGeneStats Then
				mdtAIEditor.Columns.Add("Iterations", Type.GetType("System.Int32"))
				mdtAIEditor.Columns.Add("Used", Type.GetType("System.Int32"))
				mdtAIEditor.Columns.Add("Removed", Type.GetType("System.Int32"))
				mdtAIEditor.Columns.Add("DeltaFitness", Type.GetType("System.Double"))
				mdtAIEditor.Columns.Add("StDev", Type.GetType("System.Double"))
				mdtAIEditor.Columns.Add("CV", Type.GetType("System.Double"))
			End If
		End If

		' Binning settings are stored only for neural nets.
		If mnAIType = OSUtility.enuAIType.eNeuralNet Then
			mdtAIEditor.Columns.Add("Method", Type.GetType("System.Int16"))
			mdtAIEditor.Columns.Add("BinsSamples", Type.GetType("System.Int16"))
			mdtAIEditor.Columns.Add("Min", Type.GetType("System.Single"))
			mdtAIEditor.Columns.Add("Max", Type.GetType("System.Single"))
			mdtAIEditor.Columns.Add("BinsSize", Type.GetType("System.Int16"))
			mdtAIEditor.Columns.Add("Custom", Type.GetType("System.String"))
		End If

		' NUCLEOSOME 9.0
		If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
			'Frequency Domain
			mdtFrequencyDomain = New DataTable
			mdtFrequencyDomain.Columns.Add("Number", Type.GetType("System.Int16"))
			mdtFrequencyDomain.Columns.Add("Frequency Domain", Type.GetType("System.String"))
			mdtFrequencyDomain.Columns.Add("Input", Type.GetType("System.String"))
			mdtFrequencyDomain.Columns.Add("FDParent", Type.GetType("System.Int16"))
		End If
	End Sub

	''' <summary>
	''' Wraps each DataTable in a DataView sorted by Number and binds the grids to the views.
	''' InitData's AddNew calls therefore appear in index order.
	''' </summary>
	Private Sub BindDataTables()

		'create a new DataView from this DataTable
		mdvAIEditor = New DataView(mdtAIEditor)
		mdvAIEditor.Sort = "Number"
		' Binding to the DataView rather than the table keeps the Number sort in effect in the
		' grid.
		tdbAIEditor.SetDataBinding(mdvAIEditor, "", True)

		' NUCLEOSOME 9.0
		If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
			'Frequency Domain
			mdvFrequencyDomain = New DataView(mdtFrequencyDomain)
			mdvFrequencyDomain.Sort = "Number"
			' Attaches the frequency-domain grid as the main grid's child grid before binding its
			' data.
			tdbAIEditor.ChildGrid = tdbFrequencyDomain
			tdbFrequencyDomain.SetDataBinding(mdvFrequencyDomain, "", True)
		End If

	End Sub

#End Region

	''' <summary>
	''' Copies a 1-based Collection into matInputs, then refills the grids.
	''' </summary>
	Public Sub InitData(ByVal colInputs As Collection, ByVal bShowLong As Boolean)

		Dim sNativeInfo As String = String.Empty

		Try
			' ReDim to Count makes Count+1 slots and leaves slot 0 empty, so array indexes match
			' the Collection's 1-based positions. For example, 3 items give slots 0 to 3, with 1
			' to 3 filled.
			ReDim matInputs(colInputs.Count)
			For i As Integer = 1 To colInputs.Count
				matInputs(i) = colInputs.Item(i)
			Next
			InitData(bShowLong)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			' The exception filter means only exceptions it accepts are caught and logged. Others
			' propagate to the caller. The log includes the native info text after the managed
			' stack trace.
			LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sNativeInfo), False)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds every grid row from matInputs for the current long or short view. Slot 0 is
	''' skipped. Frequency-domain inputs that follow their parent go into the child table.
	''' </summary>
	Public Sub InitData(ByVal bShowLong As Boolean)

		Dim drAIEditor As DataRowView
		Dim tTemp As OSUtility.TypeInput
		Dim sTemp As String
		Dim sNativeInfo As String = String.Empty

		Try

			' Stored so later calls such as InsertInputs refill with the same long or short view.
			mbShowLong = bShowLong

			'clear the DataTable
			mdtAIEditor.Clear()

			' NUCLEOSOME 9.0
			If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
				mdtFrequencyDomain.Clear()
			End If

			' Starts at 1 because slot 0 is never filled. An array holding only slot 0 produces no
			' rows.
			For i As Integer = 1 To matInputs.Length - 1
				tTemp = matInputs(i)

				' Non-GA editors that are not post-training show every input. Otherwise a row
				' appears only if its signal is Both, or matches the side being viewed: Long when
				' mbShowLong is set, Short when it is not.
				If (mnAIType <> OSUtility.enuAIType.eGeneticAlgorithm And Not mbPostTraining) OrElse tTemp.nSignal = OSUtility.enuAISignalType.enuBoth Or (mbShowLong And tTemp.nSignal = OSUtility.enuAISignalType.enuLong) Or (Not mbShowLong And tTemp.nSignal = OSUtility.enuAISignalType.enuShort) Then
					' AddNew on the DataView creates a pending row. That row is committed to
					' mdtAIEditor only by EndEdit further down.
					drAIEditor = mdvAIEditor.AddNew
					'create the datarow
					drAIEditor("Number") = i
					' For frequency-domain inputs, the Input column shows sFrequencyDomain rather
					' than the built formula.
					sTemp = InputFormula(tTemp)
					drAIEditor("Input") = CStr(IIf(tTemp.bFrequencyDomain, tTemp.sFrequencyDomain, sTemp))
					If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
						drAIEditor("Condition") = tTemp.sCondition
					End If
					drAIEditor("Symbol") = tTemp.sSymbol
					drAIEditor("Timeframe") = TimeframeToString(tTemp.nTimeframe)
					drAIEditor("Dynamic") = tTemp.bDynamic
					' An nSignal value other than the three cases leaves Signal unset.
					Select Case tTemp.nSignal
						Case OSUtility.enuAISignalType.enuBoth
							drAIEditor("Signal") = "Both"
						Case OSUtility.enuAISignalType.enuLong
							drAIEditor("Signal") = "Long"
						Case OSUtility.enuAISignalType.enuShort
							drAIEditor("Signal") = "Short"
					End Select
					If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
						drAIEditor("Req") = tTemp.bRequired
						drAIEditor("FrequencyDomain") = tTemp.bFrequencyDomain
						drAIEditor("FDParent") = tTemp.nFrequencyDomain

						' GA
						If mbGADisplayGeneStats Then
							' Shows the statistics for the side being viewed.
							If mbShowLong Then
								drAIEditor("Iterations") = tTemp.nIterationsLong
								drAIEditor("Used") = tTemp.nUsedLong
								drAIEditor("Removed") = tTemp.nRemovedLong
								' Values above 0.001 in size use up to four decimals, and smaller
								' ones use scientific notation. For example, 0.25 shows as "0.25",
								' while 0.0005 shows as "5.000e-004".
								drAIEditor("DeltaFitness") = tTemp.dDeltaFitnessLong.ToString(If(Math.Abs(tTemp.dDeltaFitnessLong) > 0.001, "0.####", "e3"))
								drAIEditor("StDev") = tTemp.dDFStDevLong.ToString(If(Math.Abs(tTemp.dDFStDevLong) > 0.001, "0.####", "e3"))
								drAIEditor("CV") = tTemp.dCVLong.ToString(If(Math.Abs(tTemp.dCVLong) > 0.001, "0.####", "e3"))
							Else
								drAIEditor("Iterations") = tTemp.nIterationsShort
								drAIEditor("Used") = tTemp.nUsedShort
								drAIEditor("Removed") = tTemp.nRemovedShort
								drAIEditor("DeltaFitness") = tTemp.dDeltaFitnessShort.ToString(If(Math.Abs(tTemp.dDeltaFitnessShort) > 0.001, "0.####", "e3"))
								drAIEditor("StDev") = tTemp.dDFStDevShort.ToString(If(Math.Abs(tTemp.dDFStDevShort) > 0.001, "0.####", "e3"))
								drAIEditor("CV") = tTemp.dCVShort.ToString(If(Math.Abs(tTemp.dCVShort) > 0.001, "0.####", "e3"))
							End If
						End If
					End If

					If mnAIType = OSUtility.enuAIType.eNeuralNet Then
						drAIEditor("Method") = tTemp.tBinSettings.nBinningMethod
						drAIEditor("BinsSamples") = tTemp.tBinSettings.nNumBinsSamples
						drAIEditor("Min") = tTemp.tBinSettings.fMinBin
						drAIEditor("Max") = tTemp.tBinSettings.fMaxBin
						drAIEditor("BinsSize") = tTemp.tBinSettings.nNumBinsSize
						drAIEditor("Custom") = tTemp.tBinSettings.sCustomBoundaries
					End If

					' Commits the row. Without this, the pending AddNew row would be discarded.
					drAIEditor.EndEdit()

					'NUCLEOSOME 9
					If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso tTemp.bFrequencyDomain AndAlso i < matInputs.Length AndAlso matInputs(i).bFrequencyDomain AndAlso tTemp.nNumber = matInputs(i).nFrequencyDomain Then
						'loop through until next input isn't Freq Domain
						Do While i < matInputs.Length AndAlso matInputs(i).bFrequencyDomain AndAlso tTemp.nNumber = matInputs(i).nFrequencyDomain
							' The first pass of this loop covers index i itself, the row just
							' added above, because i has not moved yet.
							drAIEditor = mdvFrequencyDomain.AddNew
							drAIEditor("Number") = i
							drAIEditor("Frequency Domain") = InputFormula(matInputs(i))
							drAIEditor("Input") = matInputs(i).sFrequencyDomain
							drAIEditor("FDParent") = matInputs(i).nFrequencyDomain
							drAIEditor.EndEdit()
							' Advances the outer For variable directly, so grouped inputs are
							' consumed here and not handled again as top-level rows.
							i = i + 1
						Loop
						' Steps back one, so the For loop's own increment lands on the first input
						' that ended the group.
						i = i - 1
					End If
				End If
			Next i

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, vbCrLf, vbCrLf, "NATIVE EXCEPTION INFO/STACK:", vbCrLf, sNativeInfo), False)
		End Try

	End Sub

	''' <summary>
	''' Rebuilds matInputs with atInputs placed at the slot whose nNumber equals
	''' atInputs(0).nNumber. The existing entry at that slot is not copied. Every entry is then
	''' renumbered 1..n, frequency-domain parents are reassigned, the grid is refilled, and
	''' AddNewInput is raised.
	''' </summary>
	Private Sub InsertInputs(ByVal atInputs() As OSUtility.TypeInput)

		Dim i As Integer
		Dim j As Integer
		Dim tInput As OSUtility.TypeInput
		' The insertion point is read from the first new input. If no existing input has this
		' number, nothing from atInputs is added.
		Dim nNumber As Integer = atInputs(0).nNumber
		' The new array is also 1-based, so its first filled slot is 1.
		Dim nIndex As Integer = 1
		Dim tInputs() As OSUtility.TypeInput
		Dim nFrequencyDomain As Integer
		Dim nFDParent As Integer
		Dim colInputs As Collection

		For i = 1 To matInputs.Length - 1
			tInput = matInputs(i)
			'NUCLEOSOME
			If Not tInput.bFrequencyDomain OrElse tInput.nFrequencyDomain > nFrequencyDomain Then
				' A new group starts at the current output index for a non-frequency-domain input,
				' or when the parent number rises above the previous one. Later members of the
				' group take that index as their parent.
				nFDParent = nIndex
			End If

			' Example: with existing entries numbered 1, 2 and 3, and two new inputs with nNumber
			' 2, the output is old 1, new, new, old 3, numbered 1 to 4.
			If tInput.nNumber = nNumber Then
				'are we adding it before or after this one?
				For j = 0 To atInputs.Length - 1
					' The array grows by one slot at a time. Preserve keeps the entries already
					' copied.
					ReDim Preserve tInputs(nIndex)
					tInputs(nIndex) = atInputs(j)
					tInputs(nIndex).nNumber = nIndex
					'NUCLEOSOME
					If atInputs(j).bFrequencyDomain Then
						' An inserted frequency-domain input joins the group that is currently
						' open. Any other input becomes its own parent.
						tInputs(nIndex).nFrequencyDomain = nFDParent
					Else
						tInputs(nIndex).nFrequencyDomain = nIndex
					End If
					nIndex = nIndex + 1
					' Reset after each insert, so the next existing frequency-domain input with
					' any parent number opens a new group.
					nFrequencyDomain = 0
				Next j
				'NUCLEOSOME - skip over remaining Freq Domain
				If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
					' Starts at i, which shares its own parent number, so j moves past all
					' consecutive entries in the replaced entry's group.
					For j = i To matInputs.Length - 1
						If matInputs(j).nFrequencyDomain <> tInput.nFrequencyDomain Then
							Exit For
						End If
					Next
					' The Next then continues at j, the first entry outside the group. If the scan
					' reached the end, j equals Length, so the loop ends.
					i = j - 1
				End If
			Else
				'add the input that is already there
				ReDim Preserve tInputs(nIndex)
				tInputs(nIndex) = tInput
				tInputs(nIndex).nNumber = nIndex
				' Copied entries point to the new index of their group start, which is their own
				' index when they start the group.
				tInputs(nIndex).nFrequencyDomain = nFDParent
				nIndex = nIndex + 1
				' Remembers this entry's parent number so the next entry can tell whether it
				' starts a new group.
				nFrequencyDomain = tInput.nFrequencyDomain
			End If
		Next i

		' Keys are the string forms of the indexes, so the Collection matches the 1-based order
		' that InitData expects.
		colInputs = New Collection
		For i = 1 To tInputs.Length - 1
			colInputs.Add(tInputs(i), CStr(i))
		Next
		InitData(colInputs, mbShowLong)

		' Raised after the grid has been refilled.
		RaiseEvent AddNewInput(True)

	End Sub

#Region " Utilities "
	''' <summary>
	''' Builds the display text for an input. For the System type, it appends the non-proprietary
	''' system's parameter values in parentheses, then a tolerance in brackets when it is above
	''' zero. Example: formula F with parameters 14 and 3 and tolerance 2 gives "F(14, 3)[2]".
	''' </summary>
	Private Function InputFormula(ByVal tInput As OSUtility.TypeInput) As String
		Dim sFormula As String

		sFormula = tInput.sFormula
		'NUCLEOSOME
		If tInput.nType = OSUtility.enuAIMeasurementType.enuSystem Or tInput.nType = OSUtility.enuAIMeasurementType.enuSystem Then
			'get the parameters and add them
			If Not tInput.oSystem Is Nothing Then
				Dim i As Integer
				With tInput.oSystem
					' Proprietary systems, and systems with no parameters, get no parameter list.
					If Not .Proprietary AndAlso .NumParameters > 0 Then
						sFormula = String.Concat(sFormula, "(")
						For i = 0 To .NumParameters - 1
							sFormula = String.Concat(sFormula, CStr(.ParameterValue(i)), ", ")
						Next i
						' Removes the final ", " left after the last parameter.
						sFormula = sFormula.Substring(0, sFormula.Length - 2)
						sFormula = String.Concat(sFormula, ")")
					End If
				End With
			End If

			'add tolerance if any
			If tInput.nTolerance > 0 Then
				sFormula = String.Concat(sFormula, "[", CStr(tInput.nTolerance), "]")
			End If
		End If

		' Other types return sFormula unchanged.
		Return sFormula
	End Function

	''' <summary>
	''' Expands range notation start:end:step inside a parenthesized argument list into one formula
	''' per value and returns them in asFormulas. It returns False with sError set on a parse
	''' failure, or with sError empty when the user cancels a large expansion.
	''' </summary>
	Private Function ParseMultiInput(ByVal sFormula As String, ByRef asFormulas() As String, ByRef sError As String) As Boolean
		Dim sTemp() As String
		Dim asTemp() As String
		Dim sNewFormula As String

		' No colon after the first character, or no "(", means a plain input, which is returned as
		' the only element.
		If Not sFormula.IndexOf(":"c) > 0 OrElse sFormula.IndexOf("("c) < 0 Then
			'regular input
			ReDim asFormulas(0)
			asFormulas(0) = sFormula
		Else
			Try
				'formula
				ReDim asFormulas(0)
				asFormulas(0) = sFormula
				' Each pass expands one range. Passes repeat while the first formula still
				' contains a colon.
				Do While asFormulas(0).IndexOf(":"c) > 0

					Dim sSplit() As String
					Dim nBegin As Integer
					Dim i As Integer
					Dim c As Integer
					Dim start As Integer
					Dim termination As Integer
					Dim nClose As Integer
					Dim value As Single, endValue As Single, increment As Single
					Dim origin() As Integer
					Dim nextFormula As Integer = 0
					Dim nNameCounter As Integer

					'find the starting value:  the first two numbers separated by a colon
					'first find the origin for each formula, after the ( or .
					ReDim origin(asFormulas.Length - 1)
					' For each formula, walks the "(" and "," positions to find an argument whose
					' first comma-separated piece has three colon parts that parse as Singles.
					' origin(c) records where that argument ends.
					For c = 0 To asFormulas.Length - 1
						sFormula = asFormulas(c)
						i = 0
						Do
							' The earlier of the next "(" and the next "," starts the next
							' argument. When neither is found, i becomes negative and the scan
							' stops.
							start = sFormula.IndexOf("("c, i + 1)
							termination = sFormula.IndexOf(","c, i + 1)
							If start >= 0 Then
								'we want the earlier of the two
								If termination > 0 Then
									start = Math.Min(start, termination)
								End If
							Else
								start = termination
							End If
							i = start
							nClose = sFormula.IndexOf(")"c, i + 1)
							If i > 0 Then
								termination = Math.Min(nClose, sFormula.IndexOf(","c, i + 1))
								If termination < 0 Then
									termination = nClose
								End If
							Else
								termination = nClose
							End If
							origin(c) = termination

							' The arguments between position i and the closing parenthesis, split
							' on commas. The expansion loop below reads the last value left here.
							sSplit = sFormula.Substring(i + 1, nClose - i - 1).Split(","c)
							If sSplit(0).Split(":"c).Length > 2 Then
								sTemp = sSplit(nBegin).Split(":"c)
								If Single.TryParse(sTemp(0), value) AndAlso Single.TryParse(sTemp(1), endValue) AndAlso Single.TryParse(sTemp(2), increment) Then
									Exit Do
								End If
							End If
						Loop While i > 0
					Next c

					' For each formula, expands the first argument that has three colon parts,
					' then stops looking at the others.
					For c = 0 To asFormulas.Length - 1
						sFormula = asFormulas(c)
						'find the next combination of ","
						For nBegin = 0 To sSplit.Length - 1
							sTemp = sSplit(nBegin).Split(":"c)
							If sTemp.Length > 2 Then
								'now set the start, end, and increment values
								value = sTemp(0)
								endValue = sTemp(1)
								increment = sTemp(2)
								' A zero or negative step on a rising range would never reach the
								' end, so it is rejected. The Catch below turns this into the
								' generic parser error.
								If increment <= 0 AndAlso value <= endValue Then
									Throw New ArgumentException("Invalid range step.")
								End If
								'now add to the list
								Do
									termination = origin(c)
									'put the first value in the ():
									sNewFormula = sFormula.Substring(0, termination).Replace(sSplit(nBegin), value.ToString) & sFormula.Substring(termination)
									' asTemp collects the results from all formulas in this pass.
									' nextFormula keeps counting across them.
									ReDim Preserve asTemp(nextFormula)
									asTemp(nextFormula) = sNewFormula

									'check the name
									Dim name As String = Chr(65 + 3 * nNameCounter) & ":" & Chr(66 + 3 * nNameCounter) & ":" & Chr(67 + 3 * nNameCounter)
									' On pass 0 the name is "A:B:C", on pass 1 "D:E:F", and so on.
									' If the name appears in any case, the whole formula is
									' uppercased and each occurrence is replaced by the current
									' value.
									If sNewFormula.ToUpper.IndexOf(name) >= 0 Then
										sNewFormula = sNewFormula.ToUpper.Replace(name, value.ToString)
										asTemp(nextFormula) = sNewFormula
									End If

									' Example: "F(1:3:1)" gives "F(1)", "F(2)" and "F(3)". The Do
									' loop always runs at least once, so a start above the end
									' still yields one formula with the start value.
									value += increment
									nextFormula += 1
								Loop While value <= endValue
								' Only the first range argument is expanded in each pass. Later
								' ranges are handled by later passes.
								Exit For
							End If
						Next
					Next c

					nNameCounter += 1
					' The expanded list becomes the input to the next pass.
					asFormulas = asTemp
				Loop
			Catch ex As Exception
				' Any failure, including a bad step or a conversion error, returns this single
				' localized message and discards partial results.
				sError = TL("The multi-input parser generated an error.")
				Return False
			End Try
		End If

		'11/09/2006 HOTFIX TREC00003694
		If Not asFormulas Is Nothing AndAlso asFormulas.Length > 100 AndAlso MsgBox(String.Format("You are about to create {0} inputs.  Are you sure?", asFormulas.Length), MsgBoxStyle.OkCancel, TL("AI")) <> MsgBoxResult.Ok Then
			' An empty sError tells the caller that the user cancelled the creation of more than
			' 100 inputs, not that parsing failed.
			sError = ""
			Return False
		End If

		' Also reached by plain inputs, which return their single formula.
		Return True
	End Function

#End Region

End Class
