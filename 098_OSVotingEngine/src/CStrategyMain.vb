Imports System
Imports System.IO
Imports System.Collections
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Xml
Imports dao
Imports System.Text
Imports EldeLin
Imports OSUtility
Imports OSVBA
Imports OSIndi

Public Class CStrategyMain
	Inherits CStrategyBlockBase
	Implements IDisposable

	''' <summary>
	''' Keyed and valued by the same CPeriod, sorted by the CPeriod comparer given in SetTimeFrames;
	''' ContainsHigherTimeFrameOnLeftSide treats positions in this list as timeframe steps, so its
	''' order matters. Both lists stay Nothing until SetTimeFrames runs.
	''' </summary>
	Private mcolAllTimeframes As SortedList		'The data structures needed for determining which timeframes we are going to use
	''' <summary>
	''' Subset of mcolAllTimeframes filled only by EnableTimeframe, emptied by
	''' ClearEnabledTimeframes and recreated empty by every SetTimeFrames call.
	''' </summary>
	Private mcolEnabledTimeframes As SortedList		' to test the trading systems

	''' <summary>
	''' Set through AllTimeframes or copied from the edit form by SaveStrategy, and handed to the
	''' edit and vote-probe forms.
	''' </summary>
	Private mbAllTimeFrames As Boolean	'determines if running analysis over all timeframes

	''' <summary>
	''' Created by LoadSettings; most members dereference it without a Nothing check, so they need a
	''' loaded strategy.
	''' </summary>
	Private moTree As CVotingTree		'Encapsulates hierarchical tree of this strategy
	''' <summary>
	''' Recomputed by DetermineRank after every load and save; Analyze lets ranks of 1 or less run
	''' without the goSecurity check.
	''' </summary>
	Private mnRank As Integer			'A measure of how complex this strategy is

	''' <summary>
	''' Main results store, created in LoadSettings or InitializeResultsDB only while goDBResults is
	''' set; block results for plotting, clicks and analysis are fetched from it by block UniqueID
	''' and symbol identity.
	''' </summary>
	Private moResultsMgr As OSDataStoreAPI.CResultsMgr
	''' <summary>
	''' Second results store, created only when both goDBResults and goDBResultsDSS are set; every
	''' delete, reset and release call touches it before the main store.
	''' </summary>
	Private moResultsMgrDSS As OSDataStoreAPI.CResultsMgr

	''' <summary>
	''' Both paths are captured in LoadSettings; msProfilePath is reused later when blocks are
	''' reloaded after a cancelled edit or a rename.
	''' </summary>
	Private msStrategyPath As String
	Private msProfilePath As String

	''' <summary>
	''' Written to the strategy INI by SaveStrategyInfo; a change made in the edit form marks the
	''' strategy for recompilation in SaveStrategy.
	''' </summary>
	Private mbDynamicOptimization As Boolean
	''' <summary>
	''' Loaded from the INI Notes item in LoadSettings and written back by SaveStrategyInfo; a
	''' change in the edit form also marks the strategy for recompilation.
	''' </summary>
	Private msNotes As String

	''' <summary>
	''' Section and item names of the strategy INI, shared between the writer SaveStrategyInfo and
	''' the readers HasStrategyInfo and GetStrategyInfo, so changing a name makes existing files
	''' read back as defaults.
	''' </summary>
	Friend Shared INI_SECTION_STRATEGY_INFO As String = "Global Strategy Info"
	Private Shared INI_ITEM_MECHANICAL_EXITS As String = "Mechanical Exits"
	Private Shared INI_ITEM_NON_OPTIMIZED As String = "Non Optimized"
	Private Shared INI_ITEM_DYN_OPTIMIZED As String = "Dyn Optimized"
	Private Shared INI_ITEM_USES_OPTIONS As String = "Uses Options"
	Friend Shared INI_ITEM_NOTES As String = "Notes"

#Region " Methods required to be always public because of the interface... "

	''' <summary>
	''' Deletes one symbol's stored results: the second store is cleared first whenever it exists,
	''' but if the main store is Nothing the method returns before any tree block is told, so
	''' block-level results are removed only when the main store is present.
	''' </summary>
	Public Overrides Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, _
				ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)

			If moResultsMgr Is Nothing Then
				Exit Sub
			End If

			moResultsMgr.DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)

			' GetStrategies returns a SortedList of the tree's blocks; each one deletes its own
			' results for the same symbol identity.
			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).DeleteSymbolResults(sSymbol, sCountry, sExchange, nSymbolType)
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Same ordering as DeleteSymbolResults: second store, then main store, then every tree block,
	''' with an early return when the main store is Nothing.
	''' </summary>
	Public Overrides Sub DeleteResultsNotInFL(ByVal sProfilePath As String)
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.DeleteResultsNotInFL(sProfilePath, "")

			If moResultsMgr Is Nothing Then
				Exit Sub
			End If

			moResultsMgr.DeleteResultsNotInFL(sProfilePath, "")

			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).DeleteResultsNotInFL(sProfilePath)
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Forwards the keep filter and static-list flag unchanged to both stores and every block, in
	''' the same order and with the same early return as the other delete methods.
	''' </summary>
	Public Overrides Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, "", sKeepFilter, bStaticList)

			If moResultsMgr Is Nothing Then
				Exit Sub
			End If

			moResultsMgr.DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, "", sKeepFilter, bStaticList)

			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).DeleteResultsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Disposes the stores without setting the fields to Nothing, so AcquireResultsDatabase can
	''' later call Initialize on the same instances; tree blocks release their own databases only
	''' when the main store exists.
	''' </summary>
	Public Overrides Sub ReleaseResultsDatabase()
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Dispose()

			If moResultsMgr Is Nothing Then
				Exit Sub
			End If

			moResultsMgr.Dispose()

			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).ReleaseResultsDatabase()
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Re-initializes the existing store objects against sResultsDB rather than creating new ones,
	''' so it pairs with ReleaseResultsDatabase and does nothing for a store that was never created;
	''' the second store is initialized only while goDBResultsDSS is set.
	''' </summary>
	Public Overrides Sub AcquireResultsDatabase(ByVal sResultsDB As String)
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgrDSS Is Nothing Then
				If Not goDBResultsDSS Is Nothing Then moResultsMgrDSS.Initialize(sResultsDB, msUniqueID, goDBResultsDSS)
			End If

			If moResultsMgr Is Nothing Then
				Exit Sub
			End If

			moResultsMgr.Initialize(sResultsDB, msUniqueID, goDBResults)

			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).AcquireResultsDatabase(sResultsDB)
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Unlike the delete methods, this keeps going when the main store is Nothing, so every tree
	''' block still resets its cache.
	''' </summary>
	Public Overrides Sub ResetCache()
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgr Is Nothing Then moResultsMgr.ResetCache()
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.ResetCache()

			With moTree.GetStrategies
				For nIndex = 0 To .Count - 1
					CType(.GetByIndex(nIndex), CStrategyBlockBase).ResetCache()
				Next
			End With
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Linear scan of all known timeframes for the matching periodicity and compression; the first
	''' match is added keyed by itself, an already enabled period is left alone, and an unknown pair
	''' is silently ignored.
	''' </summary>
	Friend Sub EnableTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
		Dim oPeriod As CPeriod

		For Each oPeriod In mcolAllTimeframes.Values
			If oPeriod.Periodicity = nPeriodicity And oPeriod.Compression = nCompression Then
				If Not mcolEnabledTimeframes.Contains(oPeriod) Then mcolEnabledTimeframes.Add(oPeriod, oPeriod)

				Exit Sub
			End If
		Next
	End Sub

	Public ReadOnly Property StrategyPath() As String
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				StrategyPath = msStrategyPath
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Index positions used by GetEnabledTimeframe follow the sort order of mcolEnabledTimeframes,
	''' not the order in which EnableTimeframe was called.
	''' </summary>
	Friend Function NumEnabledTimeframes() As Integer
		NumEnabledTimeframes = mcolEnabledTimeframes.Count
	End Function

	Friend Sub ClearEnabledTimeframes()
		mcolEnabledTimeframes.Clear()
	End Sub

	Friend Function GetEnabledTimeframe(ByVal nIndex As Integer) As CPeriod
		GetEnabledTimeframe = mcolEnabledTimeframes.GetByIndex(nIndex)
	End Function

	Friend Property AllTimeframes() As Boolean
		Get
			AllTimeframes = mbAllTimeFrames
		End Get
		Set(ByVal bValue As Boolean)
			mbAllTimeFrames = bValue
		End Set
	End Property

	Friend Property DynamicOptimization() As Boolean
		Get
			DynamicOptimization = mbDynamicOptimization
		End Get
		Set(ByVal bValue As Boolean)
			mbDynamicOptimization = bValue
		End Set
	End Property

	Friend Property Notes() As String
		Get
			Notes = msNotes
		End Get
		Set(ByVal value As String)
			msNotes = value
		End Set
	End Property

	''' <summary>
	''' Reads msSetup straight from the voting tree; SaveStrategy writes it from the edit form
	''' before saving the tree.
	''' </summary>
	Public Overrides ReadOnly Property Setup() As String
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				Setup = moTree.msSetup
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property ChartTemplate() As String
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				ChartTemplate = moTree.msTemplate
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Returns True on the first enabled period matching both periodicity and compression, False
	''' when none match or no timeframe is enabled.
	''' </summary>
	Friend Function TimeframeEnabled(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
		Dim oPeriod As CPeriod

		For Each oPeriod In mcolEnabledTimeframes.Values
			If oPeriod.Periodicity = nPeriodicity And oPeriod.Compression = nCompression Then
				TimeframeEnabled = True

				Exit Function
			End If
		Next

		TimeframeEnabled = False
	End Function

	''' <summary>
	''' Optionally rewrites the scripts of every GA-signals, scoring, consensus and filter block,
	''' compiles the strategies project for sStrategy stamped with SettingsDate rounded to seconds,
	''' retries after removing scripts named in the errors, and finally lets every NSP-based block
	''' in the tree compile itself. Returns False after showing the errors when compilation still
	''' fails; the caught-exception path also ends with the default False.
	''' </summary>
	Public Function CompileStrategy(ByVal sStrategy As String, _
			ByVal bSaveScripts As Boolean, ByVal bForce As Boolean) As Boolean
		Dim lRetry As Integer
		Dim sErrors As String
		Dim bCompiled As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			' Get the other strategy block instances in the tree to compile their source code.
			' Some of them cannot be matched in the sub UpdateStrategyBlocks anymore since
			' those block's compile is already upto speed
			Dim alGASignalsBlocks As List(Of CBlockGASignals) = GetGASignalsBlocks()
			Dim alScoringBlocks As List(Of CBlockScoring)
			Dim alConsensusBlocks As List(Of CBlockConsensus) = GetConsensusBlocks()

			alScoringBlocks = GetScoringBlocks()

			Dim alFilterBlocks As List(Of CBlockFilter) = GetFilterBlocks()

			If bSaveScripts Then
				' Update the source scripts
				For Each oGASignals As CBlockGASignals In alGASignalsBlocks
					oGASignals.SaveScripts(sStrategy)
				Next

				For Each oScoring As CBlockScoring In alScoringBlocks
					oScoring.SaveScripts(sStrategy)
				Next

				For Each oConsensus As CBlockConsensus In alConsensusBlocks
					oConsensus.SaveScripts(sStrategy)
				Next

				For Each oFilter As CBlockFilter In alFilterBlocks
					oFilter.SaveScripts(sStrategy)
				Next
			End If

			' Compile
			bCompiled = CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, sStrategy, False, False, False, bForce, RoundDateToSeconds(SettingsDate), sErrors)
			' Try recover compile, if this fails, a message box lists the errors to the user
			If Not bCompiled Then
				' Recovery is tried only when GA-signals, scoring or consensus blocks exist;
				' filter blocks alone do not trigger it.
				If (alGASignalsBlocks.Count > 0) Or (alScoringBlocks.Count > 0) Or (alConsensusBlocks.Count > 0) Then
					Dim bAnyScriptsDeleted As Boolean
					Do
						' The non-short-circuit Or makes both delete calls run every time,
						' trade-plan scripts and stop scripts alike. The loop ends on success,
						' when neither call deleted anything, or after 10 retries; for example two
						' deletions followed by a clean compile end it on the third attempt.
						bAnyScriptsDeleted = CIDE.DeleteFailedScripts(CIDE.GetFailedFileVBAErrorMsg(sErrors), enumVBAScriptType.enuTradePlans, sStrategy) Or _
							CIDE.DeleteFailedScripts(CIDE.GetFailedFileVBAErrorMsg(sErrors), enumVBAScriptType.enuStop, sStrategy)
						lRetry = lRetry + 1
						' Retries pass False for the force flag, unlike the first compile, which
						' passes bForce.
						bCompiled = CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, sStrategy, False, False, False, False, RoundDateToSeconds(SettingsDate), sErrors)
					Loop Until bCompiled Or (bAnyScriptsDeleted = False) Or (lRetry >= 10)
				End If
				If Not bCompiled Then
					MsgBox(TL("Compile error: ") & vbCrLf & sErrors, MsgBoxStyle.Exclamation, TL("Compile errors in strategy: '%1'", sStrategy))
					CompileStrategy = False

					Exit Function
				End If
			End If

			' Runs only after the project compiled, so NSP blocks compile against the current
			' scripts.
			CompileStrategyTree(moTree)

			CompileStrategy = True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Pre-order walk; a node without a block ends its branch, so blocks below it are not compiled.
	''' </summary>
	Private Sub CompileStrategyTree(ByVal oTree As CVotingTree)
		Dim nIndex As Integer

		If oTree.moBlock Is Nothing Then Exit Sub

		If TypeOf oTree.moBlock Is CBlockNSPBase Then CType(oTree.moBlock, CBlockNSPBase).CompileStrategy()

		For nIndex = 0 To oTree.maoTree.Length - 1
			CompileStrategyTree(oTree.maoTree(nIndex))
		Next
	End Sub

	Friend Shared Function HasStrategyInfo(ByVal oIni As CIni) As Boolean
		HasStrategyInfo = CType(oIni.IsExistSection(INI_SECTION_STRATEGY_INFO), Boolean)
	End Function

	''' <summary>
	''' Returns False and leaves all four ByRef flags untouched when the section is missing; a
	''' missing item inside an existing section reads as False.
	''' </summary>
	Friend Shared Function GetStrategyInfo(ByVal oIni As CIni, ByRef bMechanicalExits As Boolean, ByRef bNonOptimized As Boolean, ByRef bDynOptimized As Boolean, ByRef bUsesOptions As Boolean) As Boolean
		If Not HasStrategyInfo(oIni) Then Return False

		bMechanicalExits = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_MECHANICAL_EXITS, False)
		bNonOptimized = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NON_OPTIMIZED, False)
		bDynOptimized = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_DYN_OPTIMIZED, False)
		bUsesOptions = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_USES_OPTIONS, False)

		Return True
	End Function

	Friend Function GetStopsBlock() As CBlockStops
		Return GetStopsBlock(moTree)
	End Function

	''' <summary>
	''' Looks only at the direct children of oTree, from last to first, and then at oTree itself; it
	''' does not descend. With children A, Stops1, B, Stops2 it returns Stops2.
	''' </summary>
	Private Function GetStopsBlock(ByVal oTree As CVotingTree) As CBlockStops
		Dim oStop As CBlockStops
		Dim nIndex As Integer

		For nIndex = oTree.maoTree.Length - 1 To 0 Step -1
			If TypeOf oTree.maoTree(nIndex).moBlock Is CBlockStops Then
				GetStopsBlock = CType(oTree.maoTree(nIndex).moBlock, CBlockStops)

				Exit Function
			End If
		Next

		If TypeOf oTree.moBlock Is CBlockStops Then
			oStop = CType(oTree.moBlock, CBlockStops)
		Else
			oStop = Nothing
		End If

		GetStopsBlock = oStop
	End Function

	Public Function GetTradePlansBlock() As CBlockTradePlans
		Dim sNativeMessage As String = String.Empty

		Try
			GetTradePlansBlock = GetTradePlansBlock(moTree)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Same shape as the stops lookup: direct children last to first, then the node itself, Nothing
	''' when neither holds a trade-plans block.
	''' </summary>
	Private Function GetTradePlansBlock(ByVal oTree As CVotingTree) As CBlockTradePlans
		Dim nIndex As Integer

		For nIndex = oTree.maoTree.Length - 1 To 0 Step -1
			If TypeOf oTree.maoTree(nIndex).moBlock Is CBlockTradePlans Then
				GetTradePlansBlock = CType(oTree.maoTree(nIndex).moBlock, CBlockTradePlans)

				Exit Function
			End If
		Next

		If TypeOf oTree.moBlock Is CBlockTradePlans Then
			GetTradePlansBlock = CType(oTree.moBlock, CBlockTradePlans)
		Else
			GetTradePlansBlock = Nothing
		End If
	End Function

	''' <summary>
	''' Uses the shared GA collector, which stops descending at the first GA-signals block on each
	''' branch, so a GA block nested under another is not reset here; ResetGAData walks the whole
	''' tree instead.
	''' </summary>
	Public Sub ResetGA()
		Dim sNativeMessage As String = String.Empty
		Dim oGASignalsBlock As CBlockGASignals
		Dim alGASignalsBlocks As List(Of CBlockGASignals)

		Try
			alGASignalsBlocks = Nothing
			If Me.GetGASignalsBlocks(moTree, alGASignalsBlocks) <= 0 Then Exit Sub

			For Each oGASignalsBlock In alGASignalsBlocks
				oGASignalsBlock.ResetGAData()
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Never returns Nothing on the normal path: an empty tree yields a new empty list.
	''' </summary>
	Public Function GetStrategyBlocks() As List(Of CStrategyBlockBase)
		Dim alStrategyBlocks As List(Of CStrategyBlockBase)
		Dim sNativeMessage As String = String.Empty

		Try
			alStrategyBlocks = Nothing
			If Me.GetStrategyBlocks(moTree, alStrategyBlocks) > 0 Then Return alStrategyBlocks

			Return New List(Of CStrategyBlockBase)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Adds the node's block and then recurses, but only while the node holds a strategy block, so
	''' an empty node ends its branch. The return value is the total list count, including entries
	''' the caller already had: a list arriving with 2 items plus 3 new blocks returns 5.
	''' </summary>
	Friend Shared Function GetStrategyBlocks(ByVal oTree As CVotingTree, _
			ByRef oListBlocks As List(Of CStrategyBlockBase)) As Integer
		Dim nIndex As Integer
		Dim lCount As Integer

		If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CStrategyBlockBase Then
			If oListBlocks Is Nothing Then
				oListBlocks = New List(Of CStrategyBlockBase)
			End If

			oListBlocks.Add(oTree.moBlock)

			For nIndex = 0 To oTree.maoTree.Length - 1
				lCount = lCount + GetStrategyBlocks(oTree.maoTree(nIndex), oListBlocks)
			Next
		End If

		If oListBlocks Is Nothing Then Return 0

		Return oListBlocks.Count
	End Function

	Public Function GetGASignalsBlocks() As List(Of CBlockGASignals)
		Dim alGABlocks As List(Of CBlockGASignals)
		Dim sNativeMessage As String = String.Empty

		Try
			alGABlocks = Nothing
			If Me.GetGASignalsBlocks(moTree, alGABlocks) > 0 Then Return alGABlocks

			Return New List(Of CBlockGASignals)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Pre-order search where a GA-signals node is added and its subtree is skipped; other nodes,
	''' even empty ones, pass the search on to every child. The result counts blocks found in this
	''' call only, so a root with two GA children returns 2 whatever the list held before.
	''' </summary>
	Friend Shared Function GetGASignalsBlocks(ByVal oTree As CVotingTree, _
			ByRef oListGABlocks As List(Of CBlockGASignals)) As Integer
		Dim nIndex As Integer

		If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockGASignals Then
			If oListGABlocks Is Nothing Then
				oListGABlocks = New List(Of CBlockGASignals)
			End If

			oListGABlocks.Add(oTree.moBlock)

			GetGASignalsBlocks = 1
		Else
			For nIndex = 0 To oTree.maoTree.Length - 1
				GetGASignalsBlocks = GetGASignalsBlocks + GetGASignalsBlocks(oTree.maoTree(nIndex), oListGABlocks)
			Next
		End If
	End Function

	Public Function GetScoringBlocks() As List(Of CBlockScoring)
		Dim alScoringBlocks As List(Of CBlockScoring)
		Dim sNativeMessage As String = String.Empty

		Try
			alScoringBlocks = Nothing
			If Me.GetScoringBlocks(moTree, alScoringBlocks) > 0 Then Return alScoringBlocks

			Return New List(Of CBlockScoring)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

    ''' <summary>
    ''' Same search as the GA collector but for scoring blocks: a match stops descent on that branch
    ''' and the return counts only this call's finds.
    ''' </summary>
    Friend Shared Function GetScoringBlocks(ByVal oTree As CVotingTree, _
            ByRef oListGABlocks As List(Of CBlockScoring)) As Integer
        Dim nIndex As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockScoring Then
            If oListGABlocks Is Nothing Then
                oListGABlocks = New List(Of CBlockScoring)
            End If

            oListGABlocks.Add(oTree.moBlock)

            GetScoringBlocks = 1
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                GetScoringBlocks = GetScoringBlocks + GetScoringBlocks(oTree.maoTree(nIndex), oListGABlocks)
            Next
        End If
    End Function

	Public Function GetConsensusBlocks() As List(Of CBlockConsensus)
		Dim alConsensusBlocks As List(Of CBlockConsensus)
		Dim sNativeMessage As String = String.Empty

		Try
			alConsensusBlocks = Nothing
			If Me.GetConsensusBlocks(moTree, alConsensusBlocks) > 0 Then Return alConsensusBlocks

			Return New List(Of CBlockConsensus)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

    ''' <summary>
    ''' Same search for consensus blocks, stopping descent below each match.
    ''' </summary>
    Friend Shared Function GetConsensusBlocks(ByVal oTree As CVotingTree, _
            ByRef oListGABlocks As List(Of CBlockConsensus)) As Integer
        Dim nIndex As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockConsensus Then
            If oListGABlocks Is Nothing Then
                oListGABlocks = New List(Of CBlockConsensus)
            End If

            oListGABlocks.Add(oTree.moBlock)

            GetConsensusBlocks = 1
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                GetConsensusBlocks = GetConsensusBlocks + GetConsensusBlocks(oTree.maoTree(nIndex), oListGABlocks)
            Next
        End If
    End Function

    ''' <summary>
    ''' Depth-first, children left to right; returns the first consensus block met, checking a node
    ''' before its children.
    ''' </summary>
    Friend Shared Function GetConsensusBlock(ByVal oTree As CVotingTree) As CBlockConsensus
        Dim i As Integer
        Dim oConsensus As CBlockConsensus

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockConsensus Then
            Return CType(oTree.moBlock, CBlockConsensus)
        Else
            For i = 0 To oTree.maoTree.Length - 1
                oConsensus = GetConsensusBlock(oTree.maoTree(i))
                If Not oConsensus Is Nothing Then
                    Return oConsensus
                End If
            Next
        End If
        Return Nothing
    End Function

	''' <summary>
	''' Same first-match depth-first search as GetConsensusBlock, for scoring blocks.
	''' </summary>
	Friend Shared Function GetScoringBlock(ByVal oTree As CVotingTree) As CBlockScoring
		Dim i As Integer
		Dim oScoring As CBlockScoring

		If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockScoring Then
			Return CType(oTree.moBlock, CBlockScoring)
		Else
			For i = 0 To oTree.maoTree.Length - 1
				oScoring = GetScoringBlock(oTree.maoTree(i))
				If Not oScoring Is Nothing Then
					Return oScoring
				End If
			Next
		End If
		Return Nothing
	End Function

	Public Function GetFilterBlocks() As List(Of CBlockFilter)
		Dim alFilterBlocks As List(Of CBlockFilter)
		Dim sNativeMessage As String = String.Empty

		Try
			alFilterBlocks = Nothing
			If Me.GetFilterBlocks(moTree, alFilterBlocks) > 0 Then Return alFilterBlocks

			Return New List(Of CBlockFilter)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

    ''' <summary>
    ''' Same search for filter blocks, stopping descent below each match.
    ''' </summary>
    Friend Shared Function GetFilterBlocks(ByVal oTree As CVotingTree, _
            ByRef oListGABlocks As List(Of CBlockFilter)) As Integer
        Dim nIndex As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockFilter Then
            If oListGABlocks Is Nothing Then
                oListGABlocks = New List(Of CBlockFilter)
            End If

            oListGABlocks.Add(oTree.moBlock)

            GetFilterBlocks = 1
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                GetFilterBlocks = GetFilterBlocks + GetFilterBlocks(oTree.maoTree(nIndex), oListGABlocks)
            Next
        End If
    End Function
	
	Friend Function GetFulcrumBlock() As CBlockFulcrum
		Return GetFulcrumBlock(moTree)
	End Function

	''' <summary>
	''' Same shape as the stops lookup: direct children last to first, then the node itself, without
	''' descending further.
	''' </summary>
	Private Function GetFulcrumBlock(ByVal oTree As CVotingTree) As CBlockFulcrum
		Dim oFulcrum As CBlockFulcrum
		Dim nIndex As Integer

		For nIndex = oTree.maoTree.Length - 1 To 0 Step -1
			If TypeOf oTree.maoTree(nIndex).moBlock Is CBlockFulcrum Then
				GetFulcrumBlock = CType(oTree.maoTree(nIndex).moBlock, CBlockFulcrum)

				Exit Function
			End If
		Next

		If TypeOf oTree.moBlock Is CBlockFulcrum Then
			oFulcrum = CType(oTree.moBlock, CBlockFulcrum)
		Else
			oFulcrum = Nothing
		End If

		GetFulcrumBlock = oFulcrum
	End Function

    Public Function GetSystemsBlocks() As List(Of CBlockSystemTesting)
        Dim alSystemsBlocks As List(Of CBlockSystemTesting)
        Dim sNativeMessage As String = String.Empty

        Try
            alSystemsBlocks = Nothing
            If Me.GetSystemsBlocks(moTree, alSystemsBlocks) > 0 Then Return alSystemsBlocks

            Return New List(Of CBlockSystemTesting)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Same search for system-testing blocks, stopping descent below each match.
    ''' </summary>
    Friend Shared Function GetSystemsBlocks(ByVal oTree As CVotingTree, _
            ByRef oListSystemsBlocks As List(Of CBlockSystemTesting)) As Integer
        Dim nIndex As Integer

        If Not oTree.moBlock Is Nothing AndAlso TypeOf oTree.moBlock Is CBlockSystemTesting Then
            If oListSystemsBlocks Is Nothing Then
                oListSystemsBlocks = New List(Of CBlockSystemTesting)
            End If

            oListSystemsBlocks.Add(oTree.moBlock)

            GetSystemsBlocks = 1
        Else
            For nIndex = 0 To oTree.maoTree.Length - 1
                GetSystemsBlocks = GetSystemsBlocks + GetSystemsBlocks(oTree.maoTree(nIndex), oListSystemsBlocks)
            Next
        End If
    End Function
	
	Friend Function GetClassicOTVotingBlock() As CBlockClassicOTVoting
		Return GetClassicOTVotingBlock(moTree)
	End Function

	''' <summary>
	''' Depth-first, but children are tried from last to first, so in a tree holding two matches the
	''' one on the rightmost branch is returned.
	''' </summary>
	Private Function GetClassicOTVotingBlock(ByVal oTree As CVotingTree) As CBlockClassicOTVoting
		Dim nIndex As Integer

		If (Not oTree.moBlock Is Nothing) AndAlso TypeOf oTree.moBlock Is CBlockClassicOTVoting Then
			GetClassicOTVotingBlock = oTree.moBlock
		Else
			If (Not oTree.maoTree Is Nothing) Then
				For nIndex = oTree.maoTree.Length - 1 To 0 Step -1
					GetClassicOTVotingBlock = GetClassicOTVotingBlock(oTree.maoTree(nIndex))

					If Not GetClassicOTVotingBlock Is Nothing Then Exit Function
				Next
			End If

			GetClassicOTVotingBlock = Nothing
		End If
	End Function

	''' <summary>
	''' GetType is not dispatched through MyBase; it reports the runtime type, so the result is the
	''' full name of the actual object's class.
	''' </summary>
	Public Overrides Function Name() As String
		Dim sNativeMessage As String = String.Empty

		Try
			Name = MyBase.GetType.ToString
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	Public Overrides Function Description() As String
		Dim sNativeMessage As String = String.Empty

		Try
			Description = "Strategy connecting other strategy blocks."
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	Public Overrides Function LongDescription() As String
		Dim sNativeMessage As String = String.Empty

		Try
			LongDescription = "Strategy connecting other strategy blocks, thereby generating more complex strategies."
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

    ''' <summary>
    ''' Returns the first non-empty block symbol in the order of GetTreeCollection, or an empty
    ''' string when no tree is loaded or no block names a symbol.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim oChildTree As CVotingTree
            Dim i As Integer
            Dim oTrees As SortedList
            Dim sNativeMessage As String = String.Empty

            Try
                If moTree Is Nothing Then
                    Return ""
                End If
                oTrees = moTree.GetTreeCollection
                For i = 0 To oTrees.Count - 1
                    oChildTree = CType(oTrees.GetByIndex(i), CVotingTree)
                    If Not oChildTree.moBlock Is Nothing Then
                        If Len(oChildTree.moBlock.Symbol) > 0 Then
                            Return oChildTree.moBlock.Symbol
                        End If
                    End If
                Next

                Return ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The root has no timeframe shift, vote line, tracks or filters of its own; those belong to
    ''' the child blocks and their signals.
    ''' </summary>
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                Timeframe = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                AcceptsMultipleConnections = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                HasTracks = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                HasVote = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeMessage As String = String.Empty

            Try
                HasFilters = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
            End Try
        End Get
    End Property

	''' <summary>
	''' Full wins at once; otherwise ResumeTraining is returned if any block asked for it, else
	''' None. Example: children None, ResumeTraining, None give ResumeTraining; adding one Full
	''' child gives Full.
	''' </summary>
	Public Overrides ReadOnly Property Trainable() As enuAITrain
		Get
			Dim oChildTree As CVotingTree, nValue As enuAITrain, nIndex As Integer
			Dim oTrees As SortedList
			Dim sNativeMessage As String = String.Empty

			Try
				nValue = enuAITrain.enuAITrainNone
				oTrees = moTree.GetTreeCollection
				For nIndex = 0 To oTrees.Count - 1
					oChildTree = CType(oTrees.GetByIndex(nIndex), CVotingTree)
					If oChildTree.moBlock.Trainable = enuAITrain.enuAITrainFull Then
						Trainable = enuAITrain.enuAITrainFull

						Exit Property
					ElseIf oChildTree.moBlock.Trainable = enuAITrain.enuAITrainResumeTraining Then
						nValue = enuAITrain.enuAITrainResumeTraining
					End If
				Next

				Trainable = nValue
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property


	''' <summary>
	''' Only Full is propagated: blocks reporting ResumeTraining leave the result at None.
	''' </summary>
	Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
		Get
			Dim nValue As enuAITrain, nIndex As Integer
			Dim oTrees As SortedList
			Dim sNativeMessage As String = String.Empty

			Try
				nValue = enuAITrain.enuAITrainNone
				oTrees = moTree.GetTreeCollection
				For nIndex = 0 To oTrees.Count - 1
					If CType(oTrees.GetByIndex(nIndex), CVotingTree).moBlock.GloballyOptimizable = enuAITrain.enuAITrainFull Then
						GloballyOptimizable = enuAITrain.enuAITrainFull

						Exit Property
					End If
				Next

				GloballyOptimizable = nValue
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' The newest of the tree's own settings date and every block's SettingsDate, so any block
	''' change makes the strategy look newer; CompileStrategy stamps compilations with this value.
	''' </summary>
	Public Overrides ReadOnly Property SettingsDate() As Date
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				SettingsDate = GetMaxSettingsDate(moTree, moTree.mdSettingsDate)
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Loads only the tree layout from the _VotingTree table, not the blocks, and reads each
	''' block's General SettingsDate straight from its INI table through the given DAO database.
	''' </summary>
	Friend Shared Function GetSettingsDateFromDB(ByVal sStrategyPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database) As Date
		Dim oTree As New CVotingTree

		oTree.Load(sStrategyPath, "_VotingTree", sStrategyPassWord, oDB)
		Return GetMaxSettingsDateFromDB(oTree, sStrategyPath, sStrategyPassWord, oDB, oTree.mdSettingsDate)
	End Function

	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
		Dim sNativeMessage As String = String.Empty

		Try
			LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Order matters: old stores are disposed first, new stores are bound to the results path, the
	''' global indicator library is replaced, the tree layout is loaded from _VotingTree and then
	''' every block loads its own settings from the same file. Rank, dirty flag and notes are
	''' refreshed last, followed by cache resets.
	''' </summary>
	Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, _
			ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As OleDbConnection)
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgr Is Nothing Then moResultsMgr.Dispose()
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Dispose()

			msStrategyPath = sStrategyPath
			msProfilePath = sProfilePath

			goProcess.ProcessMajor = TL("Initializing results DB for %1", msUniqueID)

			If Not goDBResults Is Nothing Then
				moResultsMgr = New OSDataStoreAPI.CResultsMgr(sResultsPath, msUniqueID, goDBResults)
				' The second store is created only inside the main-store branch, so it never
				' exists without the main one.
				If Not goDBResultsDSS Is Nothing Then moResultsMgrDSS = New OSDataStoreAPI.CResultsMgr(sResultsPath, msUniqueID, goDBResultsDSS)
			End If

			goProcess.ProcessMajor = ""

			goIndiLib = New CIndicatorLib

			moTree = New CVotingTree
			moTree.Load(sStrategyPath, "_VotingTree", sStrategyPassWord, oDB)
			LoadSettingsTree(moTree, sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)

			' Rank is derived from the freshly loaded tree so the authorization checks in Analyze
			' and EditSettingsEx see the strategy as loaded.
			mnRank = moTree.DetermineRank
			mbDirty = False

			Dim oIni As New CIni(sStrategyPath, "INI", sStrategyPassWord)
			msNotes = oIni.LoadData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NOTES, "")
			oIni.Dispose()

			If Not goDBResults Is Nothing Then moResultsMgr.ResetCache()
			If Not goDBResultsDSS Is Nothing Then moResultsMgrDSS.ResetCache()

			goProcess.ProcessMajor = ""
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Saves the tree layout first, then each block's settings below non-empty nodes, then the
	''' strategy flags in the INI.
	''' </summary>
	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		Dim sNativeMessage As String = String.Empty

		Try
			moTree.Save(sPath, "_VotingTree")
			SaveSettingsTree(moTree, sPath, bReSave)
			SaveStrategyInfo(sPath)

			mnRank = moTree.DetermineRank
			mbDirty = False

			goProcess.ProcessMajor = ""
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Seeds mechanical exits and non-optimized as True and uses-options as False, then lets
	''' GetStrategyInfoFromTree AND or OR in every block's answer before writing the section.
	''' </summary>
	Private Sub SaveStrategyInfo(ByVal sStrategyPath As String)
		Dim oIni As CIni
		Dim bMechanicalExits As Boolean, bNonOptimized As Boolean
		Dim bUsesOptions As Boolean

		oIni = New CIni(sStrategyPath, "INI")
		bMechanicalExits = True
		bNonOptimized = True
		bUsesOptions = False
		GetStrategyInfoFromTree(moTree, bMechanicalExits, bNonOptimized, bUsesOptions)
		oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_MECHANICAL_EXITS, bMechanicalExits)
		oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NON_OPTIMIZED, bNonOptimized)
		oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_DYN_OPTIMIZED, mbDynamicOptimization)
		oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_USES_OPTIONS, bUsesOptions)
		oIni.SaveData(INI_SECTION_STRATEGY_INFO, INI_ITEM_NOTES, msNotes)
		oIni.Dispose()
	End Sub

	Public Overrides Function EditSettings(ByVal sProfileName As String, _
			ByVal sStrategyPath As String, _
			ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
		Dim bValue As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			bValue = EditSettingsEx(sProfileName, sStrategyPath, Nothing, delAddBlock)

			EditSettings = bValue
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

    ''' <summary>
    ''' Edits a clone of the tree in frmStrategyMain; a strategy above rank 1 without the advanced
    ''' authorization only gets a warning and is still opened. OK hands the form to SaveStrategy,
    ''' and a successful save marks global optimization as not performed in the profile INI. Returns
    ''' True only when SaveStrategy reported a recompile.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                        ByVal sStrategyPath As String, _
                        ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim bValue As Boolean
        Dim oFrm As frmStrategyMain
        Dim oTreeNew As CVotingTree, oTreeCopy As CVotingTree
        Dim oStrategies As SortedList
        Dim oStrategy As CStrategyBlockBase
        Dim sHint As String
		Dim sNativeMessage As String = String.Empty

        Try
            oFrm = New frmStrategyMain

            'Limit strategy editing if not authorized for A.T.
            If moTree.DetermineRank > 1 And Not goSecurity.AuthorizedRunAdvancedStrategies Then
                MsgBox(TL("This strategy uses features, which are part of the Strategy Builder. It seems you're not authorized for the Strategy Builder, and this strategy is therefore disabled!"), MsgBoxStyle.Exclamation, "Not Authorized")
            End If

            oTreeCopy = moTree.Clone()

            ' The hint tells the form which mode it runs in: plain editing, adding parameters when
            ' a parameter delegate is given, or adding blocks otherwise.
            If delAddParam Is Nothing AndAlso delAddBlock Is Nothing Then
                sHint = TL("Editing: %1", msUniqueID)
            ElseIf Not delAddParam Is Nothing Then
                sHint = TL("Adding Strategy Wizard Parameters: %1", msUniqueID)
            Else
                sHint = TL("Adding Strategy Maker Blocks: %1", msUniqueID)
            End If

            oFrm.InitEditMode(Me, sStrategyPath, _
                        msProfilePath, moResultsMgr.ResultsPath, _
                        oTreeCopy, sProfileName, _
                        msUniqueID, _
                        mcolAllTimeframes, mcolEnabledTimeframes, mbAllTimeFrames, moTree.msSetup, moTree.msTemplate, _
                        mbDynamicOptimization, msNotes, _
                        sHint, delAddParam, delAddBlock)

            bValue = False
            If oFrm.ShowDialog() = DialogResult.OK Then
                goMouse.Busy()
                bValue = SaveStrategy(oFrm, sStrategyPath, sProfileName, oTreeNew)

                If bValue Then goProfileIni.SaveData("Global Optimization", "Performed", False)
            Else
                ' On cancel every block of the current tree reloads its settings from the strategy
                ' file with an empty password, and any of the four script-based block kinds still
                ' marked dirty recompiles.
                goMouse.Busy()
                oStrategies = moTree.GetStrategies()
                For Each oStrategy In oStrategies.Values
                    oStrategy.LoadSettings(sStrategyPath, msProfilePath, moResultsMgr.ResultsPath, "")
                    If oStrategy.Dirty Then
                        If TypeOf oStrategy Is CBlockFilter Then
                            CType(oStrategy, CBlockFilter).Compile(msUniqueID, True)
                        ElseIf TypeOf oStrategy Is CBlockGASignals Then
                            CType(oStrategy, CBlockGASignals).Compile(msUniqueID, True)
                        ElseIf TypeOf oStrategy Is CBlockScoring Then
                            CType(oStrategy, CBlockScoring).Compile(msUniqueID, True)
                        ElseIf TypeOf oStrategy Is CBlockConsensus Then
                            CType(oStrategy, CBlockConsensus).Compile(msUniqueID, True)
                        End If
                    End If
                Next
            End If

            Call oFrm.Dispose()

            goProcess.ProcessMajor = ""
            goMouse.Done()

            EditSettingsEx = bValue
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
        End Try
    End Function

	''' <summary>
	''' Applies the edit form's result and returns True when the strategy must be treated as
	''' recompiled, which also rewrites the strategy INI and deletes the profile's orders for this
	''' strategy. The function value SaveStrategy is set to True at the start and never changed, so
	''' every "Or SaveStrategy" below sets the recompile flag.
	''' </summary>
	Friend Function SaveStrategy(ByVal oFrm As frmStrategyMain, ByVal sStrategyPath As String, ByVal sProfileName As String, ByRef oTreeNew As CVotingTree) As Boolean
		Dim oTreeOrig As CVotingTree
		Dim sStrategyPathNew As String, sStrategyNameOld As String
		Dim enuTimeFrames() As enuPeriodicity, nTimeFrames As Short, nCompression() As Short
		Dim bHasToBeRecompiled As Boolean, bOptimizationRecompiled As Boolean
		Dim oStrategies As SortedList
		Dim oStrategy As CStrategyBlockBase
		Dim bRefresh As Boolean

		SaveStrategy = True
		bHasToBeRecompiled = False
		oTreeOrig = moTree.Clone()
		mbAllTimeFrames = oFrm.AllTimeframes

		If mbDynamicOptimization <> oFrm.DynamicOptimization Then
			mbDynamicOptimization = oFrm.DynamicOptimization
			bHasToBeRecompiled = True
		End If

		Dim sStrategyPathOld As String = sStrategyPath
		Dim sStrategyName As String = Nothing
		oFrm.GetValues(oTreeNew, sStrategyPathNew, sStrategyName)

		If msNotes <> oFrm.Notes Then
			msNotes = oFrm.Notes

			bHasToBeRecompiled = True
		End If

		' Check for new Strategy name and file name
		If StrComp(sStrategyPathNew, sStrategyPath, CompareMethod.Text) <> 0 Then
			FileCopy(sStrategyPath, sStrategyPathNew)
			sStrategyPath = sStrategyPathNew
			bRefresh = True
		End If

		' Every dirty block gets the current timeframe arrays before saving, so its stored
		' settings match mcolAllTimeframes.
		GetTimeFrames(nTimeFrames, enuTimeFrames, nCompression)

		oStrategies = oTreeNew.GetStrategies

		'--- Recompile only if necessary
		Dim bIsCompiled As Boolean = False
		' Only dirty blocks are saved; a dirty block always sets the recompile flag, and a compile
		' runs only when at least one script-based block reported that SaveScripts changed
		' something.
		For Each oStrategy In oStrategies.Values
			If oStrategy.Dirty Then
				oStrategy.SetTimeFrames(nTimeFrames, enuTimeFrames, nCompression)
				oStrategy.SaveSettings(sStrategyPath, False)
				bHasToBeRecompiled = bHasToBeRecompiled Or SaveStrategy
				If TypeOf oStrategy Is CBlockFilter Then
					bIsCompiled = bIsCompiled Or CType(oStrategy, CBlockFilter).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockGASignals Then
					bIsCompiled = bIsCompiled Or CType(oStrategy, CBlockGASignals).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockScoring Then
					bIsCompiled = bIsCompiled Or CType(oStrategy, CBlockScoring).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockConsensus Then
					bIsCompiled = bIsCompiled Or CType(oStrategy, CBlockConsensus).SaveScripts(msUniqueID)
				End If
			End If
		Next
		If bIsCompiled Then
			Me.CompileStrategy(msUniqueID, False, True)
		End If
		'---

		bOptimizationRecompiled = (String.Compare(moTree.msSetup, oFrm.Setup, True) <> 0) OrElse _
			(String.Compare(moTree.msTemplate, oFrm.ChartTemplate, True) <> 0)
		If (oTreeNew.CompareTo(oTreeOrig) <> 0) OrElse (bOptimizationRecompiled) Then
			' A layout change deletes the settings of blocks no longer present and stamps a new
			' settings date, which NeedToOptimize later compares; a setup or template change alone
			' saves the tree without touching that date.
			If Not bOptimizationRecompiled Then
				CleanupSettings(oTreeOrig, oTreeNew, sStrategyPath)

				oTreeNew.mdSettingsDate = Now
			End If

			oTreeNew.msSetup = oFrm.Setup
			oTreeNew.msTemplate = oFrm.ChartTemplate

			oTreeNew.Save(sStrategyPath, "_VotingTree")

			bHasToBeRecompiled = bHasToBeRecompiled Or SaveStrategy
		End If

		mnRank = oTreeNew.DetermineRank

		moResultsMgr.ResetCache()
		If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.ResetCache()

		' After a rename the current tree reloads its blocks from the old file and recompiles
		' under the old file name, and moTree is not replaced; otherwise the edited tree becomes
		' the live one.
		If bRefresh Then
			sStrategyNameOld = IO.Path.GetFileNameWithoutExtension(sStrategyPathOld)
			oStrategies = moTree.GetStrategies
			For Each oStrategy In oStrategies.Values
				oStrategy.LoadSettings(sStrategyPathOld, msProfilePath, moResultsMgr.ResultsPath, "")

				'Save those blocks where code needs to be loaded
				If TypeOf oStrategy Is CBlockFilter Then
					CType(oStrategy, CBlockFilter).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockGASignals Then
					CType(oStrategy, CBlockGASignals).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockScoring Then
					CType(oStrategy, CBlockScoring).SaveScripts(msUniqueID)
				ElseIf TypeOf oStrategy Is CBlockConsensus Then
					CType(oStrategy, CBlockConsensus).SaveScripts(msUniqueID)
				End If
			Next
			CompileStrategy(sStrategyNameOld, False, True)
		Else
			moTree = oTreeNew
		End If

		If bHasToBeRecompiled Then
			SaveStrategyInfo(sStrategyPath)
			DeleteAllOrdersInternal(sProfileName)
		End If

		Return bHasToBeRecompiled
	End Function

	''' <summary>
	''' The orders helper is disposed in Finally so its database handle is released even when
	''' deletion throws.
	''' </summary>
	Private Sub DeleteAllOrdersInternal(ByVal sProfileName As String)
		Dim oOrders As New MiviVio.COrders(goDBResults)

		Try
			oOrders.DeleteAllOrders(sProfileName, msUniqueID)
		Finally
			oOrders.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Drops the table named after this strategy's UniqueID and the _VotingTree table from the file
	''' at sPath; each drop runs only if the table exists, and the connection is closed in Finally
	''' when it was created.
	''' </summary>
	Public Overrides Sub DeleteSettings(ByVal sPath As String)
		Dim oDB As CADOConnection = Nothing
		Dim sNativeMessage As String = String.Empty

		Try
			oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

			oDB.Open()
			If oDB.TableExists(msUniqueID) Then
				oDB.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
			End If
			If oDB.TableExists("_VotingTree") Then
				oDB.ExecuteNonQuery("DROP TABLE [_VotingTree]")
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		Finally
			If Not oDB Is Nothing Then
				oDB.Close()
				oDB.Dispose()
			End If
		End Try
	End Sub

	''' <summary>
	''' Rebuilds both timeframe lists, which empties the enabled list, fills the full list from the
	''' parallel arrays (a repeated periodicity and compression pair makes SortedList.Add throw),
	''' and then pushes the same arrays into every block of the tree.
	''' </summary>
	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
		Dim oPeriod As CPeriod
		Dim nTimeFrame As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			mcolAllTimeframes = New SortedList(New CPeriod, CInt(nNumPCs))
			mcolEnabledTimeframes = New SortedList

			For nTimeFrame = 0 To nNumPCs - 1
				oPeriod = CProfile.GetPeriod(anPeriodicity(nTimeFrame), anCompression(nTimeFrame))
				mcolAllTimeframes.Add(oPeriod, oPeriod)
			Next

			SetTimeFramesTree(moTree, nNumPCs, anPeriodicity, anCompression)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Each block fills its own SortedList, stored in colParam under the block's UniqueID; an
	''' existing entry with that key makes SortedList.Add throw.
	''' </summary>
	Public Overrides Sub GetParameterList(ByVal colParam As SortedList)
		Dim oParam As SortedList
		Dim oStrategy As CStrategyBlockBase
		Dim nIndex As Integer
		Dim colStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			colStrategies = moTree.GetStrategies
			For nIndex = 0 To colStrategies.Count - 1
				oStrategy = CType(colStrategies.GetByIndex(nIndex), CStrategyBlockBase)
				oParam = New SortedList
				oStrategy.GetParameterList(oParam)
				colParam.Add(oStrategy.UniqueID, oParam)
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Blocks with no entry under their UniqueID keep their parameters.
	''' </summary>
	Public Overrides Sub SetParameters(ByVal colParam As SortedList, ByVal bResetTraining As Boolean)
		Dim oStrategy As CStrategyBlockBase, sUniqueID As String
		Dim nIndex As Integer, colStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			colStrategies = moTree.GetStrategies
			For nIndex = 0 To colStrategies.Count - 1
				oStrategy = CType(colStrategies.GetByIndex(nIndex), CStrategyBlockBase)
				sUniqueID = oStrategy.UniqueID
				If colParam.Contains(sUniqueID) Then
					oStrategy.SetParameters(CType(colParam.Item(sUniqueID), SortedList), bResetTraining)
				End If
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Only GA-signals blocks with an entry in colParam are pruned; every other block is skipped.
	''' </summary>
	Public Overrides Sub PruneAI(ByVal colParam As SortedList)
		Dim oStrategy As CStrategyBlockBase
		Dim sUniqueID As String
		Dim nIndex As Integer
		Dim colStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			colStrategies = moTree.GetStrategies
			For nIndex = 0 To colStrategies.Count - 1
				oStrategy = CType(colStrategies.GetByIndex(nIndex), CStrategyBlockBase)
				If TypeOf oStrategy Is CBlockGASignals Then
					sUniqueID = oStrategy.UniqueID
					If colParam.Contains(sUniqueID) Then
						oStrategy.PruneAI(CType(colParam.Item(sUniqueID), SortedList))
					End If
				End If
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Nothing happens for an empty base strategy. For each position in asStrategy the block whose
	''' UniqueID equals asBaseUniqueID at that position receives the full arrays plus that position,
	''' and the strategy is then compiled with scripts saved and forced.
	''' </summary>
	Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
		Dim oStrategy As CStrategyBlockBase
		Dim nBlock As Integer, nIndex2 As Integer
		Dim colStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			If sBaseStrategy Is Nothing OrElse sBaseStrategy.Length = 0 Then Exit Sub

			colStrategies = moTree.GetStrategies
			For nBlock = 0 To asStrategy.Length - 1
				For nIndex2 = 0 To colStrategies.Count - 1
					oStrategy = CType(colStrategies.GetByIndex(nIndex2), CStrategyBlockBase)
					If String.Compare(oStrategy.UniqueID, asBaseUniqueID(nBlock)) = 0 Then
						oStrategy.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nBlock, bSaveSettings)

						Exit For
					End If
				Next
			Next

			CompileStrategy(sBaseStrategy, True, True)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' An empty id plots the whole tree; otherwise only the block with that id is plotted with its
	''' own result, and an unknown id does nothing.
	''' </summary>
	Public Overrides Sub Plot(ByVal sUniqueID As String, _
			ByVal sName As String, _
			ByVal oDP As CNSDPBase, _
			ByVal nPeriodicity As enuPeriodicity, _
			ByVal nCompression As Short, _
			ByVal nStartRec As Integer, _
			ByVal nNumRec As Integer, _
			ByVal oSymbol As INSSymbol, _
			ByVal oResult As CVotingResultBase, _
			ByVal oSignals As CVotingSignalsBase, _
			ByVal oPlot As CSystemPlotExBase, _
			ByVal oDisplaySettings As INSDisplaySettings, _
			ByRef tSettings As TypeAnalyzeSettings)
		Dim oTree As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			If sUniqueID.Length = 0 Then
				PlotTree(moTree, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)

				Exit Sub
			End If

			oTree = GetVotingTree(moTree, sUniqueID)
			If oTree Is Nothing Then Exit Sub

			oResult = moResultsMgr.GetResult(sUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
			oTree.moBlock.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Same dispatch as Plot: an empty id walks the whole tree, otherwise only the matching block
	''' reports stops, and an unknown id does nothing.
	''' </summary>
	Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
		Dim oTree As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			If sUniqueId.Length = 0 Then
				CurrentStopsTree(moTree, oDP, oSignals, oResult, tSettings, oStopInfo)

				Exit Sub
			End If

			oTree = GetVotingTree(moTree, sUniqueId)
			If oTree Is Nothing Then Exit Sub

			oResult = moResultsMgr.GetResult(sUniqueId, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
			oTree.moBlock.GetCurrentStops(sUniqueId, oDP, oSignals, oResult, tSettings, oStopInfo)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Plain left click forwards to the block named by sBlockID. Shift plus left click does the
	''' same unless goSecurity.OTXPS is set; with no block id it opens the vote-probe form on a
	''' clone of the tree with the strategy's own result. SortedList.Item returns Nothing for an
	''' unknown key, which ends the call quietly.
	''' </summary>
	Public Overrides Sub ClickVote(ByVal nButton As Short, _
			ByVal nShift As Short, _
			ByVal sStrategyID As String, _
			ByVal sBlockID As String, _
			ByVal oDP As CNSDPBase, _
			ByVal oResult As CVotingResultBase, _
			ByVal oSignals As CVotingSignalsBase, _
			ByRef tSettings As TypeAnalyzeSettings, _
			ByVal oSymbol As INSSymbol, _
			ByVal nPeriodicity As enuPeriodicity, _
			ByVal nCompression As Short, _
			ByVal lRec As Integer, ByVal sStrategyPath As String)
		Dim oStrategy As CStrategyBlockBase
		Dim oFrm As frmStrategyMain
		Dim oTree As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			oFrm = New frmStrategyMain

			If nButton = 1 And nShift = 0 Then
				If sBlockID <> "" Then
					oStrategy = CType(moTree.GetStrategies.Item(sBlockID), CStrategyBlockBase)
					If oStrategy Is Nothing Then Exit Sub

					' The acquired result will be disposed with closing of parent form
					oResult = moResultsMgr.GetResult(oStrategy.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
					oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
				End If
			ElseIf nButton = 1 And nShift = 1 Then
				If Not goSecurity.OTXPS Then
					If sBlockID <> "" Then
						oStrategy = CType(moTree.GetStrategies.Item(sBlockID), CStrategyBlockBase)
						If oStrategy Is Nothing Then Exit Sub

						' The acquired result will be disposed with closing of parent form
						oResult = moResultsMgr.GetResult(oStrategy.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
						oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
					Else
						oTree = moTree.Clone
						oResult = moResultsMgr.GetResult(sStrategyID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
						oFrm.InitVoteProbeMode(sStrategyPath, _
								   msProfilePath, _
								   moResultsMgr.ResultsPath, _
								   oTree, _
								   "", _
								   msUniqueID, _
								   mcolAllTimeframes, mcolEnabledTimeframes, mbAllTimeFrames, mbDynamicOptimization, _
								   TL("Vote Probe: %1", msUniqueID), _
								   oDP, oSignals, oSymbol, oResult, lRec, tSettings)
						oFrm.ShowDialog()
						oFrm.Dispose()
					End If
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' The result is looked up by the identity carried in oSignals rather than by sUniqueID; an
	''' empty id, unknown block or missing result ends the call.
	''' </summary>
	Public Overrides Sub ClickTrack(ByVal nButton As Short, _
			ByVal nShift As Short, _
			ByVal sUniqueID As String, _
			ByVal oDP As CNSDPBase, _
			ByVal oResult As CVotingResultBase, _
			ByVal oSignals As CVotingSignalsBase, _
			ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, _
			ByVal sName As String, _
			ByVal nType As enuTrackType)
		Dim oTree As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			If sUniqueID.Length = 0 Then Exit Sub

			oTree = GetVotingTree(moTree, sUniqueID)
			If oTree Is Nothing Then Exit Sub

			oResult = moResultsMgr.GetResult(oSignals.UniqueID, oSignals.Symbol, oSignals.Country, oSignals.Exchange, oSignals.SymbolType)
			If oResult Is Nothing Then Exit Sub

			oTree.moBlock.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' An empty id returns Nothing without touching bValidParams; an unknown block or missing
	''' result sets it to False before returning Nothing.
	''' </summary>
	Public Overrides Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, _
		ByVal sName As String, _
		ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
		ByVal oResult As CVotingResultBase, _
		ByVal oSignals As CVotingSignalsBase, _
		ByVal bSystem As Boolean, _
		ByRef tSettings As TypeAnalyzeSettings, _
		ByRef bValidParams As Boolean) As Single()
		Dim oTree As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			If sUniqueId.Length = 0 Then
				Return Nothing
			End If

			oTree = GetVotingTree(moTree, sUniqueId)
			If oTree Is Nothing Then
				bValidParams = False
				Return Nothing
			End If

			oResult = moResultsMgr.GetResult(oSignals.UniqueID, oSignals.Symbol, oSignals.Country, oSignals.Exchange, oSignals.SymbolType)
			If oResult Is Nothing Then
				bValidParams = False
				Return Nothing
			End If

			Return oTree.moBlock.GetParametersOfRightClickedItem(sUniqueId, _
					  sName, _
					  nPeriodicity, nCompression, _
					  oResult, _
					  oSignals, _
					  bSystem, _
					  tSettings, _
					  bValidParams)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Top-level analysis entry: it produces placeholder N/A signals when there is no data on an
	''' analyze pass, no root block, or no authorization for a strategy above rank 1, and otherwise
	''' runs the tree analysis. On an analyze pass it then bumps the tick counter, and every order
	''' in the resulting signals is stamped with this strategy's UniqueID as its source.
	''' </summary>
	Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
			   ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
			   ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
			   ByVal bOptimize As Boolean, _
			   ByRef tSettings As TypeAnalyzeSettings, _
			   ByVal oSymbol As INSSymbol, _
			   ByVal oResult As CVotingResultBase, _
			   ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
		Dim oOrders As COrderStrategy(), lNumOrders As Integer
		Dim tParams As TypeAnalyzeParams, tPrevParams As TypeAnalyzeParams
		Dim bAuthorizedRunAdvancedStrategies As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			If tSettings.nPass = enuNeuralNetworkPass.enuAnalyze AndAlso oDP Is Nothing Then
				oSignals = New CVotingSignals("N/A", False, False, False, 0)
				Exit Sub
			End If

			' Optimization is forced on when NeedToOptimize decides the tree's settings date or
			' the force flag calls for it; it is never switched off here.
			If CStrategyBlockUtils.NeedToOptimize(tSettings, moTree.mdSettingsDate, tSettings.bForceFullOptimization) Then
				bOptimize = True
			End If

			'Limit strategy evaluation if not authorized for A.T.
			If mnRank <= 1 Then
				bAuthorizedRunAdvancedStrategies = True
			Else
				bAuthorizedRunAdvancedStrategies = goSecurity.AuthorizedRunAdvancedStrategies
			End If
			If IsNothing(moTree.moBlock) Or Not bAuthorizedRunAdvancedStrategies Then
				oSignals = New CVotingSignals("N/A", False, False, False, 0)
			Else
				'We don't need to check "HasVotingSystems" earlier, because they cannot signal anyways!

				tParams = New TypeAnalyzeParams(oDP, oSymbol, oResult, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings)
				' TypeAnalyzeParams is a structure, so this is an independent copy of the fields
				' that still shares the same referenced objects; AnalyzeTree restores the current
				' parameters from it after a symbol or timeframe switch.
				tPrevParams = tParams

				' The dynamic backtest path is used only when the strategy is optimized or has
				' non-mechanical exits, both floating and dynamic backtest are on, and the pass is
				' the analyze pass; every other case runs one plain tree analysis.
				If (NoOptimization() = False) OrElse (MechanicalExits() = False) Then
					If tSettings.bFloatingBacktest AndAlso tSettings.bDynamicBacktest Then
						If tSettings.nPass = enuNeuralNetworkPass.enuAnalyze OrElse tSettings.nPass = enuNeuralNetworkPass.enuAnalyze Then
							AnalyzeDynamicBacktest(moTree, tParams, tPrevParams, oSignals)
						Else
							AnalyzeTree(moTree, tParams, tPrevParams, oSignals)
						End If
					Else
						AnalyzeTree(moTree, tParams, tPrevParams, oSignals)
					End If
				Else
					AnalyzeTree(moTree, tParams, tPrevParams, oSignals)
				End If

				' Copies back settings the analysis changed, such as the backtest end date written
				' by AnalyzeDynamicBacktest.
				tSettings = tParams.tSettings
			End If

			If tSettings.nPass = enuNeuralNetworkPass.enuAnalyze Then
				oSignals.TickCount(nPeriodicity, nCompression) = oSignals.TickCount(nPeriodicity, nCompression) + 1
			End If

			'Add OrderDestination-GUID
			If Not oSignals Is Nothing Then lNumOrders = oSignals.GetOrders(nPeriodicity, nCompression, oOrders)
			If lNumOrders > 0 Then
				Dim oOrder As COrderStrategy

				For Each oOrder In oOrders
					oOrder.sSource = msUniqueID
				Next
			End If

			goProcess.ProcessMajor = ""
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' AND over every block starting from True, so one block without mechanical exits makes the
	''' strategy non-mechanical; without a tree the answer is True.
	''' </summary>
	Public Overrides Function MechanicalExits() As Boolean
		Dim bMechanicalExits As Boolean, bNonOptimized As Boolean
		Dim bUsesOptions As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			bMechanicalExits = True
			bNonOptimized = True
			bUsesOptions = True
			If Not moTree Is Nothing Then GetStrategyInfoFromTree(moTree, bMechanicalExits, bNonOptimized, bUsesOptions)
			MechanicalExits = bMechanicalExits
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' AND over every block starting from True: one optimized block makes the whole strategy count
	''' as optimized.
	''' </summary>
	Public Overrides Function NoOptimization() As Boolean
		Dim bMechanicalExits As Boolean, bNonOptimized As Boolean
		Dim bUsesOptions As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			bMechanicalExits = True
			bNonOptimized = True
			bUsesOptions = True
			If Not moTree Is Nothing Then GetStrategyInfoFromTree(moTree, bMechanicalExits, bNonOptimized, bUsesOptions)
			NoOptimization = bNonOptimized
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' OR over every block starting from False, so a single block using options is enough.
	''' </summary>
	Public Overrides Function UsesOptions() As Boolean
		Dim bMechanicalExits As Boolean, bNonOptimized As Boolean
		Dim bUsesOptions As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			bMechanicalExits = True
			bNonOptimized = True
			If Not moTree Is Nothing Then GetStrategyInfoFromTree(moTree, bMechanicalExits, bNonOptimized, bUsesOptions)
			UsesOptions = bUsesOptions
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	Public Overrides ReadOnly Property VBAScriptNotifyName() As String
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				VBAScriptNotifyName = Name()
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
		Get
			Dim sNativeMessage As String = String.Empty

			Try
				VBAScriptNotifyPriority = enumNotifyPriority.enuMedium
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
			End Try
		End Get
	End Property

	''' <summary>
	''' Each block of the tree gets the notification; blocks that do not use the script ignore it on
	''' their side.
	''' </summary>
	Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
		Dim oStrategyBlock As CStrategyBlockBase
		Dim oStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			oStrategies = moTree.GetStrategies
			For Each oStrategyBlock In oStrategies.Values
				oStrategyBlock.VBAScriptDeleted(nType, sProgID)
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
		Dim oStrategyBlock As CStrategyBlockBase
		Dim oStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			oStrategies = moTree.GetStrategies
			For Each oStrategyBlock In oStrategies.Values
				oStrategyBlock.VBAScriptChanged(anType, asProgID)
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	Public Overrides Sub VBAScriptChangedFinalCall()
		Dim oStrategyBlock As CStrategyBlockBase
		Dim oStrategies As SortedList
		Dim sNativeMessage As String = String.Empty

		Try
			oStrategies = moTree.GetStrategies
			For Each oStrategyBlock In oStrategies.Values
				oStrategyBlock.VBAScriptChangedFinalCall()
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

#End Region

#Region " Specific methods ... "

	''' <summary>
	''' Returns the live tree, not a clone, so changes made through it affect this strategy
	''' directly.
	''' </summary>
	Friend ReadOnly Property VotingTree() As CVotingTree
		Get
			Return moTree
		End Get
	End Property

	Public Sub ResetGAData()
		Dim sNativeMessage As String = String.Empty

		Try
			ResetGAData(moTree)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Visits every node below non-empty nodes, including GA blocks nested under other GA blocks,
	''' which ResetGA skips.
	''' </summary>
	Private Sub ResetGAData(ByVal oTree As CVotingTree)
		Dim nIndex As Integer

		If TypeOf oTree.moBlock Is CBlockGASignals Then CType(oTree.moBlock, CBlockGASignals).ResetGAData()

		If Not oTree.moBlock Is Nothing Then
			For nIndex = 0 To oTree.maoTree.Length - 1
				ResetGAData(oTree.maoTree(nIndex))
			Next
		End If
	End Sub

#End Region

	''' <summary>
	''' Splits the pipe-joined symbols from GetBlockSymbol. Example: a root with no symbol and
	''' children giving "AAA" and "|CCC" yields "|AAA||CCC", which becomes "|AAA|CCC", then
	''' "AAA|CCC", then the array AAA, CCC. Duplicates are kept; a tree without symbols gives an
	''' empty array.
	''' </summary>
	Public Function GetBlockSymbols() As String()
		Dim asSymbols() As String
		Dim sSymbols As String
		Dim sNativeMessage As String = String.Empty

		Try
			asSymbols = New String() {}

			sSymbols = GetBlockSymbol(moTree)
			If sSymbols.Length > 0 Then
				Do While sSymbols.IndexOf("||") >= 0
					sSymbols = sSymbols.Replace("||", "|")
				Loop
				If sSymbols.StartsWith("|") Then sSymbols = sSymbols.Substring(1)

				asSymbols = sSymbols.Split("|"c)
			End If

			GetBlockSymbols = asSymbols
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Filter, classic confirmation, GA-signals, scoring and consensus blocks report SymbolEx, all
	''' others Symbol. Children are appended with a leading pipe only when their text is non-empty,
	''' so an empty own symbol leaves a leading pipe for the caller to strip.
	''' </summary>
	Private Function GetBlockSymbol(ByVal oTree As CVotingTree) As String
		Dim sSymbol As String, nChild As Integer, sChild As String

		sSymbol = ""
		sChild = ""

		If oTree.moBlock Is Nothing Then
			GetBlockSymbol = ""
		Else
			If TypeOf oTree.moBlock Is CBlockFilter Then
				sSymbol = CType(oTree.moBlock, CBlockFilter).SymbolEx
			ElseIf TypeOf oTree.moBlock Is CBlockClassicConfirmation Then
				sSymbol = CType(oTree.moBlock, CBlockClassicConfirmation).SymbolEx
			ElseIf TypeOf oTree.moBlock Is CBlockGASignals Then
				sSymbol = CType(oTree.moBlock, CBlockGASignals).SymbolEx
			ElseIf TypeOf oTree.moBlock Is CBlockScoring Then
				sSymbol = CType(oTree.moBlock, CBlockScoring).SymbolEx
			ElseIf TypeOf oTree.moBlock Is CBlockConsensus Then
				sSymbol = CType(oTree.moBlock, CBlockConsensus).SymbolEx
			Else
				sSymbol = oTree.moBlock.Symbol
			End If

			For nChild = 0 To oTree.maoTree.Length - 1
				sChild = GetBlockSymbol(oTree.maoTree(nChild))
				If sChild.Length > 0 Then sSymbol = sSymbol & "|" & sChild
			Next

			GetBlockSymbol = sSymbol
		End If
	End Function

	Public Function HasAnalysisAcrossMultipleTimeframes() As Boolean
		Dim sNativeMessage As String = String.Empty

		Try
			HasAnalysisAcrossMultipleTimeframes = HasAnalysisAcrossMultipleTimeframes(moTree)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' True as soon as any node reports a non-zero timeframe (TimeframeEx for filter and classic
	''' confirmation blocks, Timeframe otherwise); a node without a block ends its branch.
	''' </summary>
	Private Function HasAnalysisAcrossMultipleTimeframes(ByVal oTree As CVotingTree) As Boolean
		Dim i As Integer

		If oTree.moBlock Is Nothing Then
			Return False
		End If

		If TypeOf oTree.moBlock Is CBlockFilter Then
			If CType(oTree.moBlock, CBlockFilter).TimeframeEx <> 0 Then
				Return True
			End If
		ElseIf TypeOf oTree.moBlock Is CBlockClassicConfirmation Then
			If CType(oTree.moBlock, CBlockClassicConfirmation).TimeframeEx <> 0 Then
				Return True
			End If
		Else
			If oTree.moBlock.Timeframe <> 0 Then
				Return True
			End If
		End If

		For i = 0 To oTree.maoTree.Length - 1
			If HasAnalysisAcrossMultipleTimeframes(oTree.maoTree(i)) Then
				Return True
			End If
		Next

		Return False
	End Function

	Private Sub LoadSettingsTree(ByVal oTree As CVotingTree, _
			ByVal sStrategyPath As String, _
			ByVal sProfilePath As String, _
			ByVal sResultsPath As String, _
			ByVal sStrategyPassWord As String)
		LoadSettingsTree(oTree, sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
	End Sub

	''' <summary>
	''' Pre-order load of every block's settings from the same strategy file; a node without a block
	''' ends its branch.
	''' </summary>
	Private Sub LoadSettingsTree(ByVal oTree As CVotingTree, _
			  ByVal sStrategyPath As String, _
			  ByVal sProfilePath As String, _
			  ByVal sResultsPath As String, _
			  ByVal sStrategyPassWord As String, _
			ByRef oDB As dao.Database, _
			ByRef oADOConn As OleDbConnection)
		Dim nIndex As Integer

		If oTree.moBlock Is Nothing Then Exit Sub

		oTree.moBlock.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
		For nIndex = 0 To oTree.maoTree.Length - 1
			LoadSettingsTree(oTree.maoTree(nIndex), sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
		Next
	End Sub

	''' <summary>
	''' Pre-order save of every block below non-empty nodes; callers save the tree layout
	''' separately.
	''' </summary>
	Public Sub SaveSettingsTree(ByVal oTree As CVotingTree, _
					   ByVal sPath As String, _
					   ByVal bResave As Boolean)
		Dim nIndex As Integer
		Dim sNativeMessage As String = String.Empty

		Try
			If oTree.moBlock Is Nothing Then Exit Sub

			oTree.moBlock.SaveSettings(sPath, bResave)
			For nIndex = 0 To oTree.maoTree.Length - 1
				SaveSettingsTree(oTree.maoTree(nIndex), sPath, bResave)
			Next
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Folds each block into the ByRef flags, AND for the first two and OR for options, and always
	''' visits children, even below a node without a block; the caller chooses the seeds.
	''' </summary>
	Private Sub GetStrategyInfoFromTree(ByVal oTree As CVotingTree, _
			ByRef bMechanicalExits As Boolean, _
			ByRef bNoOptimization As Boolean, _
			ByRef bUsesOptions As Boolean)
		Dim nIndex As Integer

		If Not oTree.moBlock Is Nothing Then
			bMechanicalExits = bMechanicalExits And oTree.moBlock.MechanicalExits
			bNoOptimization = bNoOptimization And oTree.moBlock.NoOptimization
			bUsesOptions = (bUsesOptions Or oTree.moBlock.UsesOptions)
		End If

		For nIndex = 0 To oTree.maoTree.Length - 1
			GetStrategyInfoFromTree(oTree.maoTree(nIndex), bMechanicalExits, bNoOptimization, bUsesOptions)
		Next
	End Sub

	Private Sub SetTimeFramesTree(ByVal oTree As CVotingTree, ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
		Dim nIndex As Integer

		If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then Exit Sub

		oTree.moBlock.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)

        For nIndex = 0 To oTree.maoTree.Length - 1
            SetTimeFramesTree(oTree.maoTree(nIndex), nNumPCs, anPeriodicity, anCompression)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the parallel arrays in the sort order of mcolAllTimeframes; with no timeframes
    ''' ReDim to -1 gives two empty arrays and the loop does not run.
    ''' </summary>
    Friend Sub GetTimeFrames(ByRef nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim oPeriod As CPeriod
        Dim i As Short

        nNumPCs = mcolAllTimeframes.Count
        ReDim anPeriodicity(nNumPCs - 1)
        ReDim anCompression(nNumPCs - 1)
        For i = 0 To (nNumPCs - 1)
            oPeriod = CType(mcolAllTimeframes.GetByIndex(i), CPeriod)
            anPeriodicity(i) = oPeriod.Periodicity
            anCompression(i) = oPeriod.Compression
        Next
    End Sub

	''' <summary>
	''' Reruns the tree analysis once for each new backtest end date falling within the last nLenFT
	''' bars and merges every run's signals into oSignals, reusing the previous result where its
	''' stored price snapshot still matches the data.
	''' </summary>
	Private Sub AnalyzeDynamicBacktest(ByVal oTree As CVotingTree, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByRef oSignals As CVotingSignalsBase)
		Dim oSignalsBT As CVotingSignalsBase = Nothing, dBTEndRegular As Date
		Dim dBTEndDynamicPrevious As Date = Date.MinValue
		Dim tParamsOrig As TypeAnalyzeParams = tParams
		Dim tPrevParamsOrig As TypeAnalyzeParams = tPrevParams
		Dim oDPOrig As COTDPBase = tParams.oDP
		Dim oDP As CDP, lNumRecs As Integer
		Dim dBTEndDynamic As Date = Date.MinValue, oPeriod As CPeriod
		Dim dLastBackTestDate As Date = Date.MinValue
		Dim dBTEndDate As Date = tParams.tSettings.dBTEndDate
		Dim nLastBacktestTrade As Integer = -1, nCount As Integer
		Dim alSignals() As Integer = Nothing, alScores() As Integer = Nothing
		Dim nStartIndex As Integer, nIndex As Integer
		Dim oTradePeriod As INSTradePeriodPC

		' A forced full optimization throws away any earlier signals; otherwise earlier signals
		' survive only if they carry a non-empty price snapshot and the current data is non-empty.
		If tParams.tSettings.bForceFullOptimization Then
			oSignals = Nothing
		ElseIf Not oSignals Is Nothing Then
			dLastBackTestDate = CType(oSignals, CVotingSignals).LastBackTestDate
			oDP = CType(CType(oSignals, CVotingSignals).DPLastBackTest, CDP)
			If oDP Is Nothing OrElse oDP.NumRec = 0 OrElse oDPOrig.NumRec = 0 Then
				oSignals = Nothing
			ElseIf oDPOrig.NumRec <> oDP.NumRec OrElse oDPOrig.Date(0) <> oDP.Date(0) OrElse oDPOrig.Date(oDPOrig.NumRec - 1) <> oDP.Date(oDP.NumRec - 1) Then
				oSignals.ConvertFilters(oDPOrig.Periodicity, oDPOrig.Compression, oDP, oDPOrig, False, False)
				oSignals.ConvertTracks(oDPOrig.Periodicity, oDPOrig.Compression, oDP, oDPOrig, False, False, 0, 0)
				oSignals.ConvertVoteLine(oDPOrig.Periodicity, oDPOrig.Compression, oDP, oDPOrig, tParams.oSymbol, tParams.tSettings.tCommissions, False, False, 0, 0)

				nCount = oSignals.VotedSignals(oDPOrig.Periodicity, oDPOrig.Compression, alScores, alSignals, Nothing, Nothing, Nothing)
				If nCount > 0 Then
					' Scans voted signals from newest to oldest. A signal with a non-zero
					' PureSigSign gives the restart index; a zero-sign entry whose score masked
					' with 496 is 0, 160, 176 or 496 is passed over, and any other value stops the
					' scan with no restart index.
					For nIndex = nCount - 1 To 0 Step -1
						If PureSigSign(alScores(nIndex)) <> 0 Then
							nLastBacktestTrade = alSignals(nIndex)
							Exit For
						Else
							Select Case (alScores(nIndex) And 496)
								Case 0, 160, 176, 496
									' Nothing
								Case Else
									Exit For
							End Select
						End If
					Next
				End If
			End If
		End If

		goProcess.ProcessIsDone = False
		Try
			' Only the last nLenFT bars are walked, one extra bar when nLenFT is 0. With 500 bars
			' and nLenFT 20 the loop covers indices 480 to 499; with nLenFT 0 it covers only 499.
			lNumRecs = oDPOrig.NumRec - tParams.tSettings.nLenFT
			' If length of full test is zero then we will change the direction every time on the last day.
			If tParams.tSettings.nLenFT = 0 Then lNumRecs = lNumRecs - 1
			If lNumRecs < 0 Then lNumRecs = 0

			For nStartIndex = lNumRecs To oDPOrig.NumRec - 1
				If goProcess.ProcessIsCanceled Then
					oSignals = Nothing
					Exit For
				End If

				' Bars before the configured backtest end date are skipped; for each later bar the
				' regular end date follows from the trade period and the update periodicity and
				' compression.
				If oDPOrig.Date(nStartIndex) >= dBTEndDate Then
					oTradePeriod = oDPOrig.TradePeriod(goProfile.MinPeriodicity, goProfile.MinCompression)
					dBTEndRegular = goProfile.CalculateBTEndDate(oTradePeriod, oDPOrig.Date(nStartIndex), tParams.tSettings.nUpdatePeriodicity, tParams.tSettings.nUpdateCompression, 0)

					' A rerun happens only when the end date lies after the first bar and differs
					' from the one computed for the previous bar, so consecutive bars sharing an
					' end date trigger one run. The first such date is remembered and written into
					' the settings after the loop.
					If dBTEndRegular > oDPOrig.Date(0) AndAlso dBTEndRegular <> dBTEndDynamicPrevious Then
						If dBTEndDynamic = Date.MinValue Then dBTEndDynamic = dBTEndRegular
						' End dates older than the last stored backtest are already covered by the
						' reused signals and are not rerun.
						If dBTEndRegular >= dLastBackTestDate Then
							' Each rerun starts from the original parameters, so symbol and
							' timeframe switches from the previous run do not leak into the next.
							tParams = tParamsOrig
							tPrevParams = tPrevParamsOrig

							tParams.tSettings.dBTEndDate = dBTEndRegular
							tParams.bOptimize = tParamsOrig.tSettings.bForceFullOptimization
							oPeriod = CProfile.GetPeriod(tParams.nPeriodicity, tParams.nCompression)
							If tParams.nPeriodicity < enuPeriodicity.enuPeriodDaily Then
								goProcess.ProcessMajor = TL("%1: %2 - Running analysis at %3...", tParams.oDP.Symbol, oPeriod.ShortDescriptionTL, tParams.tSettings.dBTEndDate.ToString)
							Else
								goProcess.ProcessMajor = TL("%1: Running analysis at %2...", tParams.oDP.Symbol, tParams.tSettings.dBTEndDate.ToShortDateString)
							End If

							AnalyzeTree(moTree, tParams, tPrevParams, oSignalsBT)
							' Carries back a force-full-optimization flag the analysis may have
							' cleared, so later reruns in this loop see it.
							tParamsOrig.tSettings.bForceFullOptimization = tParams.tSettings.bForceFullOptimization

							If oSignals Is Nothing Then
								oSignals = oSignalsBT
							Else
								' The stored restart index is honored only on the first merge and
								' only when it lies before the current bar; after that each merge
								' starts at the current bar.
								If nLastBacktestTrade >= 0 AndAlso nLastBacktestTrade < nStartIndex Then
									oSignals.Merge(oSignalsBT, nLastBacktestTrade, oDPOrig.NumRec - 1, True)
								Else
									oSignals.Merge(oSignalsBT, nStartIndex, oDPOrig.NumRec - 1, True)
								End If
								nLastBacktestTrade = -1
							End If

							'Here we save our DP which created the BT for the last time
							'to analyze the new filters efficiently for the next steps
							CType(oSignals, CVotingSignals).LastBackTestDate = dBTEndRegular
							' The price snapshot of the current data is stored in the signals so
							' the next call can compare bar count and dates against it; the
							' snapshot object is created once and then refreshed.
							If CType(oSignals, CVotingSignals).DPLastBackTest Is Nothing Then
								oDP = New CDP
								oDP.Initialize(oDPOrig.Symbol, _
											   oDPOrig.Country, _
											   oDPOrig.Exchange, _
											   oDPOrig.SymbolType, _
											   oDPOrig.TickSize, _
											   oDPOrig.Period, _
											   oDPOrig.TradePeriodPC, _
											   Nothing, _
											   Nothing, _
											   Nothing, _
											   False)
								CType(oSignals, CVotingSignals).DPLastBackTest = oDP
							Else
								oDP = CType(CType(oSignals, CVotingSignals).DPLastBackTest, CDP)
							End If
							oDP.SetPriceArr(oDPOrig.NumRec, _
											oDPOrig.ArrOpen, _
											oDPOrig.ArrHigh, _
											oDPOrig.ArrLow, _
											oDPOrig.ArrClose, _
											oDPOrig.ArrVolume, _
											oDPOrig.ArrDate, _
											oDPOrig.ArrOpenInt)
						End If
					End If

					dBTEndDynamicPrevious = dBTEndRegular
				End If
			Next

			If dBTEndDynamic <> Date.MinValue Then tParams.tSettings.dBTEndDate = dBTEndDynamic

			' Also covers a cancelled run or a loop that never analyzed anything: a tree of empty
			' signals is built so the caller always receives signals.
			If oSignals Is Nothing Then
				CreateEmptySignals(oTree, oSignals)
			End If

			goProcess.ProcessMajor = ""
		Finally
			' Reset in Finally so a failed or cancelled run still leaves the process state idle.
			goProcess.ProcessIsDone = True
			goProcess.ProcessIsCanceled = False
		End Try
	End Sub

	''' <summary>
	''' Recursive analysis of one node; results travel in the ByRef tParams and oSignals. During
	''' data-collection and training passes it only drives analysis of trainable blocks; otherwise
	''' it analyzes children first, folds their signals into this node's signals and then analyzes
	''' this node's block on possibly switched symbol or timeframe data.
	''' </summary>
	Private Sub AnalyzeTree(ByVal oTree As CVotingTree, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByRef oSignals As CVotingSignalsBase)
		Dim oStrategyBlock As CStrategyBlockBase, oSignalsChild As CVotingSignalsBase = Nothing, nIndex As Integer
		Dim anScoreLong() As Short = Nothing, anScoreShort() As Short = Nothing	'the score containers

		goProcess.DoEvents(False)

		If oTree.moBlock Is Nothing Then Exit Sub

		' For these passes children are analyzed first with tParams as both current and previous
		' parameters, and their signals are not kept.
		If tParams.tSettings.nPass = enuNeuralNetworkPass.enuCollectDataInitialize Or tParams.tSettings.nPass = enuNeuralNetworkPass.enuCollectData Or _
			tParams.tSettings.nPass = enuNeuralNetworkPass.enuTrain Or _
			tParams.tSettings.nPass = enuNeuralNetworkPass.enuCollectDataFinalize Then

			'Always analyze child systems during training1 and 2 and verification1
			For nIndex = 0 To oTree.maoTree.Length - 1
				AnalyzeTree(oTree.maoTree(nIndex), tParams, tParams, oSignalsChild)
			Next

			'Only optimize specified strategy blocks
			If oTree.moBlock.Trainable <> enuAITrain.enuAITrainNone OrElse oTree.moBlock.GloballyOptimizable <> enuAITrain.enuAITrainNone Then
				Dim oTempDP As CNSDPBase
				' On the initialize pass the data set is swapped for one from the walk-forward
				' object; since tParams is ByRef the swap also stays in effect for the caller and
				' later siblings.
				If tParams.tSettings.nPass = enuNeuralNetworkPass.enuCollectDataInitialize AndAlso Not tParams.oDP Is Nothing Then
					oTempDP = CType(CreateObject("OS.CCtrlWalkforward", ""), IOTWalkForward).GetDP(tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
					tParams.oDP = oTempDP
					tParams.nNumRec = oTempDP.NumRec
				End If
				oTree.moBlock.Analyze(tParams.oDP, tParams.nPeriodicity, tParams.nCompression, tParams.nStartRec, tParams.nNumRec, tParams.bOptimize, tParams.tSettings, tParams.oSymbol, Nothing, Nothing, anScoreLong, anScoreShort)
			End If
		Else
			' Analyze system and all children strategies
			oStrategyBlock = oTree.moBlock
			' One child-signals slot is reserved for each subtree.
			oSignals = New CVotingSignals(oStrategyBlock.UniqueID, oStrategyBlock.HasVote, oStrategyBlock.HasTracks, oStrategyBlock.HasFilters, oTree.maoTree.Length)
			oStrategyBlock = Nothing

			For nIndex = 0 To oTree.maoTree.Length - 1
				AnalyzeTree(oTree.maoTree(nIndex), tParams, tPrevParams, oSignalsChild)
				' The first child's vote, tracks and filters become this node's base signals;
				' later children are converted back to the previous parameters and analysis is
				' re-enabled before the next child, because a child may have switched symbol or
				' timeframe.
				If nIndex > 0 Then
					ConvertData(oSignalsChild, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))
					tParams.bAnalyze = True
				Else
					oSignalsChild.CopyTo(oSignals, True, True, True)
				End If
				oSignals.ChildSignals(nIndex) = oSignalsChild
			Next

            ' A node with its own symbol or timeframe shift first returns to the previous
            ' parameters, then switches. The timeframe switch is computed from the already
            ' switched symbol data when both are set.
            If oTree.moBlock.Symbol.Trim.Length > 0 Or oTree.moBlock.Timeframe <> 0 Then
                'Limit strategy evaluation if not authorized for A.T.
                If Not goSecurity.AuthorizedRunAdvancedStrategies AndAlso (oTree.moBlock.Symbol.Trim.Length > 0 OrElse (oTree.moBlock.Timeframe <> 0 And Not TypeOf oTree.moBlock Is CBlockSystemTesting)) Then
                    ' Leaving here gives this node's signals only what was copied from its
                    ' children.
                    Exit Sub
                End If
                ConvertData(oSignals, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))
                If oTree.moBlock.Symbol.Trim.Length > 0 Then
                    tParams.bAnalyze = AdjustSymbol(oTree, tPrevParams, tParams) AndAlso AdjustTimeframe(oTree, tParams, tParams)
                Else
                    tParams.bAnalyze = AdjustTimeframe(oTree, tPrevParams, tParams)
                End If
            End If

			' A failed switch still yields a vote line sized to the current data, but empty.
			If Not tParams.bAnalyze Then
				' Return signals without data
				oSignals.SetVoteLine(tParams.nPeriodicity, tParams.nCompression, tParams.oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
			Else
				oSignals.SetSymbol(tParams.oDP.Symbol)
				oSignals.SetCountry(tParams.oDP.Country)
				oSignals.SetExchange(tParams.oDP.Exchange)
				oSignals.SetSymbolType(tParams.oDP.SymbolType)
				' analyze the Strategy block
				' Only get new result from ResultsMgr if result has not been modified and set by ConvertData
				If Not tParams.bSymbolChanged Then tParams.oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
				' Classic confirmation blocks using the align method need per-signal aligned
				' analyses of the higher-timeframe child before they analyze.
				If TypeOf oTree.moBlock Is CBlockClassicConfirmation AndAlso CType(oTree.moBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign Then
					PrepareAlignedDPs(oTree, tParams, tParams.oDP, tParams.nPeriodicity, tParams.nCompression, oSignals)
				End If
				oTree.moBlock.Analyze(tParams.oDP, tParams.nPeriodicity, tParams.nCompression, _
									 tParams.nStartRec, tParams.nNumRec, tParams.bOptimize, _
									 tParams.tSettings, tParams.oSymbol, tParams.oResult, _
									 oSignals, anScoreLong, anScoreShort)
				' Dispose results which might have been created in this method by ConvertData or this methods
				If Not tParams.bSymbolChanged Then tParams.Dispose()
				' Only the root node converts its own signals back to the previous parameters
				' here; inner nodes are converted by their parent.
				If oTree.moBlock.UniqueID = moTree.moBlock.UniqueID Then
					ConvertData(oSignals, tParams, tPrevParams, MustPreventCheating(oTree.moBlock))
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Builds the same signals shape AnalyzeTree would, one CVotingSignals per non-empty node with
	''' child slots, copying the first child's content upward, but without analyzing any block.
	''' </summary>
	Private Sub CreateEmptySignals(ByVal oTree As CVotingTree, ByRef oSignals As CVotingSignalsBase)
		Dim oStrategyBlock As CStrategyBlockBase, oSignalsChild As CVotingSignalsBase = Nothing, nIndex As Integer

		If oTree.moBlock Is Nothing Then Exit Sub

		' Analyze system and all children strategies
		oStrategyBlock = oTree.moBlock
		oSignals = New CVotingSignals(oStrategyBlock.UniqueID, oStrategyBlock.HasVote, oStrategyBlock.HasTracks, oStrategyBlock.HasFilters, oTree.maoTree.Length)
		oStrategyBlock = Nothing

		For nIndex = 0 To oTree.maoTree.Length - 1
			CreateEmptySignals(oTree.maoTree(nIndex), oSignalsChild)
			If nIndex <= 0 Then
				oSignalsChild.CopyTo(oSignals, True, True, True)
			End If
			oSignals.ChildSignals(nIndex) = oSignalsChild
		Next
	End Sub

	''' <summary>
	''' Needs at least two children; the first child from index 1 onward that contains a higher
	''' timeframe is used, never child 0. For every voted signal with a non-zero SigSign that child
	''' is analyzed on a data set aligned to the signal's bar date.
	''' </summary>
	Private Sub PrepareAlignedDPs(ByVal oTree As CVotingTree, ByVal tParams As TypeAnalyzeParams, ByVal oDP As CDP, _
		  ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSignals As CVotingSignalsBase)
		Dim alSignals() As Integer = Nothing, alScores() As Integer = Nothing, nCount As Integer, nIndex As Integer
		Dim oUpperTimeframe As New CPeriod(nPeriodicity, nCompression)
		Dim oHigherTimeframe As CPeriod = Nothing
		Dim nHigherLevelBlockIndex As Integer = -1

		If oTree.maoTree.Length < 2 Then
			Exit Sub
		End If

		For nIndex = 1 To oTree.maoTree.Length - 1
			If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nIndex), mcolAllTimeframes, oUpperTimeframe, oHigherTimeframe) Then
				nHigherLevelBlockIndex = nIndex

				Exit For
			End If
		Next
		If oHigherTimeframe Is Nothing Then
			Exit Sub
		End If

		nCount = oSignals.VotedSignals(nPeriodicity, nCompression, alScores, alSignals, Nothing, Nothing, Nothing)
		If nCount = 0 Then
			Exit Sub
		End If

		For nIndex = 0 To nCount - 1
			If SigSign(alScores(nIndex)) <> 0 Then
				CreateAlignedDPs(oTree.maoTree(nHigherLevelBlockIndex), tParams, oDP, oSignals, oDP.Date(alSignals(nIndex)), oHigherTimeframe)
			End If
		Next
	End Sub

	''' <summary>
	''' Computes how far the signal date sits inside the higher-timeframe bar and skips the work
	''' when signals for that timeframe and tick count already exist. Otherwise it analyzes the
	''' subtree on an aligned data set, converts the result back onto the original bars with
	''' cheating prevention forced on, renames it and stores it in oSignals.
	''' </summary>
	Private Sub CreateAlignedDPs(ByVal oTree As CVotingTree, ByVal tParams As TypeAnalyzeParams, ByVal oDP As CDP, _
			ByVal oSignals As CVotingSignalsBase, _
			ByVal dAlignToDate As Date, ByVal oAlignPeriod As CPeriod)
		Dim oAlignedDP As CDP = Nothing, oAlignedSignals As CVotingSignalsBase = Nothing, oParams As TypeAnalyzeParams, nAlignmentOffset As Integer
		Dim nSignalTicks As Integer, sIdOnly As String = Nothing
        nAlignmentOffset = CStrategyBlockUtils.CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nSignalTicks, sIdOnly)

		If CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nSignalTicks) Then
			Exit Sub
		End If

		If Not CreateAlignedDP(oDP, nAlignmentOffset, oAlignPeriod, False, True, oAlignedDP) Then
			Exit Sub
		End If

		'Store original analysis params and previous analysis params
		tParams.oDP = oAlignedDP
		tParams.nStartRec = 0
		tParams.nNumRec = oAlignedDP.NumRec
		' tParams is a ByVal copy here, so these changes stay local; oParams keeps the aligned
		' settings as the previous parameters for the nested analysis.
		oParams = tParams
		' A non-zero confirm id makes AdjustTimeframe skip its own switch, since the aligned data
		' set already is in the higher timeframe; the offset plus 1 keeps the id non-zero when the
		' offset is 0.
		tParams.tSettings.nDynamicConfirmId = nAlignmentOffset + 1
		AnalyzeTree(oTree, tParams, oParams, oAlignedSignals)
		oParams.oDP = oDP
		oParams.nPeriodicity = oDP.Periodicity
		oParams.nCompression = oDP.Compression
		ConvertData(oAlignedSignals, tParams, oParams, True)

		'Rename _Id_Only_ to correct counter
		CType(oAlignedSignals, CVotingSignals).SetUniqueId(sIdOnly)
		CType(oAlignedSignals, CVotingSignals).RenameTracks(oDP.Periodicity, oDP.Compression, sIdOnly)

		CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nSignalTicks, oAlignedSignals)
	End Sub

    ''' <summary>
    ''' Returns False for empty data. An existing child data set for the same period and offset is
    ''' reused unless bForceCreate asks for it to be removed and rebuilt.
    ''' </summary>
    Friend Shared Function CreateAlignedDP(ByVal oDP As CDP, _
            ByVal nOffset As Integer, _
            ByVal oAlignPeriod As CPeriod, _
            ByVal bLabelUpperInterval As Boolean, _
            ByVal bForceCreate As Boolean, ByRef oAlignedDP As CDP) As Boolean
        If oDP.NumRec = 0 Then Return False
        If oDP.TryGetChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, oAlignedDP) = False Then
            oAlignedDP = oDP.AddChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, bLabelUpperInterval)
        ElseIf bForceCreate Then
            oDP.RemoveChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset)
            oAlignedDP = oDP.AddChildDP(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nOffset, bLabelUpperInterval)
        End If

        If oAlignedDP Is Nothing Then
            Return False
        End If

        Return True
    End Function

	''' <summary>
	''' A node with a positive Timeframe is treated as a step count along the sorted timeframe list.
	''' Example: with four timeframes and oPeriod at index 1, a Timeframe of 2 picks index 3; a
	''' Timeframe of 3 gives index 4, which is out of range, so the result is False. Otherwise the
	''' first child in order that finds one wins.
	''' </summary>
	Friend Shared Function ContainsHigherTimeFrameOnLeftSide(ByVal oTree As CVotingTree, _
			ByVal colAllTimeframes As SortedList, ByVal oPeriod As CPeriod, ByRef oHigherTimeframe As CPeriod) As Boolean
		Dim nCount As Integer, nSignalTicks As Integer

		oHigherTimeframe = Nothing
        If oTree Is Nothing Then
            Return False
        ElseIf oTree.moBlock.Timeframe > 0 Then
            nSignalTicks = colAllTimeframes.IndexOfKey(oPeriod) + oTree.moBlock.Timeframe
            If nSignalTicks < 0 Or nSignalTicks >= colAllTimeframes.Count Then
                Return False
            End If

            ' Get higher time frame
            oHigherTimeframe = CType(colAllTimeframes.GetByIndex(nSignalTicks), CPeriod)

            Return True
        Else
            For nCount = 0 To oTree.maoTree.Length - 1
                If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nCount), colAllTimeframes, oPeriod, oHigherTimeframe) Then
                    Return True
                End If
            Next

            Return False
        End If
    End Function

    ''' <summary>
    ''' Locates the subtree of the block with the given id and reports whether any node in it has a
    ''' positive Timeframe; an unknown id gives False.
    ''' </summary>
    Friend Shared Function ContainsHigherTimeFrameOnLeftSide(ByVal oTree As CVotingTree, _
            ByVal sBlockUniqueId As String) As Boolean
        Dim oUpperLevelVotingTree As CVotingTree = GetVotingTreeForBlock(oTree, sBlockUniqueId)
        If oUpperLevelVotingTree Is Nothing Then
            Return False
        End If
        Return ContainsHigherTimeFrameOnLeftSide(oUpperLevelVotingTree)
    End Function

    Friend Shared Function ContainsHigherTimeFrameOnLeftSide(ByVal oTree As CVotingTree) As Boolean
        Dim nCount As Integer

        If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then
            Return False
        ElseIf oTree.moBlock.Timeframe > 0 Then
            Return True
        Else
            For nCount = 0 To oTree.maoTree.Length - 1
                If ContainsHigherTimeFrameOnLeftSide(oTree.maoTree(nCount)) Then
                    Return True
                End If
            Next

            Return False
        End If
	End Function

    ''' <summary>
    ''' Pre-order search by UniqueID; a node without a block ends its branch, and the first match
    ''' found wins.
    ''' </summary>
    Friend Shared Function GetVotingTreeForBlock(ByVal oTree As CVotingTree, _
            ByVal sBlockUniqueId As String) As CVotingTree
        Dim nCount As Integer, oResultTree As CVotingTree

        If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then
            Return Nothing
        ElseIf oTree.moBlock.UniqueID = sBlockUniqueId Then
            Return oTree
        Else
            For nCount = 0 To oTree.maoTree.Length - 1
                oResultTree = GetVotingTreeForBlock(oTree.maoTree(nCount), sBlockUniqueId)
                If Not oResultTree Is Nothing Then
                    Return oResultTree
                End If
            Next

            Return Nothing
        End If
	End Function

	''' <summary>
	''' Converts signals from the current parameters back to the previous ones and then makes the
	''' previous parameters current again, disposing the current result. For time-based
	''' periodicities this happens only when the two parameter sets differ.
	''' </summary>
	Private Sub ConvertData(ByVal oSignals As CVotingSignalsBase, ByRef tParams As TypeAnalyzeParams, ByRef tPrevParams As TypeAnalyzeParams, ByVal bPreventCheating As Boolean)
		'IntraDay time tracks must always be converted
		If (Not CPeriod.IsTimeBased(tParams.nPeriodicity)) OrElse (Not tParams.Equals(tPrevParams)) Then
			If tParams.bAnalyze And tPrevParams.bAnalyze Then ConvertSignals(oSignals, tParams, tPrevParams, bPreventCheating)

			' After an optimized run on a switched symbol the symbol is stamped with the run time
			' and backtest end; AdjustSymbol later compares that run time to decide whether the
			' symbol needs optimizing again.
			If ((tParams.bAnalyze) And (tParams.bSymbolChanged) And (tParams.tSettings.bOptimized)) Then
				tParams.oSymbol.BeginUpdate()
				tParams.oSymbol.SetDate("BTRunDate", True, Now)
				tParams.oSymbol.SetDate("BTEnd", True, tParams.tSettings.dBTEndDate)
				tParams.oSymbol.EndUpdate()
			End If

			tParams.Dispose()
			tParams = tPrevParams
		End If
	End Sub

	''' <summary>
	''' Converts tracks, vote line and filters from tFrom's data onto tTo's data and recurses with
	''' the same pair into every child signal. Mapping back applies when the target periodicity
	''' value is greater, or equal with larger compression, for example compression 1 to 5 at the
	''' same periodicity; filters always convert without it.
	''' </summary>
	Private Sub ConvertSignals(ByVal oSignals As CVotingSignalsBase, ByVal tFrom As TypeAnalyzeParams, ByVal tTo As TypeAnalyzeParams, ByVal bPreventCheating As Boolean)
		Dim bMapToBack As Boolean, nIndex As Integer

		If tFrom.bAnalyze And tTo.bAnalyze Then
			bMapToBack = (CType(tTo.oDP.Periodicity, Integer) > CType(tFrom.oDP.Periodicity, Integer)) OrElse _
						 ((tTo.oDP.Periodicity = tFrom.oDP.Periodicity) AndAlso (tTo.oDP.Compression > tFrom.oDP.Compression))

			If oSignals.HasTracks Then oSignals.ConvertTracks(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, bPreventCheating, bMapToBack, 0, 0)
			If oSignals.HasVote Then oSignals.ConvertVoteLine(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, tTo.oSymbol, tTo.tSettings.tCommissions, bPreventCheating, bMapToBack, 0, 0)
			If oSignals.HasFilters Then oSignals.ConvertFilters(tFrom.nPeriodicity, tFrom.nCompression, tFrom.oDP, tTo.oDP, bPreventCheating, False)

			For nIndex = 0 To oSignals.NumChildSignals - 1
				ConvertSignals(oSignals.ChildSignals(nIndex), tFrom, tTo, bPreventCheating)
			Next
		End If
	End Sub

	''' <summary>
	''' Only classic confirmation blocks using the align or previous-bar method ask for cheating
	''' prevention.
	''' </summary>
	Private Function MustPreventCheating(ByVal oBlock As CStrategyBlockBase) As Boolean
		If TypeOf oBlock Is CBlockClassicConfirmation Then
			If CType(oBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign OrElse CType(oBlock, CBlockClassicConfirmation).HigherTimeframesMethod = enuHigherTimeframesMethod.enuUsePreviousBar Then
				Return True
			End If
		End If

		Return False
	End Function

	''' <summary>
	''' For a node with its own symbol, switches tParams to that symbol unless it already is the
	''' current one. It fetches a confirmation symbol, decides whether to optimize, loads data at
	''' the current timeframe over the full range and swaps in the block's result. Any missing piece
	''' returns False, and success sets bSymbolChanged.
	''' </summary>
	Private Function AdjustSymbol(ByVal oTree As CVotingTree, ByRef tPrevParams As TypeAnalyzeParams, ByRef tParams As TypeAnalyzeParams) As Boolean
		Dim tSymbol As tSymbol

		If oTree.moBlock Is Nothing Then
			Return False
		End If

		If oTree.moBlock.Symbol.Trim.Length > 0 Then
			If tPrevParams.oSymbol.Symbol.CompareTo(oTree.moBlock.Symbol) = 0 Then
				Return True
			End If

			tSymbol.sSymbol = tPrevParams.oSymbol.Symbol()
			tSymbol.sCountry = tPrevParams.oSymbol.Country()
			tSymbol.sExchange = tPrevParams.oSymbol.Exchange()
			tSymbol.nSymbolType = tPrevParams.oSymbol.SymbolType()
            tParams.oSymbol = tPrevParams.oSymbol.GetConfirmSymbol(oTree.moBlock.Symbol, "", "", -1, tSymbol, True, "CStrategyMain.AdjustSymbol")
			If tParams.oSymbol Is Nothing Then
				Return False
			End If

			tPrevParams.bOptimize = tPrevParams.bOptimize
			tPrevParams.tSettings.bOptimized = tParams.tSettings.bOptimized
			tParams.tSettings.dLastOptimized = tParams.oSymbol.GetDate("BTRunDate", True)
			' Optimization is requested when the symbol's last stored run date is earlier than the
			' backtest end date.
			tParams.bOptimize = tParams.tSettings.dLastOptimized < tParams.tSettings.dBTEndDate
			tParams.tSettings.bOptimized = False

			tParams.oDP = tParams.oDP.GetDPEx(tParams.oSymbol.Symbol, _
											  tParams.oSymbol.Country, _
											  tParams.oSymbol.Exchange, _
											  tParams.oSymbol.SymbolType, _
											  tParams.nPeriodicity, _
											  tParams.nCompression)
			If tParams.oDP Is Nothing Then
				Return False
			End If

			tParams.nStartRec = 0
			tParams.nNumRec = tParams.oDP.NumRec
			If Not tParams.oResult Is Nothing Then
				tParams.oResult.Dispose()
			End If
			tParams.oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, tParams.oDP.Symbol, tParams.oDP.Country, tParams.oDP.Exchange, tParams.oDP.SymbolType)
			If tParams.oResult Is Nothing Then
				Return False
			End If
			tParams.bSymbolChanged = True
		End If

		Return True
	End Function

	''' <summary>
	''' Switches tParams to the node's higher timeframe and maps the record range onto the new bars,
	''' except during aligned analysis, where the confirm id is set. Example: if the old range 100
	''' to 199 maps to records 20 and 39, the new range starts at 20 with 20 records; a negative
	''' count or a range past the end leaves 0 records.
	''' </summary>
	Private Function AdjustTimeframe(ByVal oTree As CVotingTree, ByVal tPrevParams As TypeAnalyzeParams, ByRef tParams As TypeAnalyzeParams) As Boolean
		Dim nStartNew As Integer, nEndNew As Integer, oTimeframeOld As CPeriod

		If oTree.moBlock Is Nothing Then
			Return False
		End If

		If oTree.moBlock.Timeframe <> 0 AndAlso tParams.tSettings.nDynamicConfirmId = 0 Then
			oTimeframeOld = New CPeriod(tPrevParams.nPeriodicity, tPrevParams.nCompression)

            If CStrategyBlockUtils.AdjustTimeFrame(tPrevParams.oDP, mcolAllTimeframes, oTree.moBlock.Timeframe, oTimeframeOld, tParams.oDP) = False Then
                Return False
            End If

            nStartNew = CStrategyBlockUtils.ConvertRecord(CType(tPrevParams.oDP, COTDPBase), CType(tParams.oDP, COTDPBase), tParams.nStartRec, False, False)
            If nStartNew < 0 Then nStartNew = 0

            nEndNew = CStrategyBlockUtils.ConvertRecord(CType(tPrevParams.oDP, COTDPBase), CType(tParams.oDP, COTDPBase), tParams.nStartRec + tParams.nNumRec - 1, False, False)
            tParams.nStartRec = nStartNew
            tParams.nNumRec = nEndNew - nStartNew + 1
			If tParams.nNumRec < 0 OrElse tParams.nStartRec + tParams.nNumRec > tParams.oDP.NumRec Then
				tParams.nNumRec = 0
			End If

			tParams.bTimeframeChanged = True
		End If

		Return True
	End Function

	''' <summary>
	''' Pre-order search by UniqueID; a node without a block ends its branch.
	''' </summary>
	Private Function GetVotingTree(ByVal oTree As CVotingTree, ByVal sUniqueId As String) As CVotingTree
		Dim oTreeResult As CVotingTree = Nothing, nIndex As Integer

		If oTree.moBlock Is Nothing Then
			Return Nothing
		End If

		If oTree.moBlock.UniqueID = sUniqueId Then
			Return oTree
		End If

		For nIndex = 0 To oTree.maoTree.Length - 1
			oTreeResult = GetVotingTree(oTree.maoTree(nIndex), sUniqueId)
			If Not oTreeResult Is Nothing Then
				Exit For
			End If
		Next

		Return oTreeResult
	End Function

	Public Function GetVotingTree() As CVotingTree
		Dim sNativeMessage As String = String.Empty

		Try
			GetVotingTree = moTree
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Post-order: children plot before their parent, each with a result fetched for its own block
	''' id and disposed right after its plot.
	''' </summary>
	Private Sub PlotTree(ByVal oTree As CVotingTree, _
					 ByVal sName As String, _
					ByVal oDP As CNSDPBase, _
					ByVal nPeriodicity As enuPeriodicity, _
					ByVal nCompression As Short, _
					ByVal nStartRec As Integer, _
					ByVal nNumRec As Integer, _
					ByVal oSymbol As INSSymbol, _
					ByVal oResult As CVotingResultBase, _
					ByVal oSignals As CVotingSignalsBase, _
					ByVal oPlot As CSystemPlotExBase, _
					ByVal oDisplaySettings As INSDisplaySettings, _
					ByRef tSettings As TypeAnalyzeSettings)
		Dim nIndex As Integer

		If oTree.moBlock Is Nothing Then
			Exit Sub
		End If

		For nIndex = 0 To oTree.maoTree.Length - 1
			PlotTree(oTree.maoTree(nIndex), sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
		Next

		oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
		oTree.moBlock.Plot(oTree.moBlock.UniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
		oResult.Dispose()
	End Sub

    ''' <summary>
    ''' Same post-order walk as PlotTree, each block reporting stops with its own freshly fetched
    ''' and then disposed result.
    ''' </summary>
    Private Sub CurrentStopsTree(ByVal oTree As CVotingTree, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim nIndex As Integer

        If oTree.moBlock Is Nothing Then
            Exit Sub
        End If

        For nIndex = 0 To oTree.maoTree.Length - 1
			CurrentStopsTree(oTree.maoTree(nIndex), oDP, oSignals, oResult, tSettings, oStopInfo)
        Next

        oResult = moResultsMgr.GetResult(oTree.moBlock.UniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        oTree.moBlock.GetCurrentStops(oTree.moBlock.UniqueID, oDP, oSignals, oResult, tSettings, oStopInfo)
        oResult.Dispose()
    End Sub

	''' <summary>
	''' Running maximum of block settings dates; a node without a block returns the current maximum
	''' and ends its branch.
	''' </summary>
	Private Shared Function GetMaxSettingsDate(ByVal oTree As CVotingTree, ByVal dMaxDate As Date) As Date
		Dim nIndex As Integer

		If oTree.moBlock Is Nothing Then
			Return dMaxDate
		End If

		If oTree.moBlock.SettingsDate > dMaxDate Then dMaxDate = oTree.moBlock.SettingsDate

		For nIndex = 0 To oTree.maoTree.Length - 1
			dMaxDate = GetMaxSettingsDate(oTree.maoTree(nIndex), dMaxDate)
		Next

		Return dMaxDate
	End Function

	''' <summary>
	''' Reads each block's settings date from its own INI table; a block without a table contributes
	''' the fixed default date, which only matters when no other date is later.
	''' </summary>
	Private Shared Function GetMaxSettingsDateFromDB(ByVal oTree As CVotingTree, ByVal sStrategyPath As String, ByVal sPassword As String, ByVal oDB As dao.Database, ByVal dMaxDate As Date) As Date
		Dim nIndex As Integer, dBlockSettingsDate As Date

		If oTree.moBlock Is Nothing Then
			Return dMaxDate
		End If

		If DAOTableExists(oDB, oTree.moBlock.UniqueID) Then
			Using oIni As New CIni(sStrategyPath, oTree.moBlock.UniqueID, sPassword, oDB)
				dBlockSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
			End Using
		Else
			dBlockSettingsDate = #1/1/1970#
		End If
		If (dBlockSettingsDate > dMaxDate) Then
			dMaxDate = dBlockSettingsDate
		End If

		For nIndex = 0 To oTree.maoTree.Length - 1
			dMaxDate = GetMaxSettingsDateFromDB(oTree.maoTree(nIndex), sStrategyPath, sPassword, oDB, dMaxDate)
		Next

		Return dMaxDate
	End Function

	''' <summary>
	''' Collects the user data filter names of every GA-signals block found by GetGASignalsBlocks,
	''' each name once, in first-seen order and compared case-sensitively.
	''' </summary>
	Public Function GetGAUserFilterNames() As List(Of String)
		Dim alUserFilterNames As List(Of String)
		Dim alGASignals As List(Of CBlockGASignals)
		Dim sNativeMessage As String = String.Empty

		Try
			alUserFilterNames = New List(Of String)
			alGASignals = Me.GetGASignalsBlocks()
			For Each oGASignal As CBlockGASignals In alGASignals
				For Each sName As String In oGASignal.UserDataFilters
					If Not alUserFilterNames.Contains(sName) Then
						alUserFilterNames.Add(sName)
					End If
				Next
			Next

			Return alUserFilterNames
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Function

	''' <summary>
	''' Walks the old tree and deletes the stored settings of every block whose UniqueID no longer
	''' exists in the new tree; a node without a block ends its branch.
	''' </summary>
	Private Sub CleanupSettings(ByVal oPreviousTree As CVotingTree, ByVal oNewTree As CVotingTree, ByVal sPath As String)
		Dim sUniqueId As String, nChild As Integer

		'If key properties where changed, the settings file of the child has to be deleted!!!
		If Not oNewTree Is Nothing AndAlso Not oPreviousTree Is Nothing AndAlso Not oPreviousTree.moBlock Is Nothing Then
			sUniqueId = oPreviousTree.moBlock.UniqueID()

			If Not oNewTree.Exists(sUniqueId) Then
				oPreviousTree.moBlock.DeleteSettings(sPath)
			End If

			For nChild = 0 To oPreviousTree.maoTree.Length - 1
				CleanupSettings(oPreviousTree.maoTree(nChild), oNewTree, sPath)
			Next
		End If
	End Sub

	''' <summary>
	''' Recreates only the main store against the new path; the second store is disposed here and
	''' not rebuilt.
	''' </summary>
	Public Sub InitializeResultsDB(ByVal sResultsPath As String)
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgr Is Nothing Then moResultsMgr.Dispose()
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Dispose()

			If Not goDBResults Is Nothing Then
				moResultsMgr = New OSDataStoreAPI.CResultsMgr(sResultsPath, msUniqueID, goDBResults)
				moResultsMgr.ResetCache()
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Unlike the other disposal paths, the fields are set to Nothing, so later guarded calls skip
	''' the stores.
	''' </summary>
	Public Sub DisposeResultsDB()
		Dim sNativeMessage As String = String.Empty

		Try
			If Not moResultsMgr Is Nothing Then
				moResultsMgr.Dispose()
				moResultsMgr = Nothing
			End If

			If Not moResultsMgrDSS Is Nothing Then
				moResultsMgrDSS.Dispose()
				moResultsMgrDSS = Nothing
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dim sNativeMessage As String = String.Empty

		Try
			DisposeTree(moTree)
			If Not moResultsMgr Is Nothing Then moResultsMgr.Dispose()
			If Not moResultsMgrDSS Is Nothing Then moResultsMgrDSS.Dispose()
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMessage, False)
		End Try
	End Sub

	''' <summary>
	''' Disposes each block that implements IDisposable, parent before children; a node without a
	''' block ends its branch.
	''' </summary>
	Private Sub DisposeTree(ByVal oTree As CVotingTree)
		Dim nIndex As Integer

		If oTree Is Nothing OrElse oTree.moBlock Is Nothing Then
			Exit Sub
		End If

		If TypeOf oTree.moBlock Is IDisposable Then
			CType(oTree.moBlock, IDisposable).Dispose()
		End If

		For nIndex = 0 To oTree.maoTree.Length - 1
			DisposeTree(oTree.maoTree(nIndex))
		Next
	End Sub

	''' <summary>
	''' Changes every market order to market-on-open in the long and short plans of both the
	''' trade-plan template and the base template of each trade-plans block in the tree; other order
	''' types stay as they are.
	''' </summary>
	Friend Shared Sub ReplaceMarketOrdersWithMarketOnOpenOrders(ByVal oStrategyTree As CVotingTree)
		Dim i As Integer

		If TypeOf oStrategyTree.moBlock Is CBlockTradePlans Then
			Dim oTemplate As ITradePlanTemplate = CType(oStrategyTree.moBlock, CBlockTradePlans).TradePlanTemplate
			For Each oStep As ITradeStep In oTemplate.LongPlan.Steps
				For Each oCondition As ITradeCondition In oStep.Conditions
					For Each oOrder As ITradePlanOrder In oCondition.Orders
						If oOrder.OrderType = IOrder.enuOrderType.enuMarket Then
							oOrder.OrderType = IOrder.enuOrderType.enuMarketOpen
						End If
					Next
				Next
			Next
			For Each oStep As ITradeStep In oTemplate.ShortPlan.Steps
				For Each oCondition As ITradeCondition In oStep.Conditions
					For Each oOrder As ITradePlanOrder In oCondition.Orders
						If oOrder.OrderType = IOrder.enuOrderType.enuMarket Then
							oOrder.OrderType = IOrder.enuOrderType.enuMarketOpen
						End If
					Next
				Next
			Next
			oTemplate = CType(oStrategyTree.moBlock, CBlockTradePlans).BaseTemplate
			For Each oStep As ITradeStep In oTemplate.LongPlan.Steps
				For Each oCondition As ITradeCondition In oStep.Conditions
					For Each oOrder As ITradePlanOrder In oCondition.Orders
						If oOrder.OrderType = IOrder.enuOrderType.enuMarket Then
							oOrder.OrderType = IOrder.enuOrderType.enuMarketOpen
						End If
					Next
				Next
			Next
			For Each oStep As ITradeStep In oTemplate.ShortPlan.Steps
				For Each oCondition As ITradeCondition In oStep.Conditions
					For Each oOrder As ITradePlanOrder In oCondition.Orders
						If oOrder.OrderType = IOrder.enuOrderType.enuMarket Then
							oOrder.OrderType = IOrder.enuOrderType.enuMarketOpen
						End If
					Next
				Next
			Next
		End If

		For i = 0 To oStrategyTree.maoTree.Length - 1
			ReplaceMarketOrdersWithMarketOnOpenOrders(oStrategyTree.maoTree(i))
		Next
	End Sub

	''' <summary>
	''' Copies the strategy into the upload folder under the given name, overwriting an earlier
	''' copy, and returns the new path.
	''' </summary>
	Friend Shared Function PrepareStrategyForUpload(ByVal sOrigStrategyPath As String, ByVal sStrategyName As String) As String
		' Check if folder exists
		Dim sUploadFolder As String = modAppUtils.UserAppPath & "\UploadedStrategies"
		Dim sUploadStrategyPath As String = sUploadFolder & "\" & sStrategyName & ".ots"

		If IO.Directory.Exists(sUploadFolder) = False Then
			IO.Directory.CreateDirectory(sUploadFolder)
		End If

		' Delete existing file
		If IO.File.Exists(sUploadStrategyPath) Then IO.File.Delete(sUploadStrategyPath)

		IO.File.Copy(sOrigStrategyPath, sUploadStrategyPath)

		Return sUploadStrategyPath
	End Function

	''' <summary>
	''' Writes one StrategyInfo element with attributes into a UTF-8 memory stream, rewinds the
	''' stream and reads it back as the returned string. No WriteStartDocument call is made, so the
	''' text carries no XML declaration; flags are written as 1 or 0.
	''' </summary>
	Friend Shared Function BuildStrategyInfoXML(ByVal strategyPath As String, ByVal strategyName As String, ByVal bATM As Boolean, _
			ByVal sSystemType As String, ByVal sSystemDirection As String, ByVal dStartDate As Date, ByVal sSymbolListName As String, ByVal sSymbolListId As String, _
			ByVal sSymbolListScript As String, ByVal bOptimized As Boolean, ByVal bMechanicalExits As Boolean, ByVal sSymbolsUsedInStrategyBlocks As String, _
			ByVal bOmniFundsVBAStrategy As Boolean, ByVal sNotes As String, ByVal bUserShared As Boolean, ByVal bInternalOnly As Boolean) As String
		' Setup Xml Document
		Dim oMemoryStream As New MemoryStream
		Dim oReader As StreamReader = Nothing
		Dim oWriter As New XmlTextWriter(oMemoryStream, System.Text.Encoding.UTF8)
		Dim sStrategyInfo As String = Nothing

		oWriter.WriteStartElement("StrategyInfo")
		oWriter.WriteAttributeString("Name", strategyName)
		oWriter.WriteAttributeString("OriginalName", IO.Path.GetFileNameWithoutExtension(strategyPath))
		oWriter.WriteAttributeString("Profile", strategyName)
		oWriter.WriteAttributeString("SymbolList", sSymbolListName)
		oWriter.WriteAttributeString("SymbolListId", sSymbolListId)
		oWriter.WriteAttributeString("SymbolListScript", sSymbolListScript)
		oWriter.WriteAttributeString("DataStartDate", DateFormatToUS(dStartDate))
		oWriter.WriteAttributeString("StrategyFile", strategyName)
		oWriter.WriteAttributeString("SymbolsUsedInStrategyBlocks", sSymbolsUsedInStrategyBlocks)
		' Heikin-Ashi main periodicity is reported as its own value; every other main periodicity
		' is reported as daily.
		oWriter.WriteAttributeString("Periodicity", If(goGlobals.MainPeriodicity = enuPeriodicity.enuPeriodHeikinAshi, "HeikinAshi", "Daily"))
		oWriter.WriteAttributeString("Direction", sSystemDirection)
		oWriter.WriteAttributeString("Type", sSystemType)
		oWriter.WriteAttributeString("MechanicalExits", TIIf(bMechanicalExits, "1", "0"))
		oWriter.WriteAttributeString("Optimized", TIIf(bOptimized, "1", "0"))
		oWriter.WriteAttributeString("OmniFundsVBA", TIIf(bOmniFundsVBAStrategy, "1", "0"))
		oWriter.WriteAttributeString("Notes", sNotes)
		oWriter.WriteAttributeString("UserShared", TIIf(bUserShared, "1", "0"))
		oWriter.WriteAttributeString("ATM", TIIf(bATM, "1", "0"))
		oWriter.WriteAttributeString("Internal", TIIf(bInternalOnly, "1", "0"))
		oWriter.WriteEndElement()
		oWriter.Flush()

		oReader = New StreamReader(oMemoryStream)
		oMemoryStream.Seek(0, SeekOrigin.Begin)
		sStrategyInfo = oReader.ReadToEnd()
		oWriter.Close()
		oReader.Dispose()

		Return sStrategyInfo
	End Function

	''' <summary>
	''' Saves every block with a single daily timeframe of compression 1, then writes the tree
	''' layout to the target file.
	''' </summary>
	Friend Shared Sub SaveStrategyAs(ByVal oTree As CVotingTree, ByVal sStrategyPath As String)
		Dim aenuPeriodicity As enuPeriodicity() = {enuPeriodicity.enuPeriodDaily}
		Dim anCompression As Short() = {1}

		For Each oStrategyBlock As CStrategyBlockBase In oTree.GetStrategies.Values
			oStrategyBlock.SetTimeFrames(aenuPeriodicity.Length, aenuPeriodicity, anCompression)
			oStrategyBlock.SaveSettings(sStrategyPath, False)
		Next
		oTree.Save(sStrategyPath, "_VotingTree")
	End Sub

	''' <summary>
	''' Collects the names of indicators referenced by any script file of this strategy's project,
	''' including indicators those indicators use; matching ignores case.
	''' </summary>
	Friend Function GetVBAIndicatorsUsedInScripts() As HashSet(Of String)
		Dim oIndicators As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
		Dim asFiles As String() = CIDE.GetScriptFilesForProject(enuVBACompileProject.enuCompileStrategies, msUniqueID)

		If asFiles.Length = 0 Then
			Return oIndicators
		End If

		For Each sScriptFile As String In asFiles
			AddIndicatorDependencies(sScriptFile, oIndicators)
		Next
		Return oIndicators
	End Function

	''' <summary>
	''' Each known name with the indicator prefix is searched case-insensitively in the file text. A
	''' newly found indicator's own script is scanned too, and because names already in the set are
	''' not rescanned, mutual references end.
	''' </summary>
	Friend Shared Sub AddIndicatorDependencies(ByVal sScriptFile As String, ByVal colIndicators As HashSet(Of String))
		Dim sAllLines As String = IO.File.ReadAllText(sScriptFile)
		For Each value As String In gcolAllIndicators.Values
			Dim sIndicatorVariable As String
			If Not value.StartsWith("VBAIndicator.") Then Continue For
			sIndicatorVariable = value.Substring("VBAIndicator.".Length)
			If Not sAllLines.IndexOf(sIndicatorVariable, 0, sAllLines.Length, StringComparison.OrdinalIgnoreCase) = -1 Then
				If Not colIndicators.Contains(sIndicatorVariable) Then
					colIndicators.Add(sIndicatorVariable)
					'NOTE: An Indicator never depends on a System, so we don't need to look for Systems in a VBAIndicator.cls
					If gcolAllIndicatorsPath.ContainsKey("VBAIndicator." & sIndicatorVariable) Then AddIndicatorDependencies(CStr(gcolAllIndicatorsPath("VBAIndicator." & sIndicatorVariable)), colIndicators)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Same collection for systems referenced from the strategy's script files.
	''' </summary>
	Friend Function GetVBASystemsUsedInScripts() As HashSet(Of String)
		Dim oSystems As New HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
		Dim asFiles As String() = CIDE.GetScriptFilesForProject(enuVBACompileProject.enuCompileStrategies, msUniqueID)

		If asFiles.Length = 0 Then
			Return oSystems
		End If

		For Each sScriptFile As String In asFiles
			AddSystemDependencies(sScriptFile, oSystems)
		Next
		Return oSystems
	End Function

	''' <summary>
	''' Same recursive text scan as AddIndicatorDependencies, using the system prefix, the system
	''' list and the system path table.
	''' </summary>
	Private Sub AddSystemDependencies(ByVal sScriptFile As String, ByVal colSystems As HashSet(Of String))
		Dim sSystemPath As String
		Dim sAllLines As String = IO.File.ReadAllText(sScriptFile)
		For Each value As String In gcolAllSystems.Values
			Dim sSystemVariable As String
			If Not value.StartsWith("VBASystem.") Then Continue For
			sSystemVariable = value.Substring("VBASystem.".Length)
			If Not sAllLines.IndexOf(sSystemVariable, 0, sAllLines.Length, StringComparison.OrdinalIgnoreCase) = -1 Then
				If Not colSystems.Contains(sSystemVariable) Then
					colSystems.Add(sSystemVariable)
					If gcolAllSystemsPath.ContainsKey("VBASystem." & sSystemVariable) Then
						sSystemPath = CStr(gcolAllSystemsPath("VBASystem." & sSystemVariable))
						AddSystemDependencies(sSystemPath, colSystems)
					End If
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Collects, across the whole tree, the names of script-based systems and stops used by
	''' system-testing, classic confirmation, trade-plans and GA-signals blocks; the HashSets keep
	''' each name once.
	''' </summary>
	Friend Sub GetStrategyObjects(ByVal oStrategyTree As CVotingTree, ByRef colSystems As HashSet(Of String), ByRef colStops As HashSet(Of String))
		Dim sSystemPath As String
		Dim oStrategySystems As CBlockSystemTesting
		Dim oStrategyClassicConf As CBlockClassicConfirmation
		Dim oStrategyTradePlans As CBlockTradePlans
		Dim oStrategyGASignals As CBlockGASignals

		If TypeOf oStrategyTree.moBlock Is CBlockSystemTesting Then
			oStrategySystems = CType(oStrategyTree.moBlock, CBlockSystemTesting)
			For Each x As CSystemBase In oStrategySystems.Systems
				If TypeOf x Is CVBASystem AndAlso Not colSystems.Contains(x.Name) Then
					colSystems.Add(x.Name)
				End If
			Next
			For Each x As CStopBase In oStrategySystems.Stops
				If TypeOf x Is CVBAStop AndAlso Not colStops.Contains(x.Name) Then
					colStops.Add(x.Name)
				End If
			Next
		End If

		If TypeOf oStrategyTree.moBlock Is CBlockClassicConfirmation Then
			oStrategyClassicConf = CType(oStrategyTree.moBlock, CBlockClassicConfirmation)
			For Each x As CSystemBase In oStrategyClassicConf.SystemsBlock.Systems
				If TypeOf x Is CVBASystem AndAlso Not colSystems.Contains(x.Name) Then
					colSystems.Add(x.Name)
				End If
			Next
		End If

		If TypeOf oStrategyTree.moBlock Is CBlockTradePlans Then
			oStrategyTradePlans = CType(oStrategyTree.moBlock, CBlockTradePlans)
			For Each x As CStopBase In oStrategyTradePlans.Stops
				If TypeOf x Is CVBAStop AndAlso Not colStops.Contains(x.Name) Then
					colStops.Add(x.Name)
				End If
			Next
		End If

		If TypeOf oStrategyTree.moBlock Is CBlockGASignals Then
			oStrategyGASignals = CType(oStrategyTree.moBlock, CBlockGASignals)
			' GA inputs name systems without the prefix; each is matched case-insensitively
			' against the known system list and stored under the known spelling.
			For Each y As String In oStrategyGASignals.GetSystemsUsedInInputs
				For Each val As String In gcolAllSystems.Values
					If val.StartsWith("VBASystem.") Then
						sSystemPath = val.Substring("VBASystem.".Length)
						If String.Compare(y, sSystemPath, True) = 0 Then
							If Not colSystems.Contains(sSystemPath) Then colSystems.Add(sSystemPath)
						End If
					End If
				Next
			Next
		End If

		For i As Integer = 0 To oStrategyTree.maoTree.Length - 1
			GetStrategyObjects(oStrategyTree.maoTree(i), colSystems, colStops)
		Next
	End Sub

	''' <summary>
	''' Copies the profile into the upload folder as .otp after deleting any earlier .otp and
	''' exported .txt, strips it down, and compacts the file because dropped tables leave unused
	''' space.
	''' </summary>
	Friend Shared Sub PrepareProfileForUpload(ByVal sProfilePath As String, ByVal sStrategyName As String, ByVal sMethodName As String, _
			ByVal sListToKeep As String, ByVal bExportSymbols As Boolean, ByVal bDeleteData As Boolean, ByRef sUploadProfilePath As String)

		Dim sUploadFolder As String = modAppUtils.UserAppPath & "\UploadedStrategies"

		If IO.Directory.Exists(sUploadFolder) = False Then
			IO.Directory.CreateDirectory(sUploadFolder)
		End If
		' Delete if existing
		sUploadProfilePath = sUploadFolder & "\" & sStrategyName & ".txt"
		If IO.File.Exists(sUploadProfilePath) Then IO.File.Delete(sUploadProfilePath)
		sUploadProfilePath = sUploadFolder & "\" & sStrategyName & ".otp"
		If IO.File.Exists(sUploadProfilePath) Then IO.File.Delete(sUploadProfilePath)
		IO.File.Copy(sProfilePath, sUploadProfilePath)
		SetupProfileForUpload(sUploadProfilePath, sMethodName, sListToKeep, bExportSymbols, bDeleteData)

		'Compact file after upload table delete
		DBCompact(sUploadProfilePath)
	End Sub

	''' <summary>
	''' Opens the copied profile only when some change is requested: the simulation methods are
	''' replaced by the single named method, all tables but four are dropped and FocusList is
	''' reduced to rows in the kept list, and symbols are exported. The main period is always
	''' written into the profile's Ini table.
	''' </summary>
	Private Shared Sub SetupProfileForUpload(ByVal profilePath As String, ByVal sMethodName As String, ByVal sListToKeep As String, ByVal bExportSymbols As Boolean, ByVal bDeleteTables As Boolean)
		Dim sSQL As String, oDB As CADOConnection, sTable As String, oPeriod As CPeriod

		If bDeleteTables OrElse bExportSymbols OrElse (sMethodName <> String.Empty) Then
			oDB = New CADOConnection
			oDB.Open(CADOConnection.FormatDSNJET(profilePath))
			Try
				If sMethodName <> String.Empty Then
					oDB.ExecuteNonQuery("DELETE FROM [Simulation_Methods]")
					sSQL = String.Format("INSERT INTO [Simulation_Methods] ([Name],[Enabled],[Definition]) VALUES('{0}',1,NULL)", SQLFixup(sMethodName))
					oDB.ExecuteNonQuery(sSQL)
				End If

				If bDeleteTables Then
					' Delete all tables except FocusList, _StrategyManager, Ini and PeriodSettings
					Dim oDT As DataTable
					oDT = oDB.GetSchemaTable(OleDbSchemaGuid.Tables, "Tables", New Object() {Nothing, Nothing, Nothing, "TABLE"})
					For Each oRow As DataRow In oDT.Rows
						sTable = CStr(oRow.Item("TABLE_NAME"))
						If (String.Compare(sTable, "Ini", True) <> 0) AndAlso _
						   (String.Compare(sTable, "PeriodSettings", True) <> 0) AndAlso _
						   (String.Compare(sTable, "_StrategyManager", True) <> 0) AndAlso _
						   (String.Compare(sTable, "FocusList", True) <> 0) Then
							oDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
						End If
					Next
					' Static list membership is matched as the list value wrapped in pipes inside
					' the StaticLists text.
					sSQL = String.Format("DELETE * FROM [FocusList] WHERE [StaticLists] NOT LIKE '*|{0}|*'", SQLFixup((sListToKeep)))
					oDB.ExecuteNonQuery(sSQL)
				End If

				If bExportSymbols Then
					' List all symbols that equal sListName and save them in a textfile
					If goProfile.ProfileType = enuProfileType.enuStocks Then
						' Stock profiles export only symbols of the active list from the profile
						' INI; other profile types export every FocusList symbol. Export runs
						' after any FocusList filtering above, so it sees the reduced rows.
						sSQL = String.Format("SELECT [Symbol] FROM [FocusList] WHERE [StaticLists] LIKE '*|{0}|*' ORDER BY [Symbol]", SQLFixup(goProfileIni.LoadData("LanraFen", "ActiveList", "0")))
					Else
						sSQL = String.Format("SELECT [Symbol] FROM [FocusList] ORDER BY [Symbol]")
					End If

					Using oSymbolsTable As DataTable = oDB.GetDataTable(sSQL, "FocusList")
						Using sw As StreamWriter = New StreamWriter(IO.Path.GetDirectoryName(profilePath) & "\\" & IO.Path.GetFileNameWithoutExtension(profilePath) & ".txt", False)
							For Each oRow As DataRow In oSymbolsTable.Rows
								sw.WriteLine(CStr(oRow.Item("Symbol")))
							Next
						End Using
					End Using
				End If
			Finally
				oDB.Close()
			End Try
		End If

		Using oIni As New CIni(profilePath, "Ini")
			oPeriod = CProfile.GetPeriod(goGlobals.MainPeriodicity, goGlobals.MainCompression)
			oIni.SaveData("Global", "Period", oPeriod.ShortDescription)
			oIni.SaveData("Global", "Periodicity", CInt(goGlobals.MainPeriodicity))
			oIni.SaveData("Global", "Compression", CInt(goGlobals.MainCompression))
			If sMethodName <> String.Empty Then oIni.SaveData("ITS", "DefaultMethod", sMethodName)
		End Using
	End Sub

#Region "Strategy Requirements for uploading them to the server"

	''' <summary>
	''' A strategy meets the server requirements only when none of six flags is set: optimized, uses
	''' options, no trade-plans block, unsupported order types, timeframe confirmation or partial
	''' exits. Mechanical exits are gathered for the caller but not tested; the OR-folded flags
	''' start from the values the caller passes in.
	''' </summary>
	Friend Shared Function CheckServerStrategyRequirements(ByVal oStrategyTree As CVotingTree, ByVal sSymbolsUsedInStrategyBlocks As StringBuilder, ByRef bOptimized As Boolean, _
			 ByRef bMechnicalExits As Boolean, ByRef bUsesOptions As Boolean, ByRef bNoTradePlanBlock As Boolean, ByRef bHasOrdersNotSupported As Boolean, _
			 ByRef bUsesTimeframesConfirmation As Boolean, ByRef bUsesPartialExits As Boolean) As Boolean

		Dim bStrategyMeetsRequirements As Boolean

		bNoTradePlanBlock = True
		bMechnicalExits = True

		' Collects the data
		GetStrategyInfo(oStrategyTree, bOptimized, bMechnicalExits, bUsesOptions, bNoTradePlanBlock, bHasOrdersNotSupported, bUsesTimeframesConfirmation, bUsesPartialExits, sSymbolsUsedInStrategyBlocks)

		' The conditions that make a strategy not meet server requisites
		bStrategyMeetsRequirements = Not bOptimized AndAlso _
						Not bUsesOptions AndAlso _
						Not bNoTradePlanBlock AndAlso _
						Not bHasOrdersNotSupported AndAlso _
						Not bUsesTimeframesConfirmation AndAlso _
						Not bUsesPartialExits

		Return bStrategyMeetsRequirements

	End Function

	''' <summary>
	''' Folds every node into the ByRef flags and appends each non-empty symbol, including SymbolEx
	''' for filter and classic confirmation blocks, followed by a pipe; each node's block is read
	''' without a Nothing check.
	''' </summary>
	Private Shared Sub GetStrategyInfo(ByVal oStrategyTree As CVotingTree, ByRef bOptimized As Boolean, _
			ByRef bMechnicalExits As Boolean, ByRef bUsesOptions As Boolean, ByRef bNoTradeBlock As Boolean, ByRef bHasOrdersNotSupported As Boolean, _
			ByRef bUsesTimeframesConfirmation As Boolean, ByRef bUsesPartialExits As Boolean, ByRef sSymbolsUsedInStrategyBlocks As StringBuilder)

		' All the collected information is passed by reference, each branch of the tree contributes to the solution
		' and the tree is analized recursively

		bOptimized = bOptimized Or Not oStrategyTree.moBlock.NoOptimization
		bMechnicalExits = bMechnicalExits And oStrategyTree.moBlock.MechanicalExits
		bUsesOptions = bUsesOptions Or oStrategyTree.moBlock.UsesOptions
		bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or (oStrategyTree.moBlock.Timeframe <> 0)

		If TypeOf (oStrategyTree.moBlock) Is CBlockFilter Then
			bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or (CType(oStrategyTree.moBlock, CBlockFilter).TimeframeEx <> 0)
			If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
				If CType(oStrategyTree.moBlock, CBlockFilter).SymbolEx <> String.Empty Then
					sSymbolsUsedInStrategyBlocks.Append(CType(oStrategyTree.moBlock, CBlockFilter).SymbolEx)
					sSymbolsUsedInStrategyBlocks.Append("|")
				End If
			End If

		End If
		If TypeOf (oStrategyTree.moBlock) Is CBlockClassicConfirmation Then
			bUsesTimeframesConfirmation = bUsesTimeframesConfirmation Or (CType(oStrategyTree.moBlock, CBlockClassicConfirmation).TimeframeEx <> 0)
			If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
				If CType(oStrategyTree.moBlock, CBlockClassicConfirmation).SymbolEx <> String.Empty Then
					sSymbolsUsedInStrategyBlocks.Append(CType(oStrategyTree.moBlock, CBlockClassicConfirmation).SymbolEx)
					sSymbolsUsedInStrategyBlocks.Append("|")
				End If
			End If
		End If

		If TypeOf (oStrategyTree.moBlock) Is CBlockTradePlans Then
			bNoTradeBlock = False
			bHasOrdersNotSupported = bHasOrdersNotSupported OrElse TradePlanHasOrdersNotSuportedOnServer(CType(oStrategyTree.moBlock, CBlockTradePlans))
			bUsesPartialExits = bUsesPartialExits OrElse TradePlanUsesPartialExits(CType(oStrategyTree.moBlock, CBlockTradePlans))
		End If

		If Not sSymbolsUsedInStrategyBlocks Is Nothing Then
			If oStrategyTree.moBlock.Symbol <> String.Empty Then
				sSymbolsUsedInStrategyBlocks.Append(oStrategyTree.moBlock.Symbol)
				sSymbolsUsedInStrategyBlocks.Append("|")
			End If
		End If

		For nIndex As Integer = 0 To oStrategyTree.maoTree.Length - 1
			GetStrategyInfo(oStrategyTree.maoTree(nIndex), bOptimized, bMechnicalExits, bUsesOptions, bNoTradeBlock, bHasOrdersNotSupported, bUsesTimeframesConfirmation, bUsesPartialExits, sSymbolsUsedInStrategyBlocks)
		Next

	End Sub

	''' <summary>
	''' Only the trade-plan template is checked, not the base template; any order other than market
	''' or market-on-open counts as unsupported.
	''' </summary>
	Private Shared Function TradePlanHasOrdersNotSuportedOnServer(ByVal oTradePlan As CBlockTradePlans) As Boolean

		For Each oStep As ITradeStep In oTradePlan.TradePlanTemplate.LongPlan.Steps
			For Each oCondition As ITradeCondition In oStep.Conditions
				For Each oOrder As ITradePlanOrder In oCondition.Orders
					If oOrder.OrderType <> IOrder.enuOrderType.enuMarket AndAlso _
							oOrder.OrderType <> IOrder.enuOrderType.enuMarketOpen Then Return True

				Next
			Next
		Next

		For Each oStep As ITradeStep In oTradePlan.TradePlanTemplate.ShortPlan.Steps
			For Each oCondition As ITradeCondition In oStep.Conditions
				For Each oOrder As ITradePlanOrder In oCondition.Orders
					If oOrder.OrderType <> IOrder.enuOrderType.enuMarket AndAlso _
							oOrder.OrderType <> IOrder.enuOrderType.enuMarketOpen Then Return True

				Next
			Next
		Next

		Return False

	End Function

	''' <summary>
	''' Any order quantity other than exactly 100 percent counts as a partial exit.
	''' </summary>
	Private Shared Function TradePlanUsesPartialExits(ByVal oTradePlan As CBlockTradePlans) As Boolean

		For Each oStep As ITradeStep In oTradePlan.TradePlanTemplate.LongPlan.Steps
			For Each oCondition As ITradeCondition In oStep.Conditions
				For Each oOrder As ITradePlanOrder In oCondition.Orders
					If oOrder.QuantityPercent <> 100.0F Then Return True

				Next
			Next
		Next

		For Each oStep As ITradeStep In oTradePlan.TradePlanTemplate.ShortPlan.Steps
			For Each oCondition As ITradeCondition In oStep.Conditions
				For Each oOrder As ITradePlanOrder In oCondition.Orders
					If oOrder.QuantityPercent <> 100.0F Then Return True

				Next
			Next
		Next

		Return False

	End Function

#End Region

	''' <summary>
	''' Value type carrying one analysis context; assignment copies the fields but shares the
	''' referenced data, symbol and result objects, so disposing through one copy affects every copy
	''' holding the same result.
	''' </summary>
	Private Structure TypeAnalyzeParams
		Implements IDisposable

		Public oDP As CNSDPBase
		Public oSymbol As INSSymbol
		Public oResult As CVotingResultBase
		Public nPeriodicity As enuPeriodicity
		Public nCompression As Short
		Public nStartRec As Integer
		Public nNumRec As Integer
		Public bOptimize As Boolean
		Public tSettings As TypeAnalyzeSettings
		''' <summary>
		''' Cleared when a symbol or timeframe switch fails; when False, AnalyzeTree writes an empty
		''' vote line and ConvertSignals does nothing.
		''' </summary>
		Public bAnalyze As Boolean
		''' <summary>
		''' Set by AdjustSymbol when the symbol and result were replaced; it keeps the result from
		''' being refetched and lets Dispose release the switched symbol.
		''' </summary>
		Public bSymbolChanged As Boolean
		Public bTimeframeChanged As Boolean

		Public Sub New(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, _
				ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, _
				ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByVal tSettings As TypeAnalyzeSettings)
			Me.oDP = oDP
			Me.oSymbol = oSymbol
			Me.oResult = oResult
			Me.nPeriodicity = nPeriodicity
			Me.nCompression = nCompression
			Me.nStartRec = nStartRec
			Me.nNumRec = nNumRec
			Me.bOptimize = bOptimize
			Me.tSettings = tSettings
			bSymbolChanged = False
			bTimeframeChanged = False
			bAnalyze = True
		End Sub

		''' <summary>
		''' When either side is not analyzing, two values are equal only if both are not analyzing.
		''' Otherwise data and symbol identity, periodicity, compression and record range must all
		''' match; settings and the optimize flag are not compared.
		''' </summary>
		Public Overloads Function Equals(ByVal tObj As Object) As Boolean
			If TypeOf tObj Is TypeAnalyzeParams Then
				Dim tOther As TypeAnalyzeParams = CType(tObj, TypeAnalyzeParams)

				If Not (bAnalyze And tOther.bAnalyze) Then
					Return bAnalyze = tOther.bAnalyze
				Else
					Return oDP.Symbol = tOther.oDP.Symbol And _
						oDP.Country = tOther.oDP.Country And _
						oDP.Exchange = tOther.oDP.Exchange And _
						oDP.SymbolType = tOther.oDP.SymbolType And _
						oDP.Periodicity = tOther.oDP.Periodicity And _
						oDP.Compression = tOther.oDP.Compression And _
						oSymbol.Symbol = tOther.oSymbol.Symbol And _
						oSymbol.Country = tOther.oSymbol.Country And _
						oSymbol.Exchange = tOther.oSymbol.Exchange And _
						oSymbol.SymbolType = tOther.oSymbol.SymbolType And _
						nPeriodicity = tOther.nPeriodicity And _
						nCompression = tOther.nCompression And _
						nStartRec = tOther.nStartRec And _
						nNumRec = tOther.nNumRec
				End If
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Disposes the result, and the symbol only when a switch created it, then restores the
		''' analyze flag and clears the switch flag so the value can be reused.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			If Not oResult Is Nothing Then
				oResult.Dispose()
				oResult = Nothing
			End If
			If bSymbolChanged And Not oSymbol Is Nothing Then
				oSymbol.Dispose()
				oResult = Nothing
			End If
			bAnalyze = True
			bSymbolChanged = False
		End Sub
	End Structure

End Class
