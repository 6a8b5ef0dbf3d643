' Wraps a voting block and an ARM2R2 block into one strategy block that the engine treats as a
' single unit. Most calls are forwarded to both children, voting child first, and their answers
' are combined by OR-ing flags or by taking the later settings date. SynchronizeVoteProperties
' keeps the pair in step by copying the voting child's Tolerance into the ARM2R2 child and forcing
' the voting method to enuAny. It runs after construction, deserialisation, loading, saving and a
' confirmed edit. Serialisation stores only the two children. Most public members use the same
' filtered catch, which logs a failure and leaves the member's default return value when the
' filter accepts the exception.
Imports EldeLin
Imports EldeLin.CStrategyBlockBase
Imports OSUtility.modSignals.enuSigSign

''' <summary>
''' Composite block: it has no analysis logic of its own and owns exactly two child blocks, whose
''' concrete types the casts in SynchronizeVoteProperties, EditSettingsEx and DoVoteProbe rely on.
''' </summary>
<Serializable()> Public Class CBlockClassicARM2R2Voting
	Inherits CStrategyBlockBase
	Implements Runtime.Serialization.ISerializable

	''' <summary>
	''' Declared as the base type but always created or deserialised as a CBlockVoting, which the
	''' casts and implicit conversions further down depend on.
	''' </summary>
	Dim moVote As CStrategyBlockBase
	''' <summary>
	''' Declared as the base type but always created or deserialised as a CBlockARM2R2; it receives
	''' its Tolerance from moVote rather than keeping its own.
	''' </summary>
	Dim moARM2R2 As CStrategyBlockBase

	''' <summary>
	''' A new block owns a new voting child and a new ARM2R2 child, synchronised as on loading.
	''' </summary>
	Public Sub New()
		moVote = New CBlockVoting()
		moARM2R2 = New CBlockARM2R2()

		' Even a fresh pair is synchronised, so the ARM2R2 child starts with the voting child's
		' default Tolerance and the voting method is enuAny from the outset.
		SynchronizeVoteProperties()
	End Sub

	''' <summary>
	''' Deserialisation constructor: it reads the same two keys and types that GetObjectData writes,
	''' so renaming a key on one side breaks loading of previously stored blocks.
	''' </summary>
	Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
						   ByVal oContext As System.Runtime.Serialization.StreamingContext)
		moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
		moARM2R2 = CType(oData.GetValue("moARM2R2", GetType(CBlockARM2R2)), CBlockARM2R2)

		' The synchronised values are recomputed here rather than trusted from the stream, so an
		' ARM2R2 Tolerance that differs in stored data is overwritten by the voting child's value.
		SynchronizeVoteProperties()
	End Sub

	<System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
	Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, _
							  ByVal oContext As System.Runtime.Serialization.StreamingContext) _
							  Implements Runtime.Serialization.ISerializable.GetObjectData

		' Only the two children are written; the composite's own msUniqueID is not part of this
		' payload.
		oData.AddValue("moVote", moVote, GetType(CBlockVoting))
		oData.AddValue("moARM2R2", moARM2R2, GetType(CBlockARM2R2))
	End Sub

	Public Overrides Function Name() As String
		Dim sSource As String = String.Empty

		Try
			' A fixed, untranslated identifier, unlike Description, which passes its text through
			' TL.
			Name = "ARM2R2"
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			' The When filter runs before the stack unwinds, so the native exception pointers are
			' still valid. If FilterNativeException declines, the exception propagates to the
			' caller; otherwise it is logged and the function returns Nothing.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Function

	Public Overrides Property UniqueID() As String
		Get
			Dim sSource As String = String.Empty

			Try
				UniqueID = msUniqueID
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
		Set(ByVal Value As String)
			' Setting the ID fans it out to both children, so all three objects share one ID; the
			' getter returns only the composite's copy.
			msUniqueID = Value

			moVote.UniqueID = Value
			moARM2R2.UniqueID = Value
		End Set
	End Property

	Public Overrides Function Description() As String
		Dim sSource As String = String.Empty

		Try
			Description = TL("ARM2 Release 2 Voting")
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Function

	Public Overrides Function LongDescription() As String
		Dim sSource As String = String.Empty

		Try
			' Translated as a single concatenated string, so the TL lookup key is the whole
			' sentence.
			LongDescription = TL("Vote arrays of signals and " & _
								 "generates a voteline. Then filter the signals " & _
								 "using the ARM2 Release 2 Knowledge Base.")
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Function

	Public Overrides ReadOnly Property Symbol() As String
		Get
			Dim sSource As String = String.Empty

			Try
				' The composite reports no symbol and a timeframe of 0; symbol and timeframe
				' handling lives in the children.
				Symbol = ""
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property Timeframe() As Integer
		Get
			Dim sSource As String = String.Empty

			Try
				Timeframe = 0
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
		Get
			Dim sSource As String = String.Empty

			Try
				' Connection behaviour is taken from the voting child alone, because the voting
				' child is the part that receives incoming signal arrays.
				AcceptsMultipleConnections = moVote.AcceptsMultipleConnections
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property HasTracks() As Boolean
		Get
			Dim sSource As String = String.Empty

			Try
				' Uses the non-short-circuit Or, so both children's getters are always evaluated;
				' the result is True if either child has tracks.
				HasTracks = moVote.HasTracks Or moARM2R2.HasTracks
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property HasVote() As Boolean
		Get
			Dim sSource As String = String.Empty

			Try
				' True if either child produces a vote, evaluated on both children.
				HasVote = moVote.HasVote Or moARM2R2.HasVote
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property
	Public Overrides ReadOnly Property HasFilters() As Boolean
		Get
			Dim sSource As String = String.Empty

			Try
				' True if either child has filters, evaluated on both children.
				HasFilters = moVote.HasFilters Or moARM2R2.HasFilters
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property Dirty() As Boolean
		Get
			Dim sSource As String = String.Empty

			Try
				' The composite counts as modified as soon as either child is, so an edit to the
				' ARM2R2 settings alone still marks it dirty.
				Dirty = moVote.Dirty Or moARM2R2.Dirty
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property SettingsDate() As Date
		Get
			Dim sSource As String = String.Empty

			Try
				' Takes the later of the two dates through their OLE Automation numbers. For
				' example, values 40000.5 and 40001.25 yield 40001.25, converted back to a Date.
				SettingsDate = Date.FromOADate(System.Math.Max(moVote.SettingsDate.ToOADate, moARM2R2.SettingsDate.ToOADate))
			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
			End Try
		End Get
	End Property

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
									  ByVal sProfilePath As String, _
									  ByVal sResultsPath As String, _
									  ByVal sStrategyPassWord As String)
		Dim sSource As String = String.Empty

		Try
			' Shorter overload: it delegates with no DAO database and no OLE DB connection,
			' leaving each child to fall back on its own storage access.
			LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
									  ByVal sProfilePath As String, _
									  ByVal sResultsPath As String, _
									  ByVal sStrategyPassWord As String, _
									  oDB As dao.Database, _
									  oADOConn As OleDb.OleDbConnection)
		Dim sSource As String = String.Empty

		Try
			' Both children load from the same strategy, profile and results paths, with the same
			' password and connections.
			moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
			moARM2R2.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)

			' Runs after both loads, so whatever Tolerance the ARM2R2 child loaded is replaced by
			' the voting child's value.
			SynchronizeVoteProperties()
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		Dim sSource As String = String.Empty

		Try
			' Both children save under the same path with the same re-save flag, voting child
			' first.
			moVote.SaveSettings(sPath, bReSave)
			moARM2R2.SaveSettings(sPath, bReSave)

			' Runs after both saves, so it only adjusts in-memory state; the values just written
			' are not rewritten here.
			SynchronizeVoteProperties()
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	''' <summary>
	''' Enforces the pairing rule that the ARM2R2 child uses the voting child's Tolerance and that
	''' voting uses enuAny. It has no catch of its own, so a failure surfaces in the calling
	''' method's handler, or in the caller's own code when called from a constructor.
	''' </summary>
	Private Sub SynchronizeVoteProperties()
		Dim oVote As CBlockVoting

		' Implicit narrowing from the base type to CBlockVoting; it succeeds only because moVote
		' is always a CBlockVoting.
		oVote = moVote
		CType(moARM2R2, CBlockARM2R2).Tolerance = oVote.Tolerance
		oVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAny
	End Sub

	Public Overrides Sub DeleteSettings(ByVal sPath As String)
		Dim sSource As String = String.Empty

		Try
			' Both children delete their settings under the same path; no synchronisation is
			' needed because nothing is left to keep in step.
			moVote.DeleteSettings(sPath)
			moARM2R2.DeleteSettings(sPath)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Function EditSettings(ByVal sProfileName As String, _
										   ByVal sStrategyPath As String, _
										   ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Dim sSource As String = String.Empty

		Try
			' Routes to EditSettingsEx with no parameter delegate, so the Strategy Wizard refusal
			' below is skipped and the normal edit dialog opens.
			EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Function

	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
											ByVal sPath As String, _
											ByVal delAddParam As DelegateAddStrategyFinderParameter, _
											ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Dim sSource As String = String.Empty

		Try
			Dim ofrmVoting As frmBlockClassicARM2R2Voting
			Dim oVote As CBlockVoting
			Dim oARM2R2 As CBlockARM2R2
			Dim bReturn As Boolean

			oVote = moVote
			oARM2R2 = moARM2R2

			' Editing is allowed if the user holds ARM2 authorisation for at least one of stocks,
			' futures or funds; it is refused only when all three flags are False.
			If goSecurity.AuthorizedARM2Stocks = False And _
			   goSecurity.AuthorizedARM2Futures = False And _
			   goSecurity.AuthorizedARM2Funds = False Then

				MsgBox(TL("You're not authorized to use ARM2."), _
					   MsgBoxStyle.Exclamation, _
					   "Not Authorized")
				EditSettingsEx = False
				Exit Function
			End If

			' A non-Nothing parameter delegate means the call comes from a Strategy Wizard
			' experiment, which this block cannot feed, so it returns False without showing the
			' dialog.
			If Not delAddParam Is Nothing Then
				MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), vbInformation, TL("Strategy Wizard"))
				EditSettingsEx = False
				Exit Function
			End If

			ofrmVoting = New frmBlockClassicARM2R2Voting
			' Copies the read-only state to the form before the children populate their controls.
			ofrmVoting.BlockReadOnly = Me.BlockReadOnly
			' Each child fills its own control on the shared form; the voting child gets its flag
			' arguments, and the ARM2R2 child gets the strategy path.
			oVote.InitUI(ofrmVoting.ctlBlockVoting1, False, False, True, Nothing)
			oARM2R2.InitUI(sPath, ofrmVoting.ctlBlockARM2R21)

			bReturn = (ofrmVoting.ShowDialog = DialogResult.OK)

			' Values are read back only on OK; on Cancel both children keep their previous
			' settings and the method returns False.
			If bReturn = True Then
				oVote.GetValuesFromUI(ofrmVoting.ctlBlockVoting1)
				oARM2R2.GetValuesFromUI(ofrmVoting.ctlBlockARM2R21)
				' Re-synchronises after the edit, so a Tolerance changed on the voting control
				' also reaches the ARM2R2 child.
				SynchronizeVoteProperties()
			End If

			' The form is disposed on both OK and Cancel paths, after its values have been read.
			ofrmVoting.Dispose()

			EditSettingsEx = bReturn
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Function

	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, _
									   ByRef anPeriodicity() As EldeLin.enuPeriodicity, _
									   ByRef anCompression() As Short)
		Dim sSource As String = String.Empty

		Try
			' The periodicity and compression arrays are passed ByRef to the voting child first
			' and then to the ARM2R2 child, so any change the first makes is what the second
			' receives.
			moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
			moARM2R2.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	''' <summary>
	''' Leaves colList untouched, in line with EditSettingsEx refusing Strategy Wizard parameters.
	''' </summary>
	Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
		Dim sSource As String = String.Empty
	End Sub

	Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, _
									   ByVal bResetTraining As Boolean)
		Dim sSource As String = String.Empty
	End Sub

	Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
								   ByVal asBaseUniqueID() As String, _
								   ByVal asStrategy() As String, _
								   ByVal asUniqueID() As String, _
								   ByVal nIndex As Integer, _
								   ByVal bSaveSettings As Boolean)
		Dim sSource As String = String.Empty
	End Sub

	Public Overrides Sub Plot(ByVal sUniqueID As String, _
							  ByVal sName As String, _
							  ByVal oDP As EldeLin.CNSDPBase, _
							  ByVal nPeriodicity As EldeLin.enuPeriodicity, _
							  ByVal nCompression As Short, _
							  ByVal nStartRec As Integer, _
							  ByVal nNumRec As Integer, _
							  ByVal oSymbol As EldeLin.INSSymbol, _
							  ByVal oResult As EldeLin.CVotingResultBase, _
							  ByVal oSignals As EldeLin.CVotingSignalsBase, _
							  ByVal oPlot As EldeLin.CSystemPlotExBase, _
							  ByVal oDisplaySettings As EldeLin.INSDisplaySettings, _
							  ByRef tSettings As EldeLin.TypeAnalyzeSettings)
		Dim sSource As String = String.Empty

		Try
			' Both children plot into the same oPlot with identical arguments; the voting child
			' draws first and the ARM2R2 child draws afterwards.
			moVote.Plot(sUniqueID, _
						sName, _
						oDP, _
						nPeriodicity, _
						nCompression, _
						nStartRec, _
						nNumRec, _
						oSymbol, _
						oResult, _
						oSignals, _
						oPlot, _
						oDisplaySettings, _
						tSettings)
			moARM2R2.Plot(sUniqueID, _
						  sName, _
						  oDP, _
						  nPeriodicity, _
						  nCompression, _
						  nStartRec, _
						  nNumRec, _
						  oSymbol, _
						  oResult, _
						  oSignals, _
						  oPlot, _
						  oDisplaySettings, _
						  tSettings)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Sub ClickVote(ByVal nButton As Short, _
								   ByVal nShift As Short, _
								   ByVal sStrategyID As String, _
								   ByVal sBlockID As String, _
								   ByVal oDP As EldeLin.CNSDPBase, _
								   ByVal oResult As EldeLin.CVotingResultBase, _
								   ByVal oSignals As EldeLin.CVotingSignalsBase, _
								   ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
								   ByVal oSymbol As EldeLin.INSSymbol, _
								   ByVal nPeriodicity As EldeLin.enuPeriodicity, _
								   ByVal nCompression As Short, _
								   ByVal lRec As Integer, _
								   ByVal sStrategyPath As String)
		Dim sSource As String = String.Empty

		Try
			' Only the left button is handled: no modifier opens the assistant, shift opens the
			' vote probe, and every other button and shift combination is ignored.
			If nButton = 1 And nShift = 0 Then
				'Assistant
				DoAssistant(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, nPeriodicity, nCompression, lRec, sStrategyPath)
			ElseIf nButton = 1 And nShift = 1 Then
				'Vote probe
				DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, oSymbol, lRec)
			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Sub ClickTrack(ByVal nButton As Short, _
									ByVal nShift As Short, _
									ByVal sUniqueID As String, _
									ByVal oDP As EldeLin.CNSDPBase, _
									ByVal oResult As EldeLin.CVotingResultBase, _
									ByVal oSignals As EldeLin.CVotingSignalsBase, _
									ByVal nPeriodicity As EldeLin.enuPeriodicity, _
									ByVal nCompression As Short, _
									ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
									ByVal sName As String, _
									ByVal nType As EldeLin.enuTrackType)
		Dim sSource As String = String.Empty

		Try
			' Track clicks go only to the voting child; the ARM2R2 child receives none.
			moVote.ClickTrack(nButton, _
							  nShift, _
							  sUniqueID, _
							  oDP, _
							  oResult, _
							  oSignals, _
							  nPeriodicity, _
							  nCompression, _
							  tSettings, _
							  sName, _
							  nType)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	Public Overrides Sub Analyze(ByVal oDP As EldeLin.CNSDPBase, _
								 ByVal nPeriodicity As EldeLin.enuPeriodicity, _
								 ByVal nCompression As Short, _
								 ByVal lStartRec As Integer, _
								 ByVal lNumRec As Integer, _
								 ByVal bOptimize As Boolean, _
								 ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
								 ByVal oSymbol As EldeLin.INSSymbol, _
								 ByVal oResult As EldeLin.CVotingResultBase, _
								 ByRef oSignals As EldeLin.CVotingSignalsBase, _
								 ByRef anScoreLong() As Short, _
								 ByRef anScoreShort() As Short)
		Dim sSource As String = String.Empty

		Try
			' Without ARM2 authorisation for the data's symbol type, neither child runs, and
			' oSignals and the score arrays are returned as the caller passed them.
			If Not goSecurity.AuthorizedARM2(oDP.SymbolType) Then Exit Sub

			' The voting child runs first and the ARM2R2 child second on the same ByRef oSignals
			' and score arrays. Whatever the voting pass stores there is exactly what the ARM2R2
			' pass sees, so this order matches the vote-then-filter sequence in LongDescription.
			moVote.Analyze(oDP, _
						   nPeriodicity, _
						   nCompression, _
						   lStartRec, _
						   lNumRec, _
						   bOptimize, _
						   tSettings, _
						   oSymbol, _
						   oResult, _
						   oSignals, _
						   anScoreLong, _
						   anScoreShort)
			moARM2R2.Analyze(oDP, _
							 nPeriodicity, _
							 nCompression, _
							 lStartRec, _
							 lNumRec, _
							 bOptimize, _
							 tSettings, _
							 oSymbol, _
							 oResult, _
							 oSignals, _
							 anScoreLong, _
							 anScoreShort)
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSource)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
		End Try
	End Sub

	''' <summary>
	''' Hands the click to the voting child unchanged, so that child sees button 1 with shift 0 and
	''' opens its own assistant.
	''' </summary>
	Private Sub DoAssistant(ByVal nButton As Short, _
							ByVal nShift As Short, _
							ByVal sStrategyID As String, _
							ByVal sBlockID As String, _
							ByVal oDP As EldeLin.CNSDPBase, _
							ByVal oResult As EldeLin.CVotingResultBase, _
							ByVal oSignals As EldeLin.CVotingSignalsBase, _
							ByRef tSettings As EldeLin.TypeAnalyzeSettings, _
							ByVal nPeriodicity As EldeLin.enuPeriodicity, _
							ByVal nCompression As Short, _
							ByVal lRec As Integer, _
							ByVal sStrategyPath As String)
		Dim oVote As CStrategyBlockBase
		oVote = moVote
		oVote.ClickVote(nButton, _
						nShift, _
						sStrategyID, _
						sBlockID, _
						oDP, _
						oResult, _
						oSignals, _
						tSettings, _
						Nothing, _
						nPeriodicity, _
						nCompression, _
						lRec, _
						sStrategyPath)
	End Sub

	Private Sub DoVoteProbe(ByVal oSignals As EldeLin.CVotingSignalsBase, _
							ByVal dBTEndDate As Date, _
							ByVal oDP As EldeLin.CNSDPBase, _
							ByVal oSymbol As EldeLin.INSSymbol, _
							ByVal nRec As Integer)
		' Valid records are 0 through NumRec - 1. With NumRec = 100, record 99 is probed, record
		' 100 or -1 returns silently, and with NumRec = 0 every request returns.
		If (nRec > (oDP.NumRec - 1)) Or (nRec < 0) Then
			Exit Sub
		End If

		Dim ofrmVoteProbe As frmBlockClassicARM2R2Probe
		Dim oVoteProbe As ctlBlockVotingProbe
		Dim oARM2R2Probe As ctlBlockARM2R2Probe
		Dim oLongShort As OSUtility.modSignals.enuSigSign

		' The probe form is built around the two probe controls, which the children's setup calls
		' then fill.
		ofrmVoteProbe = New frmBlockClassicARM2R2Probe(oVoteProbe, oARM2R2Probe)
		' The voting probe is set up first, then the ARM2R2 probe. Both use the same record and
		' receive the same oLongShort variable, so the two panels describe one bar.
		CType(moVote, CBlockVoting).SetupVoteProbe(oVoteProbe, _
												   oSignals, _
												   oDP, _
												   nRec, _
												   oLongShort)
		CType(moARM2R2, CBlockARM2R2).SetupVoteProbe(oARM2R2Probe, _
													oDP, _
													dBTEndDate, _
													oSignals, _
													oSymbol, _
													nRec, _
													oLongShort)
		' Modal, so this call blocks until the probe window closes. The form is disposed afterwards.
		ofrmVoteProbe.ShowDialog()
		ofrmVoteProbe.Dispose()
	End Sub
End Class
