' Handles the GA signals block's strategy database tables and ini settings: building, checking,
' loading, saving and clearing them. CreateAllTables builds whichever of the genes,
' system-parameter, filter and filter-parameter tables are missing. ValidateTables checks those
' tables' column types, keys and field counts, and raises an error when the result is False.
' LoadInputs reads the four tables into DataTables and joins each pair into a DataSet linked on
' Number. SaveINISettings writes the genetic algorithm's settings and the block's filter and
' target settings to the ini. ResetGAData, DeleteResults and RemoveEmptyTables clear stored
' results, and CountSamples reads the sample row count through DAO.
Option Strict Off
Option Explicit On

Imports OSUtility.modUtility
Imports OSUtility.modDBUtils
Imports OSUtility.CADOConnection
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports EldeLin
Imports EldeLin.modOTError
Imports MiviVio
Imports OSIndicators
Imports OSUtility
Imports dao

Partial Public Class CBlockGASignals
	Inherits CStrategyBlockBase
	Implements System.Runtime.Serialization.ISerializable, System.IDisposable

	' F0306

	' All System Parameters from the database

	<System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining Or System.Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
	Private Sub ValidateTables(ByVal oConn As CADOConnection)
		Dim bECDeltaExists As Boolean = False
		' bValid gathers the checks with the non-short-circuit And, so each check below still runs
		' after an earlier one has failed. A False then carries through every later And into the
		' final test.
		Dim bValid As Boolean = True


		' Table names are msUniqueID followed by the table constant. Text columns are checked with
		' size 255, and numeric and boolean columns with 0.
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Measurement", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Symbol", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Timeframe", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Dynamic", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Tolerance", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Signal", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Req", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "PreserveGeneLong", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "PreserveGeneShort", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FrequencyDomain", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FDFormula", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "FDParent", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)
		'F0286 Begin
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledLong", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DisabledShort", OleDbType.Boolean, 0, True, False, Nothing)
		' The per-direction statistic columns from here on pass Nothing as the size argument,
		' where the columns above pass 0.
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsLong", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "IterationsShort", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "UsedLong", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "UsedShort", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "RemovedLong", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "RemovedShort", OleDbType.Integer, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaFitnessLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaFitnessShort", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StDevLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StDevShort", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaPPTLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaPPTShort", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevPPTLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevPPTShort", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaHRLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaHRShort", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevHRLong", OleDbType.Double, Nothing, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevHRShort", OleDbType.Double, Nothing, True, False, _
			bECDeltaExists And _
			oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaECLong", OleDbType.Double, Nothing, True, False, Nothing) And _
			oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "DeltaECShort", OleDbType.Double, Nothing, True, False, Nothing) And _
			oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevECLong", OleDbType.Double, Nothing, True, False, Nothing) And _
			oConn.FieldTypeCheck(msUniqueID & GENES_TABLE, "StdevECShort", OleDbType.Double, Nothing, True, False, Nothing))
		'F0286 End


		'F0347 Begin
		bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & GENES_TABLE, New String() {"Number"})
		' The genes table's field count is checked against 38. A new genes column therefore needs
		' both its own FieldTypeCheck above and a matching change to this number.
		bValid = bValid And oConn.NumFieldCheck(msUniqueID & GENES_TABLE, 38)
		'F0347 End

		' GA Parameters table
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
		' The parameter table checks mirror the SQL in CreateSystemParamsTable: integer Number and
		' Parameter, 255-character ParameterName and single-precision Value. Changing that SQL
		' means changing these checks too.
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Parameter", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, "Value", OleDbType.Single, 0, True, False, Nothing)
		' The key is composite, so one row exists per Parameter index per owning Number, as in the
		' Primary Key clause CreateSystemParamsTable writes.
		bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, New String() {"Number", "Parameter"})
		bValid = bValid And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

		' Data Filters Table
		bValid = oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Measurement", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Symbol", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Timeframe", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Dynamic", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Tolerance", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Signal", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Req", OleDbType.Boolean, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERS_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing) 'F0382
		bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & FILTERS_TABLE, New String() {"Number"})
		' The filters table is checked for 9 fields, including the Type column checked just above.
		bValid = bValid And oConn.NumFieldCheck(msUniqueID & FILTERS_TABLE, 9) ' F0382

		' Data Filters Parameters table
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Number", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Parameter", OleDbType.Integer, 0, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "ParameterName", OleDbType.WChar, 255, True, False, Nothing)
		bValid = bValid And oConn.FieldTypeCheck(msUniqueID & FILTERSPARAMS_TABLE, "Value", OleDbType.Single, 0, True, False, Nothing)
		' The filter parameter table has the same four-column layout and composite key as the
		' system parameter table, because CreateSystemParamsTable builds both.
		bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & FILTERSPARAMS_TABLE, New String() {"Number", "Parameter"})
		bValid = bValid And oConn.NumFieldCheck(msUniqueID & FILTERSPARAMS_TABLE, 4)

		If Not bValid Then
			' A schema mismatch surfaces to the caller as a VB error with number -1, not as a
			' return value.
			Err.Raise(-1, "CBlockGASignals.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
		End If
	End Sub

	''' <summary>
	''' Only absent tables are created, so calling this against an existing database leaves its data
	''' in place. The genes and filters tables come from CreateGAGenesTable, told apart by its final
	''' Boolean. Both parameter tables come from CreateSystemParamsTable.
	''' </summary>
	Private Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal oIni As CIni)
		If Not oConn.TableExists(msUniqueID & GENES_TABLE) Then
			OSGeneticAlgorithmSolver.CGeneticAlgorithm.CreateGAGenesTable(oConn, msUniqueID, GENES_TABLE, True)
		End If

		' GA Parameters table
		If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
			CreateSystemParamsTable(oConn, SYSTEMPARAMS_TABLE)
		End If

		' Data Filters Table
		If Not oConn.TableExists(msUniqueID & FILTERS_TABLE) Then
			OSGeneticAlgorithmSolver.CGeneticAlgorithm.CreateGAGenesTable(oConn, msUniqueID, FILTERS_TABLE, False)
		End If

		' Data Filters Parameters table
		If Not oConn.TableExists(msUniqueID & FILTERSPARAMS_TABLE) Then
			CreateSystemParamsTable(oConn, FILTERSPARAMS_TABLE)
		End If
	End Sub


	''' <summary>
	''' Builds the table msUniqueID &amp; sTable with an integer owner Number, an integer Parameter
	''' index, a name of up to 255 characters and a SINGLE Value, all NOT NULL. The two-column
	''' primary key allows one row per index per owner.
	''' </summary>
	Private Sub CreateSystemParamsTable(ByVal oConn As CADOConnection, ByVal sTable As String)
		Dim sSQL As String

		sSQL = "CREATE TABLE [" & msUniqueID & sTable & "] " & _
				"([Number]             INT NOT NULL, " & _
				"[Parameter]           INT NOT NULL, " & _
				"[ParameterName]       TEXT(255) NOT NULL, " & _
				"[Value]               SINGLE NOT NULL, " & _
				"Primary Key ([Number], [Parameter]))"
		oConn.ExecuteNonQuery(sSQL)
	End Sub

	''' <summary>
	''' Replaces every row stored under sName in the _Parameters table with the indicator's current
	''' parameters: one row per index, holding its name and value.
	''' </summary>
	Private Sub AddInputParameter(ByVal oConnection As CADOConnection, ByVal oIndicator As CIndicatorBase, ByVal sName As String)
		Dim nIndex As Integer
		Dim fValue As Single
		Dim sSQL As String

		' F0136

		' Delete all records currently belonging to this filter
		sSQL = "DELETE FROM [" & msUniqueID & "_Parameters]" & _
			" WHERE [Name]='" & SQLFixup(sName) & "'"
		' Deleting first keeps stale rows from surviving a shrink. An indicator saved earlier with
		' 5 parameters and now with 3 ends up with rows 0 to 2 only. If NumParameters is 0, only
		' this delete happens.
		oConnection.ExecuteNonQuery(sSQL)

		' Add the parameters for this filter to the database.
		For nIndex = 0 To oIndicator.NumParameters - 1
			' The index is narrowed with CShort for ParameterValue and ParameterName, so an index
			' above 32767 would overflow.
			fValue = oIndicator.ParameterValue(CShort(nIndex))
			' Strings go through SQLFixup before being embedded in the literal. The single value
			' is written through NumericToUS.
			sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] " & _
				"([Name], [Parameter], [ParameterName], [Value]) " & _
				"VALUES " & _
				"('" & SQLFixup(sName) & "', " & CStr(nIndex) & ", '" & SQLFixup(oIndicator.ParameterName(CShort(nIndex))) & "', " & NumericToUS(fValue) & ")"
			oConnection.ExecuteNonQuery(sSQL)
		Next nIndex
	End Sub

	''' <summary>
	''' Reloads all four tables from the database and rebuilds the two linked DataSets that the rest
	''' of the block reads genes, filters and their parameters from.
	''' </summary>
	Private Sub LoadInputs(ByVal oConnection As CADOConnection)
		' ok, dispose of all our previous values.
		If mdtGAGenes IsNot Nothing Then mdtGAGenes.Dispose()
		' The objects from any earlier load are disposed before the fields are reassigned. Calling
		' this repeatedly therefore releases the previous DataTables and DataSets rather than just
		' dropping the references.
		If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
		If mdsData IsNot Nothing Then mdsData.Dispose()
		If mdtFilters IsNot Nothing Then mdtFilters.Dispose()
		If mdtFiltersParams IsNot Nothing Then mdtFiltersParams.Dispose()
		If mdsFiltersData IsNot Nothing Then mdsFiltersData.Dispose()

		' Get our genetic algorithm parameters.
		'F0287
		mdtGAGenes = oConnection.GetDataTable("SELECT * FROM [" &
			msUniqueID & "_GAGenes] ORDER BY Number ASC", msUniqueID & GENES_TABLE)

		' Get the parameters used to calculate the system signal.
		mdtSystemParams = oConnection.GetDataTable("SELECT * FROM [" &
			msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & SYSTEMPARAMS_TABLE)

		' ConnectTables joins each gene row to its parameter rows on Number inside a DataSet named
		' Parameters. The ORDER BY clauses mean gene 1's parameters 0, 1, 2 come before gene 2's.
		mdsData = CADOConnection.ConnectTables("Parameters", mdtGAGenes, "Number", mdtSystemParams, "Number")

		' Get all the filters in the system.
		mdtFilters = oConnection.GetDataTable("SELECT * FROM [" &
			msUniqueID & "_DataFilters] ORDER BY Number ASC", msUniqueID & FILTERS_TABLE)

		' Get the parameters used for the filters.
		mdtFiltersParams = oConnection.GetDataTable("SELECT * FROM [" &
			msUniqueID & "_FilterParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & FILTERSPARAMS_TABLE)

		' The filters and their parameters are joined the same way, into a separate DataSet.
		mdsFiltersData = CADOConnection.ConnectTables("Parameters", mdtFilters, "Number", mdtFiltersParams, "Number")
	End Sub

	''' <summary>
	''' Puts the genetic algorithm back into a state where it must be run again. It flags a rerun,
	''' then removes the knowledge bases for mcolGenes, both info tables and the collected samples.
	''' </summary>
	Friend Sub ResetGAData()
		' F0105: handling for AutoDoesNotExist
		' F0320: moved from CAutoGASignals to CGASignals so code is available manually.
		' Begin F0299

		With moGeneticAlgorithm
			' ReRun is set before the deletions. SaveINISettings writes this flag under
			' Rerun/Value, so a save after a reset records it.
			.ReRun = True
			.DeleteKBs(mcolGenes, True)
			.DeleteInfoTable(True)
			' DeleteInfoTable is called with both True and False, so both variants of the info
			' table are cleared.
			.DeleteInfoTable(False)
			.DeleteSamples()
		End With

		' End F0299
	End Sub

	''' <summary>
	''' Writes the block's settings to the ini: stops, genetic algorithm options and constraints,
	''' data filter and target choices, the four canned filter sets, validation and tuning flags.
	''' </summary>
	Friend Sub SaveINISettings(ByVal oIni As CIni)
		' Save all the ini settings.
		' see if there are any stops associated with this block, and save them.
		SaveStop(oIni, moStopNBar)
		SaveStop(oIni, moStopNPP)

		With moGeneticAlgorithm
			' Enumerations and numeric counts such as FitnessType, Genes and PopulationSize are
			' stored as plain integers through CInt.
			oIni.SaveData("FitnessType", "Value", CInt(moGeneticAlgorithm.FitnessType))
			oIni.SaveData("GASettings", "RecencyWeighting", .RecencyWeighting)
			oIni.SaveData("GASettings", "WeightingCoefficient", .WeightingCoefficient)
			oIni.SaveData("GASettings", "PenaltyFunction", .PenaltyFunction)
			oIni.SaveData("GASettings", "PenaltyMultiplier", .PenaltyMultiplier)
			oIni.SaveData("GASettings", "ORFilters", .ORFilters)
			oIni.SaveData("Rerun", "Value", .ReRun)
			oIni.SaveData("Samples", "Collected", mbDataCollectionComplete) ' F0138
			oIni.SaveData("TrainBarsCount", "Value", mnTrainBarsCount) 'F0321
			oIni.SaveData("Samples", "StartDate", mdTrainDateStart) 'F0321
			oIni.SaveData("Samples", "EndDate", mdTrainDateEnd) 'F0321
			oIni.SaveData("General", "SettingsDate", mdSettingsDate)
			oIni.SaveData("GASettings", "ECMaxPositions", .ECMaxPositions)
			'F0287 Begin
			oIni.SaveData("GASettings", "AutomaticConstraintTuning", .AutomaticConstraintTuning)
			oIni.SaveData("GASettings", "Automatic", .Automatic)
			oIni.SaveData("GASettings", "NoOfGenes", CInt(.Genes))
			oIni.SaveData("GASettings", "RunFor", CInt(.RunFor))
			oIni.SaveData("GASettings", "Dynamic", .Dynamic)
			oIni.SaveData("GASettings", "DynamicStep", CInt(.DynamicStep))
			oIni.SaveData("GASettings", "DynamicLockTrainedPeriods", .DynamicLockTrainedPeriods)
			oIni.SaveData("GASettings", "DataPeriod", .DataPeriod)
			oIni.SaveData("GASettings", "BarsPriorTo", .BarsPriorTo) 'F0357 added
			oIni.SaveData("GASettings", "LastDate", .LastDate) 'F0508
			oIni.SaveData("GASettings", "DontCare", .DontCare)
			oIni.SaveData("GASettings", "Discretization", CInt(.Discretization))
			' The ini key is NoOfSurvivors while the value comes from NoOfRules. Anything reading
			' this value back has to match the key, not the property name.
			oIni.SaveData("GASettings", "NoOfSurvivors", CInt(.NoOfRules)) 'F0287
			oIni.SaveData("GASettings", "PopulationSize", CInt(.PopulationSize))
			oIni.SaveData("GASettings", "MutationRate", CInt(.MutationRate))
			oIni.SaveData("GASettings", "CombineHits", .CombineHits)
			oIni.SaveData("GASettings", "CombineUpToExit", .CombineUpToExit)
			oIni.SaveData("GASettings", "ConsecutiveBars", .ConsecutiveBars)
			oIni.SaveData("GASettings", "FrequencyDomain", .FrequencyDomain) '<ADV> Frequency Domain Investigation
			oIni.SaveData("GASettings", "Manual", .Manual) 'F0287
			oIni.SaveData("GASettings", "MaxIter", .Iterations)
			oIni.SaveData("GASettings", "Reinitialize", .Reinitialize)
			oIni.SaveData("Constraints", "Profit", .ConstraintMinProfit)
			oIni.SaveData("Constraints", "APR", .ConstraintMinAPR)
			oIni.SaveData("Constraints", "Hits", .ConstraintMinHits)
			oIni.SaveData("Constraints", "MaxHits", .ConstraintMaxHits)
			' The hit constraints are saved both as counts (Hits, MaxHits) and as percentages,
			' with the two AsPercentage flags stored next to them. These values come straight from
			' the algorithm's fields, not from properties.
			oIni.SaveData("Constraints", "HitsPercentage", .mfConstraintMinHitsPercentage)
			oIni.SaveData("Constraints", "MaxHitsPercentage", .mfConstraintMaxHitsPercentage)
			oIni.SaveData("Constraints", "ConstraintMinHitsAsPercentage", .mbConstraintMinHitsAsPercentage)
			oIni.SaveData("Constraints", "ConstraintMaxHitsAsPercentage", .mbConstraintMaxHitsAsPercentage)
			oIni.SaveData("Constraints", "Uniqueness", .ConstraintMinUniqueness)
			oIni.SaveData("Constraints", "HitRate", .ConstraintMinHitRate) 'F0287
			oIni.SaveData("Constraints", "MaxExcursion", .ConstraintMaxExcursion) 'F0287
			oIni.SaveData("Constraints", "NumActiveGenes", .ConstraintMinNumActiveGenes) 'F0287
			oIni.SaveData("Constraints", "MaxGenes", .ConstraintMaxNumActiveGenes) 'F0287
			oIni.SaveData("Constraints", "RewardRisk", .ConstraintMinRewardRisk) 'F0287
			oIni.SaveData("Constraints", "HRProfit", .ConstraintMinHRProfit) 'F0287
			oIni.SaveData("Constraints", "MinEC", .ConstraintMinEC) 'F0347
			oIni.SaveData("Constraints", "EnableProfit", .ConstraintMinProfitEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableAPR", .ConstraintMinAPREnabled) 'F0287
			oIni.SaveData("Constraints", "EnableHits", .ConstraintMinHitsEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableMaxHits", .ConstraintMaxHitsEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableMaxGenes", .ConstraintMaxGenesEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableUniqueness", .ConstraintMinUniquenessEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableHitRate", .ConstraintMinHitRateEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableMaxExcursion", .ConstraintMaxExcursionEnabled) 'F0287
			oIni.SaveData("Constraints", "EnableMinEC", .ConstraintMinECEnabled) 'F0347
			oIni.SaveData("Settings", "AutoDisableGenes", .AutoDisableGenes)
			oIni.SaveData("Settings", "AutoDisablePercent", .AutoDisablePercent)
			oIni.SaveData("Settings", "AutoDisableHighest", .AutoDisableHighest)
			oIni.SaveData("Settings", "AutoDisableMetric", .AutoDisableMetric)
			oIni.SaveData("Settings", "ShowDisableLong", .ShowDisableLong)
			'F0287 End
		End With


		' From here the values come from the block's own fields rather than the genetic algorithm
		' object.
		oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong) 'F0306
		oIni.SaveData("Settings", "VBATargetShort", msVBATargetShort)
		' F0260
		oIni.SaveData("Settings", "DataFilterLong", msDataFilterLong)
		oIni.SaveData("Settings", "DataFilterShort", msDataFilterShort)
		oIni.SaveData("Settings", "DataFilterLongSymbol", msDataFilterLongSymbol)
		oIni.SaveData("Settings", "DataFilterShortSymbol", msDataFilterShortSymbol)
		oIni.SaveData("Settings", "DataFilterLongTimeframe", mnDataFilterLongTimeframe)
		oIni.SaveData("Settings", "DataFilterShortTimeframe", mnDataFilterShortTimeframe)
		oIni.SaveData("Settings", "DataFilterLongTFDynamic", mbDataFilterLongTFDynamic)
		oIni.SaveData("Settings", "DataFilterShortTFDynamic", mbDataFilterShortTFDynamic)
		oIni.SaveData("General", "CannedSetting", CInt(mnCannedSetting))

		' F0287
		SaveFilter(matCannedSettings(0), oIni, "Filters")
		SaveFilter(matCannedSettings(1), oIni, "Filters_Low")
		SaveFilter(matCannedSettings(2), oIni, "Filters_Medium")
		SaveFilter(matCannedSettings(3), oIni, "Filters_High")

		' The symbol filter writes its own keys under the SymbolFilter section.
		mtSymbolFilter.Save(oIni, "SymbolFilter")

		' F0274
		oIni.SaveData("Filters", "EnableRuleNumberFilter", moGeneticAlgorithm.FilterRuleNumberEnabled)
		oIni.SaveData("Filters", "RuleNumberFilter", moGeneticAlgorithm.FilterRuleNumber)

		' F0181: Save the ShowDate so report will open to this date.
		oIni.SaveData("Settings", "ShowDate", mdSelectedDate)

		' Training notes / validation
		' F0585
		oIni.SaveData("GASettings", "Training_EnableValidation", moGeneticAlgorithm.mbTraining_EnableValidation)
		oIni.SaveData("GASettings", "DataSetValidationMethod", CInt(moGeneticAlgorithm.mnDataSetValidationMethod))
		oIni.SaveData("GASettings", "NumValidationDataSets", moGeneticAlgorithm.mnNumValidationDataSets)
		oIni.SaveData("GASettings", "ValidationTrainingNumBars", moGeneticAlgorithm.mnValidationTrainingNumBars) 'F0646
		oIni.SaveData("GASettings", "ValidateNumBars", moGeneticAlgorithm.mnValidateNumBars)

		oIni.SaveData("GASettings", "AutoInputs", moGeneticAlgorithm.AutoInputs)
		oIni.SaveData("GASettings", "UploadInputStats", moGeneticAlgorithm.UploadInputStatsEnabled) ' F0882

		oIni.SaveData("GASettings", "AutoInputsMaxInputs", moGeneticAlgorithm.AutoInputsMaxInputs)
		oIni.SaveData("GASettings", "AutoInputsNumInputReplacement", moGeneticAlgorithm.AutoInputsNumInputReplacement)
		'F0704
		oIni.SaveData("Tuning", "TunePPT", moGeneticAlgorithm.mbTuning_TunePPT)
		oIni.SaveData("Tuning", "TuneHR", moGeneticAlgorithm.mbTuning_TuneHR)
		oIni.SaveData("Tuning", "TuneEC", moGeneticAlgorithm.mbTuning_TuneEC)
		oIni.SaveData("Tuning", "TuneAPR", moGeneticAlgorithm.mbTuning_TuneAPR)
		oIni.SaveData("Tuning", "TuneUniqueness", moGeneticAlgorithm.mbTuning_TuneUniqueness)
		oIni.SaveData("Tuning", "TuneHits", moGeneticAlgorithm.mbTuning_TuneHits)

	End Sub

	''' <summary>
	''' Removes the knowledge bases and samples and then compacts the strategy file. Unlike
	''' ResetGAData, it leaves ReRun and the info tables alone. No compaction happens when
	''' msStrategyPath is Nothing.
	''' </summary>
	Private Sub DeleteResults()
		' F0323
		moGeneticAlgorithm.DeleteKBs(mcolGenes, True)
		moGeneticAlgorithm.DeleteSamples()
		If msStrategyPath IsNot Nothing Then DBCompact(msStrategyPath)
	End Sub

	'F0261
	Friend ReadOnly Property UserDataFilters As HashSet(Of String)
		Get
			' This returns the block's own HashSet instance, so a caller that adds or removes
			' entries changes the block's collection directly.
			Return mcolUserDataFilters
		End Get
	End Property

	Friend ReadOnly Property GADynamic As Boolean
		Get
			' This reads straight through to the genetic algorithm, so it always reflects the
			' algorithm's current setting.
			Return moGeneticAlgorithm.Dynamic
		End Get
	End Property

	'F0409
	Friend ReadOnly Property GAStopManually As Boolean
		Get
			Return moGeneticAlgorithm.Manual
		End Get
	End Property
	'F0409

	Public Property Statistic() As Integer
		Get
			' F0321
			Dim sMessage As String = String.Empty

			Try

				' The Catch runs only when FilterNativeException returns True; any other exception
				' propagates. When it does catch, the getter reaches End Get without a Return and
				' so yields 0.
				Return mnStatistic
				'end F0321
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
				' The stack trace is logged with whatever FilterNativeException left in sMessage
				' appended as native exception detail.
				LogError(ex, Err.Number,
				 Err.Description, ex.StackTrace &
				 vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
			End Try
		End Get
		Set(ByVal Value As Integer)
			mnStatistic = Value
		End Set
	End Property

	Public Property Calculation() As Integer
		Get
			' F0321
			Dim sMessage As String = String.Empty

			Try

				' Same pattern as Statistic: a caught native exception is logged, and the getter
				' then returns 0.
				Return mnCalculation
				'end F0321
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
				LogError(ex, Err.Number,
				 Err.Description, ex.StackTrace &
				 vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMessage, False)
			End Try
		End Get
		Set(ByVal Value As Integer)
			mnCalculation = Value
		End Set
	End Property

	''' <summary>
	''' Tests the permissions in order and returns True at the first one granted. The two ARM5
	''' checks are called only when the block's matching flag is set, because of AndAlso. If none
	''' apply, the result is False.
	''' </summary>
	Private Function AnalysisAuthorized(nSymbolType As enuSymbolType) As Boolean
		' F0292 - done in a function so the same code is not duplicated in multiple places.
		Dim bAuthorized As Boolean

		If goSecurity.AuthorizedARM3(nSymbolType) Then
			bAuthorized = True
		ElseIf mbSecurityARMStocksLiquid AndAlso goSecurity.AuthorizedARM5StocksLiquid() Then
			bAuthorized = True
		ElseIf mbSecurityARMStocksRTM AndAlso goSecurity.AuthorizedARM5StocksRTM() Then
			bAuthorized = True
		Else
			bAuthorized = False
		End If

		Return bAuthorized
	End Function

	''' <summary>
	''' Counts the rows of the msUniqueID_Data table by opening the strategy file directly through
	''' DAO, non-exclusive and not read-only, rather than through the ADO connection.
	''' </summary>
	Private Function CountSamples() As Integer
		Dim nCount As Integer
		Dim sDataTable As String
		Dim sSQL As String
		Dim oDB As Database
		Dim oRS As Recordset

		oDB = goDBEngine().OpenDatabase(msStrategyPath, False, False)

		sDataTable = msUniqueID & "_Data"

		sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sDataTable & "]"
		oRS = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

		' The COUNT(*) result is read by its alias RecNum and converted with CInt.
		nCount = CInt(oRS.Fields.Item("RecNum").Value)

		' The recordset is closed before its database, and both are closed before the count is
		' returned.
		oRS.Close()
		oDB.Close()

		Return nCount
	End Function

	''' <summary>
	''' Drops the sample data table when it exists but holds no rows. A missing table or one with
	''' rows is left untouched.
	''' </summary>
	Private Sub RemoveEmptyTables(ByVal oConn As CADOConnection)
		Dim sDataTable As String
		Dim bDataTableOK As Boolean

		sDataTable = msUniqueID & "_Data"
		' The ADO connection is open only for the existence check and is closed again before
		' CountSamples opens the same file through DAO.
		oConn.Open()
		bDataTableOK = oConn.TableExists(sDataTable)
		oConn.Close()

		' AndAlso means CountSamples runs only when the table exists. A table with 0 rows is
		' dropped, and one with 12 rows is kept.
		If bDataTableOK AndAlso CountSamples() <= 0 Then
			oConn.Open()
			oConn.ExecuteNonQuery("DROP TABLE [" & sDataTable & "]")
			oConn.Close()
		End If
	End Sub

End Class
