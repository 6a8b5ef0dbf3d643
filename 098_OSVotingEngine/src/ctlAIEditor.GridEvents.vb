' Event handlers for an input-editor grid of AI inputs. Selecting a row syncs the Disable and
' Preserve checkboxes from the matInputs flags for the current long or short side. The checkbox
' handlers write those flags back, and the grid's style and draw events recolour rows from the
' same flags. A right-click menu copies selected inputs, and their frequency-domain children, to
' the clipboard as a TypeInputCopy array and pastes them back through AddInputs. The mbSemaphore
' field, set while the selection handler writes the checkboxes, stops the checkbox handlers from
' treating that sync as a user edit.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Chart
Imports C1.Win.C1TrueDBGrid
Imports EldeLin
Imports OSUtility
Imports OSUtility.modAITypes
Imports OSUtility.modFormulaFns

Partial Public Class ctlAIEditor
	Inherits EldeLin.ctlBase

#Region "Implementation"


	''' <summary>
	''' Keeps the checkboxes in line with the grid selection. A single valid row loads its flags and
	''' raises SelectedInputChanged. No selection disables both boxes. A multi-row selection leaves
	''' only Preserve enabled, because only chkPreserveGene_CheckedChanged acts on every selected
	''' row.
	''' </summary>
	Private Sub moChromosome_SelectionChanged() Handles moGridAIEditor.SelectionChanged
		Dim sNativeInfo As String = String.Empty
		Dim oDR As DataRowView
		Dim nIndex As Integer
		Dim nFDIndex As Integer
		Dim nInput As Integer
		Dim bDisabled As Boolean
		Dim bPreserve As Boolean

		Try
			' Must be set before chkDisable.Checked and chkPreserveGene.Checked are assigned
			' below, or their CheckedChanged handlers would write the loaded values straight back
			' into matInputs; the Finally block clears it on every path.
			mbSemaphore = True

			If tdbAIEditor.SelectedRows.Count = 1 Then

				nIndex = tdbAIEditor.SelectedRows(0)
				If nIndex >= 0 And nIndex < mdvAIEditor.Count Then

					oDR = mdvAIEditor.Item(nIndex)
					' Column 0 of the view holds the index into matInputs, not the grid row
					' number.
					nInput = oDR.Item(0)

					chkDisable.Enabled = True
					chkPreserveGene.Enabled = True


					' mbShowLong picks which side's flags apply; the long and short flags are
					' stored separately per input.
					bDisabled = IIf(mbShowLong, matInputs(nInput).bDisabledLong, matInputs(nInput).bDisabledShort)
					bPreserve = IIf(mbShowLong, matInputs(nInput).bPreserveLong, matInputs(nInput).bPreserveShort)
					If mnAIType = enuAIType.eGeneticAlgorithm Then
						If Not mbDataFilters Then
							'Check if this input has any frequency domain components
							mdvFrequencyDomain.RowFilter = "[FDParent] = " & CInt(oDR("Number"))

							'Set frequency domain grid height
							tdbFrequencyDomain.Height = tdbFrequencyDomain.CaptionHeight + (tdbFrequencyDomain.Splits(0).Rows.Count * (tdbFrequencyDomain.RowHeight + 2)) + 8
							' Height is the caption plus each row at RowHeight+2, plus 8, capped
							' at 200; with caption 20, RowHeight 18 and 3 rows that is 20+60+8=88,
							' while 12 rows give 268 and are cut to 200.
							tdbFrequencyDomain.Height = Math.Min(tdbFrequencyDomain.Height, 200)

							If mdvFrequencyDomain.Count > 0 Then
								' When children exist the parent's own flags are discarded: each
								' box is checked if any child has that flag set, so one disabled
								' child shows the whole input as disabled.
								bDisabled = False
								bPreserve = False
								For nFDIndex = 0 To mdvFrequencyDomain.Count - 1
									nInput = mdvFrequencyDomain(nFDIndex)(0)

									If IIf(mbShowLong, matInputs(nInput).bDisabledLong, matInputs(nInput).bDisabledShort) Then
										bDisabled = True
									End If
									If IIf(mbShowLong, matInputs(nInput).bPreserveLong, matInputs(nInput).bPreserveShort) Then
										bPreserve = True
									End If
								Next
							End If
						End If
					End If
					chkDisable.Checked = bDisabled
					chkPreserveGene.Checked = bPreserve

					If mbDisplay Then
						'Don't keep one selected
						moGridAIEditor.SelectRow(-1)
					End If
				Else
					chkDisable.Enabled = False
					chkPreserveGene.Enabled = False
				End If

				If Not mbDisplay Then
					' Raised for any single selection outside display mode, even when the row
					' index was out of range and the boxes were disabled.
					RaiseEvent SelectedInputChanged()
				End If

			ElseIf tdbAIEditor.SelectedRows.Count = 0 Then    'when instantiating, don't want to raise event
				chkDisable.Enabled = False
				chkPreserveGene.Enabled = False
			Else
				chkDisable.Enabled = False
				chkPreserveGene.Enabled = True
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			' The When filter runs before the stack unwinds, so FilterNativeException sees the
			' exception pointers at the throw site; exceptions it rejects propagate unlogged, and
			' the text in sNativeInfo as the filter left it goes into the log.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		Finally
			mbSemaphore = False
		End Try
	End Sub

	''' <summary>
	''' Preserved inputs take precedence over frequency-domain colouring; a row that is both is
	''' drawn almond with black text, not yellow.
	''' </summary>
	Private Sub tdbAIEditor_FetchRowStyle(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbAIEditor.FetchRowStyle
		'-------------------------------------------
		' fcn tdbAIEditor_FetchRowStyle
		' Purp: Sets row colors based on grid values
		'-------------------------------------------
		Dim sNativeInfo As String = String.Empty
		Dim n As Integer

		Try
			' Row indexes can briefly exceed the view while the data is rebuilt, so those rows
			' keep their default style.
			If e.Row < 0 Or e.Row >= mdvAIEditor.Count Then
				Exit Sub    'if data in process of refreshing
			End If
			' Any failure while reading the row during filtering is swallowed so painting
			' continues; only the outer handler logs.
			Try
				n = mdvAIEditor.Item(e.Row)(0)
				If If(mbShowLong, matInputs(n).bPreserveLong, matInputs(n).bPreserveShort) Then
					e.CellStyle.BackColor = Color.BlanchedAlmond
					e.CellStyle.ForeColor = Color.Black
				ElseIf mdvAIEditor.Item(e.Row).Item("FrequencyDomain") Then
					e.CellStyle.BackColor = Color.Yellow
				End If

			Catch ex As Exception
				'Leave as is -- grid is being filtered
			End Try

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	Private Sub tdbFrequencyDomain_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbFrequencyDomain.BindingContextChanged
		Dim sNativeInfo As String = String.Empty

		Try
			' Same height rule as in the selection handler, but this one also adds the horizontal
			' scrollbar height before applying the 200 cap.
			tdbFrequencyDomain.Height = Math.Min(tdbFrequencyDomain.CaptionHeight + (tdbFrequencyDomain.Splits(0).Rows.Count * (tdbFrequencyDomain.RowHeight + 2)) + tdbFrequencyDomain.Splits(0).HScrollBar.Height + 8, 200)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Grays disabled inputs, but only after training or in display mode; otherwise the grid draws
	''' normally.
	''' </summary>
	Private Sub tdbAIEditor_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbAIEditor.OwnerDrawCell
		Dim sNativeInfo As String = String.Empty
		Dim nInput As Integer
		Dim i As Integer

		Try
			If Not mbPostTraining AndAlso Not mbDisplay Then Exit Sub

			'******
			' Don't draw over selected rows
			'******
			nInput = mdvAIEditor.Item(e.Row).Item(0)
			' During a refresh matInputs can be shorter than the indexes still in the view, so
			' out-of-range inputs are left undrawn.
			If nInput > matInputs.Length - 1 Then Exit Sub   'if processing refresh
			For i = 0 To tdbAIEditor.SelectedRows.Count - 1
				' Compares by input index rather than row number, so every row showing a selected
				' input keeps its selection highlight.
				If tdbAIEditor.SelectedRows(i) < mdvAIEditor.Count AndAlso CInt(mdvAIEditor.Item(tdbAIEditor.SelectedRows(i)).Item(0)) = nInput Then Exit Sub   'keep the selection highlight
			Next

			'******
			' Gray if disabled
			'******
			If mbDynamic OrElse matInputs.Length > 220 Then
				' Frequency-domain components are never grayed in the main grid; they are grayed
				' in their own grid by tdbFrequencyDomain_OwnerDrawCell.
				If Not matInputs(nInput).bFrequencyDomain Then    'frequency domain lines not sent to DISABLE array
					If Not manDisabled Is Nothing Then
						If manDisabled.Contains(nInput) Then e.Style.BackColor = Color.Gray
					End If
				End If
			Else
				If Not matInputs(nInput).bFrequencyDomain Then
					If IIf(mbShowLong, matInputs(nInput).bDisabledLong, matInputs(nInput).bDisabledShort) Then e.Style.BackColor = Color.Gray
				End If
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub


	''' <summary>
	''' Applies the same gray-if-disabled rule to the frequency-domain grid, with no selection or
	''' mode checks and no exclusion of frequency-domain inputs.
	''' </summary>
	Private Sub tdbFrequencyDomain_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbFrequencyDomain.OwnerDrawCell
		Dim sNativeInfo As String = String.Empty
		Dim nInput As Integer

		Try
			nInput = mdvFrequencyDomain.Item(e.Row).Item(0)
			If nInput > matInputs.Length - 1 Then Exit Sub   'if processing refresh

			'******
			' Gray if disabled
			'******
			If mbDynamic OrElse matInputs.Length > 220 Then
				If Not manDisabled Is Nothing Then
					If manDisabled.Contains(nInput) Then e.Style.BackColor = Color.Gray
				End If
			Else
				If IIf(mbShowLong, matInputs(nInput).bDisabledLong, matInputs(nInput).bDisabledShort) Then e.Style.BackColor = Color.Gray
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Does one of two jobs. With no mdelAddParam delegate it shows the copy/paste context menu on
	''' right-click. With the delegate it passes the single selected input to the delegate.
	''' </summary>
	Private Sub tdbAIEditor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbAIEditor.MouseUp
		Dim sNativeInfo As String = String.Empty
		Dim nIndex As Integer
		Dim sName As String

		Try
			If mdelAddParam Is Nothing Then
				'*******
				' Not AI block or is AF wizard or Marker
				'*******
				Dim anCopy(0) As modAIUtils.TypeInputCopy

				'-------------------------
				' If Not in AI Block OR in AI Manager or MPV then return
				'-------------------------
				If mbDisplay Or Not mbCopyPaste Then Exit Sub

				'-------------------------
				' Else check for right mouse button and if found then display context menu
				'-------------------------
				If e.Button = Windows.Forms.MouseButtons.Right Then
					mnuCopy.Visible = tdbAIEditor.SelectedRows.Count > 0
					' Paste is offered only when the clipboard holds the same TypeInputCopy array
					' type that mnuCopy_Click stores.
					mnuPaste.Visible = Clipboard.GetDataObject.GetDataPresent(anCopy.GetType)
					mnuCopyPaste.Show(tdbAIEditor, New Point(e.X, e.Y))
				End If
			Else
				'*******
				' AI Block or live wizard or live AF optimization
				'*******
				moGridAIEditor.UpdateRowSelections(False)

				'-------------------------
				' If Many Rows Selected then return
				'-------------------------
				If tdbAIEditor.SelectedRows.Count <> 1 Then Exit Sub

				nIndex = tdbAIEditor.SelectedRows(0)
				' The name is built from the "#" column, so a row whose "#" cell reads 7 yields
				' "Input 7".
				sName = "Input " & CStr(tdbAIEditor.Columns("#").CellValue(nIndex))
				' Only element 2 of the three-element array is filled before it is handed to the
				' delegate.
				Dim asTooTip(2) As String
				asTooTip(2) = sName
				mdelAddParam(asTooTip, enuFieldType.enuFieldTypeBoolean, True, -1.0F, 0.0F, 1.0F)
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Writes the Disable box into the current side's flag of the single selected input. It then
	''' raises AddNewInput(True) and repaints, so OwnerDrawCell re-grays the rows.
	''' </summary>
	Private Sub chkDisable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDisable.CheckedChanged
		Dim sNativeInfo As String = String.Empty
		Dim nRow As Integer
		Dim nInput As Integer
		Dim i As Integer
		Dim anInputs() As Integer

		Try
			' Skips changes made by the selection handler while it loads the box.
			If mbSemaphore Then Exit Sub

			If tdbAIEditor.SelectedRows.Count = 1 Then
				nRow = tdbAIEditor.SelectedRows(0)
				If nRow >= 0 And nRow < mdvAIEditor.Count Then
					nInput = mdvAIEditor.Item(nRow)(0)
					If matInputs(nInput).bFrequencyDomain Then
						' For a frequency-domain input the handlers supply the list of inputs to
						' change; if they leave anInputs Nothing or empty, no flag is changed.
						RaiseEvent DisableFrequencyDomain(anInputs)
						If Not anInputs Is Nothing Then
							If anInputs.Length > 0 Then
								For i = 0 To anInputs.Length - 1
									If mbShowLong Then
										matInputs(anInputs(i)).bDisabledLong = chkDisable.Checked
									Else
										matInputs(anInputs(i)).bDisabledShort = chkDisable.Checked
									End If
								Next i
							End If
						End If
					Else
						If mbShowLong Then
							matInputs(nInput).bDisabledLong = chkDisable.Checked
						Else
							matInputs(nInput).bDisabledShort = chkDisable.Checked
						End If
					End If
				End If

				' Raised for any single selection, even when the row index was out of range and no
				' flag changed.
				RaiseEvent AddNewInput(True)
			End If
			tdbAIEditor.Refresh()

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Unlike the Disable handler, this applies the box to every selected row and raises no
	''' AddNewInput. The Refresh lets FetchRowStyle recolour preserved rows.
	''' </summary>
	Private Sub chkPreserveGene_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPreserveGene.CheckedChanged
		Dim sNativeInfo As String = String.Empty
		Dim nRow As Integer
		Dim nInput As Integer
		Dim i As Integer
		Dim c As Integer
		Dim anInputs() As Integer

		Try
			If mbSemaphore Then Exit Sub

			If tdbAIEditor.SelectedRows.Count = 0 Then Exit Sub

			For c = 0 To tdbAIEditor.SelectedRows.Count - 1
				nRow = tdbAIEditor.SelectedRows(c)
				If nRow >= 0 And nRow < mdvAIEditor.Count Then
					nInput = mdvAIEditor.Item(nRow)(0)
					If matInputs(nInput).bFrequencyDomain Then
						' Raised again for each selected frequency-domain row, and the returned
						' indexes all get the same Preserve value.
						RaiseEvent DisableFrequencyDomain(anInputs)
						If Not anInputs Is Nothing Then
							If anInputs.Length > 0 Then
								For i = 0 To anInputs.Length - 1
									If mbShowLong Then
										matInputs(anInputs(i)).bPreserveLong = chkPreserveGene.Checked
									Else
										matInputs(anInputs(i)).bPreserveShort = chkPreserveGene.Checked
									End If
								Next i
							End If
						End If
					Else
						If mbShowLong Then
							matInputs(nInput).bPreserveLong = chkPreserveGene.Checked
						Else
							matInputs(nInput).bPreserveShort = chkPreserveGene.Checked
						End If
					End If
				End If
			Next c
			tdbAIEditor.Refresh()

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

#Region "Copy/Paste"

	''' <summary>
	''' Acts only on Signal edits in the knowledge-base editor after genetic-algorithm training. It
	''' finds the first row whose grid text no longer matches its stored nSignal and handles only
	''' that row.
	''' </summary>
	Private Sub tdbAIEditor_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbAIEditor.AfterColUpdate
		Dim sNativeInfo As String = String.Empty
		Dim nInput As Integer
		Dim sColName As String
		Dim a As Integer
		Dim sPrev As String
		Dim sCurr As String
		Dim oDR As DataRowView
		Dim bRefresh As Boolean

		Try
			If Not mbKBEditor Or Not mbPostTraining Or Not mnAIType = enuAIType.eGeneticAlgorithm Then Exit Sub

			sColName = e.Column.DataColumn.DataField
			If Not sColName = "Signal" Then Exit Sub

			For a = 0 To mdvAIEditor.Count() - 1
				oDR = mdvAIEditor.Item(a)
				nInput = oDR(0)

				' Stored signal 0, 1 and 2 map to the grid texts Both, Long and Short, and any
				' other value maps to "?", so the comparison below finds the edited row.
				Select Case matInputs(nInput).nSignal
					Case 0
						sPrev = "Both"
					Case 1
						sPrev = "Long"
					Case 2
						sPrev = "Short"
					Case Else
						sPrev = "?"
				End Select
				sCurr = oDR(sColName)
				If Not sPrev = sCurr Then
					' Only a change away from Both is allowed. For example, Both to Long, once
					' confirmed, raises RemoveGeneFromKBs with False (True for Short), stores the
					' new signal and rebuilds the grid.
					If sPrev = "Both" Then
						'** If going from both to something else (long or short) delete all
						If MsgBox(TL("The knowledge bases will be edited and rules may be lost.  " & vbCrLf & "This operation will affect all rules, regardless of your 'Target Accuracy' settings, and is irreversible.  " & vbCrLf & "Do you want to proceed?"), MsgBoxStyle.YesNo + MsgBoxStyle.ApplicationModal, TL("AI")) = MsgBoxResult.Yes Then

							'** Remove genes from the kb's
							RaiseEvent RemoveGeneFromKBs(nInput, (sCurr <> "Long"))

							'** Update the Input Signal
							If sCurr = "Long" Then
								matInputs(nInput).nSignal = enuAISignalType.enuLong
							ElseIf sCurr = "Short" Then
								matInputs(nInput).nSignal = enuAISignalType.enuShort
							End If

							bRefresh = True
						Else    'No
							' Declining restores the old text and commits the row edit, so the
							' view matches matInputs again.
							oDR(sColName) = sPrev
							oDR.EndEdit()
						End If
					Else    'If going from long to short or short to long, no need to refresh if "Both" is applicable to DRs
						' A Long to Short or Short to Long edit is always reverted, with no
						' prompt.
						oDR(sColName) = sPrev
						oDR.EndEdit()
					End If
					Exit For
				End If
			Next a

			' InitData runs only after a confirmed change, once the loop has ended.
			If bRefresh Then InitData(mbShowLong)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Builds one TypeInputCopy per matching input and places the array on the clipboard.
	''' mnuPaste_Click can then read it back by the same type.
	''' </summary>
	Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
		Dim sNativeInfo As String = String.Empty
		Dim i As Integer
		Dim j As Integer
		Dim n As Integer
		Dim anInputCopy() As modAIUtils.TypeInputCopy
		Dim oFormat As DataFormats.Format
		Dim df As New DataObject
		Dim nCopy As Integer
		Dim nInput As Integer

		Try
			If tdbAIEditor.SelectedRows.Count = 0 Then Return

			' The first ReDim Preserve below resets the array to the copies made so far, so the
			' final length equals the number of inputs copied.
			ReDim anInputCopy(tdbAIEditor.SelectedRows.Count - 1)
			For i = 0 To tdbAIEditor.SelectedRows.Count - 1
				nInput = mdvAIEditor.Item(tdbAIEditor.SelectedRows(i)).Item("Number")
				' Index 0 of matInputs is never copied; the scan starts at 1.
				For j = 1 To matInputs.Length - 1
					' In genetic-algorithm mode without data filters, the frequency-domain
					' components whose nFrequencyDomain equals the selected Number are copied.
					' This carries a parent's children along with it.
					If (mnAIType = enuAIType.eGeneticAlgorithm) AndAlso (Not mbDataFilters) AndAlso (matInputs(j).bFrequencyDomain) Then
						If matInputs(j).nFrequencyDomain = nInput Then
							'Copy the frequency domain component
							ReDim Preserve anInputCopy(nCopy)

							anInputCopy(nCopy).sFormula = matInputs(j).sFormula
							' A Nothing condition is stored as an empty string.
							If matInputs(j).sCondition Is Nothing Then
								anInputCopy(nCopy).sCondition = ""
							Else
								anInputCopy(nCopy).sCondition = matInputs(j).sCondition
							End If
							If Not matInputs(j).oSystem Is Nothing Then
								' The system's ProgID comes from gcolAllSystems keyed by its
								' ShortName, and its current parameter values are copied one by
								' one.
								anInputCopy(nCopy).sProgID = gcolAllSystems(matInputs(j).oSystem.ShortName)
								ReDim anInputCopy(nCopy).afParameters(matInputs(j).oSystem.NumParameters)
								For n = 0 To matInputs(j).oSystem.NumParameters - 1
									anInputCopy(nCopy).afParameters(n) = matInputs(j).oSystem.ParameterValue(n)
								Next n
							End If
							anInputCopy(nCopy).nIndexSystemMeas = matInputs(j).nIndexSystemMeas
							anInputCopy(nCopy).sSymbol = matInputs(j).sSymbol
							anInputCopy(nCopy).nTimeframe = matInputs(j).nTimeframe
							anInputCopy(nCopy).bDynamic = matInputs(j).bDynamic
							anInputCopy(nCopy).nTolerance = matInputs(j).nTolerance
							anInputCopy(nCopy).nSignal = matInputs(j).nSignal
							anInputCopy(nCopy).nType = matInputs(j).nType
							anInputCopy(nCopy).bRequired = matInputs(j).bRequired
							anInputCopy(nCopy).bFrequencyDomain = matInputs(j).bFrequencyDomain
							anInputCopy(nCopy).sFrequencyDomain = matInputs(j).sFrequencyDomain
							anInputCopy(nCopy).nFrequencyDomain = matInputs(j).nFrequencyDomain

							nCopy += 1
						End If
					Else
						' Plain inputs match on nNumber; in any other mode, frequency-domain
						' inputs are matched the same way.
						If nInput = matInputs(j).nNumber Then
							'Copy the market input
							ReDim Preserve anInputCopy(nCopy)

							anInputCopy(nCopy).sFormula = matInputs(j).sFormula
							If matInputs(j).sCondition Is Nothing Then
								anInputCopy(nCopy).sCondition = ""
							Else
								anInputCopy(nCopy).sCondition = matInputs(j).sCondition
							End If
							If Not matInputs(j).oSystem Is Nothing Then
								anInputCopy(nCopy).sProgID = gcolAllSystems(matInputs(j).oSystem.ShortName)
								ReDim anInputCopy(nCopy).afParameters(matInputs(j).oSystem.NumParameters)
								For n = 0 To matInputs(j).oSystem.NumParameters - 1
									anInputCopy(nCopy).afParameters(n) = matInputs(j).oSystem.ParameterValue(n)
								Next n
							End If
							anInputCopy(nCopy).nIndexSystemMeas = matInputs(j).nIndexSystemMeas
							anInputCopy(nCopy).sSymbol = matInputs(j).sSymbol
							anInputCopy(nCopy).nTimeframe = matInputs(j).nTimeframe
							anInputCopy(nCopy).bDynamic = matInputs(j).bDynamic
							anInputCopy(nCopy).nTolerance = matInputs(j).nTolerance
							anInputCopy(nCopy).nSignal = matInputs(j).nSignal
							anInputCopy(nCopy).nType = matInputs(j).nType
							anInputCopy(nCopy).bRequired = matInputs(j).bRequired
							anInputCopy(nCopy).bFrequencyDomain = matInputs(j).bFrequencyDomain
							anInputCopy(nCopy).sFrequencyDomain = matInputs(j).sFrequencyDomain
							anInputCopy(nCopy).nFrequencyDomain = matInputs(j).nFrequencyDomain

							nCopy += 1
						End If
					End If
				Next j
			Next i

			' The format is named after the array type's full name, which is what the type-based
			' GetDataPresent checks in paste and MouseUp look for.
			oFormat = DataFormats.GetFormat(anInputCopy.GetType.FullName)
			df.SetData(oFormat.Name, False, anInputCopy)
			' Without the copy argument set to True, Windows Forms keeps this data on the
			' clipboard only while the application runs.
			Clipboard.SetDataObject(df)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

	Private Sub mnuPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
		Dim sNativeInfo As String = String.Empty

		Try
			Dim idata As System.Windows.Forms.IDataObject
			' Declared only to supply the array type for the clipboard lookups.
			Dim anInputCopy(0) As modAIUtils.TypeInputCopy

			idata = Clipboard.GetDataObject
			If Not idata.GetDataPresent(anInputCopy.GetType) Then Exit Sub

			' The inner Finally restores the cursor even when AddInputs throws; the outer handler
			' then logs.
			goMouse.Busy()
			Try
				anInputCopy = idata.GetData(anInputCopy.GetType())
				AddInputs(anInputCopy, True, False)
			Finally
				goMouse.Done()
			End Try

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
		End Try
	End Sub

#End Region
#End Region
End Class
