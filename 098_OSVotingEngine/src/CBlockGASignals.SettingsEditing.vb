' Saves, edits and deletes the settings of a genetic-algorithm signals block. These settings are
' its generated gene and filter scripts, four tables in a Jet database file named after
' msUniqueID, INI settings, and the knowledge bases kept by the solver object. EditSettingsEx runs
' a modal dialog between InitializeSettingsUI and TerminateSettingsUI: the first copies the
' block's fields into the form, and the second copies them back on OK, rebuilds the tables,
' decides whether the block is dirty and regenerates the scripts. SaveSettings later writes those
' in-memory tables to the file. The public members log any exception that FilterNativeException
' accepts instead of rethrowing it, and a Function that logs falls through to End Function and
' returns False.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization
Imports System.Data
Imports EldeLin
Imports OSUtility
Imports OSVBA
Imports OSVotingEngineResource
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class CBlockGASignals
	Inherits CStrategyBlockBase
	Implements ISerializable, IDisposable

#Region " Declarations "

#End Region

	''' <summary>
	''' Runs the gene pass first and the filter pass second, then cleans up the block's scripts. The
	''' same case-insensitive name set goes to all three calls, so the cleanup sees names from both
	''' passes. Returns True only when no exception was raised.
	''' </summary>
	Public Function SaveScripts(ByVal sStrategyName As String) As Boolean

		Const sPROCEDURE As String = "SaveScripts"
		Dim sFilename As String = String.Empty

		Try
			' ver 4.1.121 SRM begin changes
			' ver 4.1.121 SRM end changes

			Dim hshGeneScripts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
			' The gene pass gets the long and short VBA targets and the root name plus "Gene". The
			' filter pass below gets empty targets and the root name plus "Filter".
			SaveInputScripts(Me.mdtGAGenes, _
							 Me.msVBATargetLong, _
							 Me.msVBATargetShort, _
							 Me.msVBARootName, _
							 Me.msVBARootName & "Gene", _
							 sStrategyName, _
							 OSUtility.enuAIType.eGeneticAlgorithm, True, False, _
							 hshGeneScripts)

			' we pass hshGeneScripts as OutputScripts so they don't get overwritten
			' by Filter scripts (if they are of the same name)
			SaveInputScripts(Me.mdtFilters, _
						 "", "", _
						 Me.msVBARootName, _
						 Me.msVBARootName & "Filter", _
						 sStrategyName, _
						 OSUtility.enuAIType.eGeneticAlgorithm, True, False, _
						 hshGeneScripts)

			' Called only after both generation passes, so the set it gets is complete for this
			' block under msVBARootName.
			CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, Me.msVBARootName, hshGeneScripts)

			Return True

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Function

	''' <summary>
	''' Regenerates the scripts only when bSaveScripts is set. The Boolean that SaveScripts returns
	''' is ignored, so compilation still runs after a failed save. The result matches
	''' CompileInputScripts for the whole strategy.
	''' </summary>
	Public Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean

		Const sPROCEDURE As String = "Compile"
		Dim sFilename As String = String.Empty

		Try
			If bSaveScripts Then SaveScripts(sStrategyName)

			If modAIUtils.CompileInputScripts(sStrategyName, True) Then
				Return True
			Else
				Return False
			End If

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Function

	' ver 4.3.458 SRM begin changes
	Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
		' ver 4.3.458 SRM end changes

		Const sPROCEDURE As String = "SaveSettings"
		Dim sFilename As String = String.Empty

		Try
			' The INI section keyed by msUniqueID and the Jet OLE DB connection both point at
			' sPath, so the settings and the block's tables go into the same file.
			Dim oIni As New CIni(sPath, Me.msUniqueID)
			Dim oDB As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

			EldeLin.modMain.goProcess.ProcessMajor = TL("Saving: %1: %2", Path.GetFileNameWithoutExtension(sPath), Me.msUniqueID)

			' ver 4.1.122 SRM begin changes
			If Me.mbDirty Then Me.mdSettingsDate = Now()

			' On a re-save the block's tables are created first and then filled. Otherwise the
			' tables already exist, so each one is emptied with DELETE before its rows are written
			' again. Without that, rows removed in memory would stay in the file.
			If bReSave Then
				oDB.Open()
				' Must come before the Update calls, because each Update targets a table named
				' msUniqueID plus a suffix, such as "B7_GAGenes" for ID "B7".
				CreateAllTables(oDB, oIni)
				oIni.SaveData("General", "StrategyVersion", "2006 R1")
				oDB.Close()

				' update the recordsets with saved data
				' ver 4.3.586 saving changes - moved from above
				Dim sSQL As String = "SELECT * FROM [" & msUniqueID & "_GAGenes] ORDER BY Number ASC"
				' Update takes the table returned by CopyAdd and a SELECT that names the target
				' table and its row order. Only that returned table is disposed here; mdtGAGenes
				' stays with the block.
				Dim dtTable As DataTable = CADOConnection.CopyAdd(Me.mdtGAGenes)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				' Parameter rows are ordered by Number and then Parameter, because one gene can
				' own several parameter rows.
				sSQL = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtSystemParams)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				sSQL = "SELECT * FROM [" & msUniqueID & "_DataFilters] ORDER BY Number ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtFilters)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				sSQL = "SELECT * FROM [" & msUniqueID & "_FilterParams] ORDER BY Number ASC, Parameter ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtFiltersParams)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				' ver 4.4.796 changes begin
				If Me.msStrategyPath IsNot Nothing AndAlso Me.msStrategyPath.Length > 0 _
				 AndAlso Me.mdtInfoL Is Nothing AndAlso Me.mdtInfoS Is Nothing Then
					' load knowledge bases
					oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & Me.msStrategyPath)
					' Runs only when a strategy path is known and neither info table has been
					' loaded yet. This connection reads from the strategy file, not from sPath.
					oDB.Open()

					' check rules
					Dim bRegenerateL, bRegenerateS, bGridEmpty As Boolean
					' CheckKBs reports through ByRef flags whether the long or short knowledge
					' base needs regenerating. The solver's tables are copied into the block's
					' fields only when one of them does.
					moGeneticAlgorithm.CheckKBs(bRegenerateL, bRegenerateS, bGridEmpty)
					If bRegenerateL Or bRegenerateS Then
						' retrieve information from genetic algorithm
						moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, _
						 mdtGridL, mdtGridS, mdtStatsL, mdtDisabledGenesL, _
						 mdtDisabledGenesS, _
						 mdtStatsS, mdtSymbols, mdtGroups)
					End If

					oDB.Close()
					oDB.Dispose()
				End If
				' ver 4.4.796 changes end

				' update settings with saved data
				Me.moGeneticAlgorithm.Path = sPath
				' The solver is pointed at the new file and the block ID before SaveINISettings
				' and CopyKBs run.
				Me.moGeneticAlgorithm.Name = Me.msUniqueID

				Me.SaveINISettings(oIni)
				' The long and short input counts come from mcolGenes, the True/False flag
				' choosing the side. They are handed to CopyKBs along with the block's rule, info,
				' grid, stats, disabled-gene, symbol and group tables.
				Dim nNumLongKBInputs As Integer = CountInputs(Me.mcolGenes, True)
				Dim nNumShortKBInputs As Integer = CountInputs(Me.mcolGenes, False)

				oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
				Me.moGeneticAlgorithm.CopyKBs(Me.madtRulesL, Me.madtRulesS, Me.mdtInfoL, Me.mdtInfoS, _
				Me.mdtGridL, Me.mdtGridS, Me.mdtStatsL, Me.mdtStatsS, _
							  Me.mdtDisabledGenesL, Me.mdtDisabledGenesS, Me.mdtSymbols, _
							  Me.mdtGroups, nNumLongKBInputs, nNumShortKBInputs)
				oDB.Dispose()

			Else
				' The same empty-then-write order is used for all four tables: GAGenes,
				' SystemParams, DataFilters, FilterParams. Each DELETE opens and closes the
				' connection around itself.
				Dim sSQL As String = "DELETE * FROM [" & msUniqueID & "_GAGenes]"
				oDB.Open()
				oDB.ExecuteNonQuery(sSQL)
				oDB.Close()

				' save changes
				sSQL = "SELECT * FROM [" & msUniqueID & "_GAGenes] ORDER BY Number ASC"
				Dim dtTable As DataTable = CADOConnection.CopyAdd(Me.mdtGAGenes)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				sSQL = "DELETE * FROM [" & msUniqueID & "_SystemParams]"
				oDB.Open()
				oDB.ExecuteNonQuery(sSQL)
				oDB.Close()

				sSQL = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtSystemParams)
				oDB.Update(dtTable, sSQL)

				sSQL = "DELETE * FROM [" & msUniqueID & "_DataFilters]"
				oDB.Open()
				oDB.ExecuteNonQuery(sSQL)
				oDB.Close()

				sSQL = "SELECT * FROM [" & msUniqueID & "_DataFilters] ORDER BY Number ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtFilters)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				sSQL = "DELETE * FROM [" & msUniqueID & "_FilterParams]"
				oDB.Open()
				oDB.ExecuteNonQuery(sSQL)
				oDB.Close()

				sSQL = "SELECT * FROM [" & msUniqueID & "_FilterParams] ORDER BY Number ASC, Parameter ASC"
				dtTable = CADOConnection.CopyAdd(Me.mdtFiltersParams)
				oDB.Update(dtTable, sSQL)
				dtTable.Dispose()
				dtTable = Nothing

				' re-saving needed when rules, settings or inputs are changed or created
				Me.SaveINISettings(oIni)

				' initialize settings
				Me.ApplySettings(oIni, True, True)

				' get rules (mainly for knowlegde base
				Me.GetRules(Nothing)
				' After writing, the block reloads from what it just saved. LoadInputs reads
				' through oDB, and InitInputs rebuilds mcolGenes from the gene tables and
				' mcolDataFilters from the filter tables. The Boolean is False for the gene call
				' and True for the filter call.
				Me.LoadInputs(oDB)
				InitInputs(mdtGAGenes, mdtSystemParams, OSUtility.enuAIType.eGeneticAlgorithm, False, mcolGenes)
				InitInputs(mdtFilters, mdtFiltersParams, OSUtility.enuAIType.eGeneticAlgorithm, True, mcolDataFilters)
			End If

			oDB.Dispose()
			oDB = Nothing

			' Reached only when every step above succeeded. If an exception is logged, the block
			' keeps its dirty state and its settings date.
			Me.mbDirty = False

			oIni.Dispose()

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Sub

	' ver 4.3.767 begin changes
	Public Overrides Function EditSettings(ByVal sProfileName As String, _
	 ByVal sStrategyPath As String, _
	 ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

		Const sPROCEDURE As String = "EditSettings"
		Dim sFilename As String = String.Empty

		Try
			' Forwards to EditSettingsEx with both delegates set to Nothing, so the dialog is
			' built without a parameter callback.
			Return Me.EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Function

	' ver 4.3.336 SRM begin changes
	Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
	 ByVal sPath As String, _
	 ByVal delAddParam As DelegateAddStrategyFinderParameter, _
	 ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
		Const sPROCEDURE As String = "EditSettingsEx"
		Dim oFrm As frmBlockGA
		Dim oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm
		Dim sFilename As String = String.Empty
		' ver 4.3.336 SRM end changes
		' ver 4.3.767 changes end

		Try
			EldeLin.modOTError.Log("In CBlockGASignals EditSettingsEx")

			' A False result means the user was refused before any form or solver was created, so
			' nothing is shown or disposed.
			If Not InitializeSettingsUI(sPath, delAddParam, delAddBlock, oGA, oFrm) Then
				EldeLin.modOTError.Log("CBlockGASignals EditSettingsEx: existing - InitializeSettingsUI returned False")
				Return False
			End If

			' Only DialogResult.OK counts as a save. TerminateSettingsUI still runs for any other
			' result, because it also checks the knowledge bases and disposes the form.
			Dim bSaveSettings As Boolean = oFrm.ShowDialog = DialogResult.OK

			TerminateSettingsUI(oGA, oFrm, bSaveSettings)

			Return bSaveSettings

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Function

	''' <summary>
	''' Returns the new form and solver through ByRef arguments for EditSettingsEx to pass on to
	''' TerminateSettingsUI. When none of the three security authorizations holds, it shows one of
	''' two messages, chosen by the block's own security flags, and returns False.
	''' </summary>
	Private Function InitializeSettingsUI(ByVal sPath As String, _
	 ByVal delAddParam As DelegateAddStrategyFinderParameter, _
	 ByVal delAddBlock As DelegateAddStrategyMakerBlock, _
	 ByRef oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm, _
	 ByRef oFrm As frmBlockGA) As Boolean

		Dim oIni As CIni = New CIni()
		Dim oIniNew As CIni = New CIni()

		' set our base block dialogs
		' ver 4.3.586 logic change
		If Not (goSecurity.AuthorizedARM3Stocks Or goSecurity.AuthorizedARM3Futures Or goSecurity.AuthorizedARM3Funds) Then
			If Me.mbSecurityARMStocksLiquid OrElse Me.mbSecurityARMStocksRTM Then
				MsgBox(TL("You must be a Dalriza Club member to edit AI components. To find out more about joining the club call 1-800-880-0338."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
				Return False
			Else
				MsgBox(TL("You're not authorized to use ARM3."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
				Return False
			End If
		End If

		' The caller's parameter delegate is kept in mdelAddParam. Only its presence is checked
		' below.
		oFrm = New frmBlockGA
		mdelAddParam = delAddParam

		oFrm.BlockReadOnly = Me.BlockReadOnly

		' load settings into ini for creating genetic algorithm
		Me.SaveINISettings(oIni)

		' build genetic algorithm for this block
		' ver 4.4.1104 changes begin
		oGA = New OSGeneticAlgorithmSolver.CGeneticAlgorithm(Me.msUniqueID, moGeneticAlgorithm.Genes, Me.msStrategyPath)
		' The solver is built from the block ID, the current solver's genes and the strategy path.
		' InitGA then configures it from the INI that SaveINISettings has just filled, so this
		' order is required.
		InitGA(oIni, oGA)
		' ver 4.4.1104 changes end

		' get a copy of the canned settings
		Dim matSettings(Me.matCannedSettings.Length - 1) As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup
		' The form gets its own array of canned settings, so replacing elements there leaves
		' matCannedSettings alone until GetValues writes back on OK.
		Me.matCannedSettings.CopyTo(matSettings, 0)

		' set our VBA target filenames
		Dim sShortStrategyName As String = Path.GetFileNameWithoutExtension(sPath)
		' The root name is the strategy file name, the ID and underscores, passed through
		' ScriptNameFix. For example, "MyStrat.mdb" with ID "B7" gives "MyStrat_B7_" before
		' fixing. DeleteSettings derives it the same way.
		Me.msVBARootName = OSVBA.CIDE.ScriptNameFix(sShortStrategyName & "_" & Me.msUniqueID & "_")


		Dim deleAddParam As DelegateAddStrategyFinderParameter = Nothing
		' The form gets a callback only when the caller supplied one, and that callback is the
		' base class's AddStrategyFinderParameters, not the caller's delegate.
		If Not Me.mdelAddParam Is Nothing Then
			deleAddParam = AddressOf MyBase.AddStrategyFinderParameters
		End If

		oFrm.Initialize(sPath, Me.msUniqueID, Me.mnCannedSetting, _
		 matSettings, Me.mtSymbolFilter, Me.mcolGenes, Me.mcolDataFilters, _
		 Me.moStopNBar, Me.moStopNPP, oGA, Me.msVBARootName, _
		 Me.msVBATargetLong, Me.msVBATargetShort, Me.mdSelectedDate, _
		deleAddParam)

		Return True

	End Function

	''' <summary>
	''' On OK, copies the form's values back into the block and solver, rebuilds the data tables,
	''' works out the dirty flag and regenerates the scripts. In every case it checks the knowledge
	''' bases and disposes the form.
	''' </summary>
	Private Sub TerminateSettingsUI(ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm, _
	 ByVal oFrm As frmBlockGA, _
	 ByVal bSaveSettings As Boolean)

		Dim oIni As CIni = New CIni()
		Dim oIniNew As CIni = New CIni()

		Dim sStrategyName As String = Path.GetFileNameWithoutExtension(Me.msStrategyPath)
		Dim hshGeneScripts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

		If bSaveSettings Then
			oFrm.GetValues(Me.mnCannedSetting, Me.matCannedSettings, Me.mtSymbolFilter, Me.mcolGenes, Me.mcolDataFilters, _
			 Me.moStopNBar, Me.moStopNPP, Me.moGeneticAlgorithm, Me.msVBATargetLong, Me.msVBATargetShort, Me.mdSelectedDate)


			' update datatables
			modAIUtils.UpdateAIDataTables(mcolGenes, OSUtility.enuAIType.eGeneticAlgorithm, False, mdtGAGenes, mdtSystemParams)
			' The tables must be rebuilt before the dirty checks, because GetChanges looks at
			' these tables and datasets.
			modAIUtils.UpdateAIDataTables(mcolDataFilters, OSUtility.enuAIType.eGeneticAlgorithm, True, mdtFilters, mdtFiltersParams)

			' ver 4.3.586 begin changes
			If Not Me.mbDirty Then
				Me.SaveINISettings(oIniNew)
				Me.mbDirty = (oIni.CompareTo(oIniNew) <> 0)
			End If
			' Each check runs only while the block is still clean, so the first one that finds a
			' change sets mbDirty and the rest are skipped.
			If Not Me.mbDirty Then Me.mbDirty = Me.mdtGAGenes.GetChanges IsNot Nothing
			If Not Me.mbDirty Then Me.mbDirty = Me.mdtSystemParams.GetChanges IsNot Nothing
			If Not Me.mbDirty Then Me.mbDirty = Me.mdsData.GetChanges IsNot Nothing
			If Not Me.mbDirty Then Me.mbDirty = Me.mdtFilters.GetChanges IsNot Nothing
			If Not Me.mbDirty Then Me.mbDirty = Me.mdtFiltersParams.GetChanges IsNot Nothing
			If Not Me.mbDirty Then Me.mbDirty = Me.mdsFiltersData.GetChanges IsNot Nothing


			If Me.mbDirty Then
				' A dirty block has its cached signals for this ID and strategy removed. A clean
				' block only refreshes its rules.
				goGlobals.Utility.RemoveGASignalsFromCache(Me.msUniqueID, sStrategyName)
			Else
				' get rules (mainly for knowlegde base
				Me.GetRules(Nothing)
			End If
			' ver 4.3.586 end changes
		End If

		' When the solver reports a non-empty grid, the data-collection-complete flag is cleared,
		' whether or not the dialog was confirmed.
		If Me.mbDataCollectionComplete Then
			Dim bRegenerateL, bRegenerateS, bGridEmpty As Boolean
			oGA.CheckKBs(bRegenerateL, bRegenerateS, bGridEmpty)
			If Not bGridEmpty Then _
			 Me.mbDataCollectionComplete = False
		End If

		If bSaveSettings Then
			' create VBA code from datatables
			SaveInputScripts(Me.mdtGAGenes, Me.msVBATargetLong, Me.msVBATargetShort, Me.msVBARootName, _
			 Me.msVBARootName & "Gene", sStrategyName, OSUtility.enuAIType.eGeneticAlgorithm, True, False, hshGeneScripts)

			' The filter pass gets the set filled by the gene pass, as in SaveScripts, but here
			' its last Boolean argument is True.
			SaveInputScripts(Me.mdtFilters, "", "", _
							 Me.msVBARootName, _
							 Me.msVBARootName & "Filter", _
							 sStrategyName, _
							 OSUtility.enuAIType.eGeneticAlgorithm, True, True, hshGeneScripts)
		End If

		' dispose/free memory
		oFrm.Dispose()

		' ver 4.3.336 SRM end changes
	End Sub

	''' <summary>
	''' Drops each of the block's tables only if it exists, so a block that was never saved, or was
	''' partly saved, does not raise here. It also drops a table named just msUniqueID.
	''' </summary>
	Public Overrides Sub DeleteSettings(ByVal sPath As String)

		Const sPROCEDURE As String = "DeleteSettings"
		Dim sFilename As String = String.Empty
		Dim oDB As CADOConnection = Nothing

		Try
			' delete datatables
			oDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
			' ver 4.0.837 - SRM
			oDB.Open()
			If oDB.TableExists(Me.msUniqueID & GENES_TABLE) Then _
			 oDB.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_GAGenes]")
			If oDB.TableExists(Me.msUniqueID & SYSTEMPARAMS_TABLE) Then _
			 oDB.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_SystemParams]")
			If oDB.TableExists(Me.msUniqueID & FILTERS_TABLE) Then _
			 oDB.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_DataFilters]")
			If oDB.TableExists(Me.msUniqueID & FILTERSPARAMS_TABLE) Then _
			 oDB.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "_FilterParams]")
			' ver 4.0.837 - SRM
			If oDB.TableExists(Me.msUniqueID) Then oDB.ExecuteNonQuery("DROP TABLE [" & Me.msUniqueID & "]")
			oDB.Close()
			oDB.Dispose()
			oDB = Nothing

			' delete the data
			Me.moGeneticAlgorithm.Path = sPath
			' The solver is pointed at this file and block ID before DeleteResults runs.
			Me.moGeneticAlgorithm.Name = Me.msUniqueID

			' ver 4.3.811 begin changes
			Me.DeleteResults()
			' ver 4.3.811 end changes

			' delete VBA project for this block
			Dim sShortStrategyName As String = Path.GetFileNameWithoutExtension(sPath)
			Me.msVBARootName = OSVBA.CIDE.ScriptNameFix(sShortStrategyName & "_" & Me.msUniqueID & "_")

			' Nothing is passed as the name set, so no names are handed over to be kept for this
			' root name.
			CStrategyManager.DeleteScriptsOfThisBlock(sShortStrategyName, Me.msVBARootName, Nothing)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		Finally
			' After a normal run oDB is already Nothing, so this disposes only when an exception
			' was logged partway through.
			If oDB IsNot Nothing Then oDB.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Rebuilds mcolTimeframes as a SortedList keyed by each CPeriod, with a CPeriod as its
	''' comparer. It reads nNumPCs entries from the two arrays. Zero gives an empty list.
	''' </summary>
	Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() _
	 As enuPeriodicity, ByRef anCompression() As Short)

		Const sPROCEDURE As String = "SetTimeFrames"
		Dim sFilename As String = String.Empty

		Try
			mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
			Dim oPeriod As CPeriod

			For i As Integer = 0 To nNumPCs - 1
				oPeriod = New CPeriod(CType(anPeriodicity.GetValue(i), enuPeriodicity), CType(anCompression.GetValue(i), Short))
				' Two entries that the comparer finds equal make SortedList.Add throw. That leaves
				' the earlier periods in the list and ends the loop through the catch.
				mcolTimeframes.Add(oPeriod, oPeriod)
			Next

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException( _
			System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFilename)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sFilename, False)
		End Try

	End Sub


End Class
