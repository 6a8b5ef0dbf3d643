' Upgrades the per-block database schema of the genetic-algorithm signals block from older
' layouts, and declares the enums and the symbol-filter structure the block uses. Each conversion
' step works on tables named from msUniqueID plus a suffix, checks TableExists or FieldExists
' before altering, and sends raw SQL through the CADOConnection. Several steps also call
' moGeneticAlgorithm.DeleteSamples and clear mbDataCollectionComplete, so stored samples are
' discarded and data collection must run again on the new layout. TypeSymbolFilter reads and
' writes its filter mode, group and sorted symbol list in one INI section.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports OSUtility
Imports OSUtility.modGlobals
Imports OSUtility.modTypes
Imports OSUtility.modDebug
Imports OSUtility.modStatistics
Imports OSUtility.modAppUtils
Imports OSUtility.modAIUtils
Imports OSUtility.modDBUtils
Imports OSUtility.modAITypes

Imports EldeLin
Imports EldeLin.CStrategyBlockBase
Imports EldeLin.modDateUtils
Imports EldeLin.modGeneralUtils

Imports EldeLin.CTimingSpecs
Imports EldeLin.modLocalize

Imports EldeLin.CEnableDisable

Partial Public Class CBlockGASignals
	Inherits CStrategyBlockBase
	Implements ISerializable
	Implements IDisposable


#Region "Handle Upgrade - 2006 R1 -> 2006 R2 (GA)"

#End Region

#Region "Handle Upgrade - 2005 R1 -> 2005 R2"

	''' <summary>
	''' Splits the single rule grid table into a long copy and a short copy, then drops the
	''' original. Both copies get identical structure and data, so long and short rules start from
	''' the same grid.
	''' </summary>
	Private Sub ConvertFrom2005R1to2005R2(ByVal oConn As CADOConnection, ByVal oIni As CIni)

		Dim sRules As String
		Dim sRulesL As String
		Dim sRulesS As String
		Dim sSQL As String
		Dim nMaximumCoder As Short
		Dim i As Short

		sRules = msUniqueID & "_Grid"
		sRulesL = msUniqueID & "_Grid-L"
		sRulesS = msUniqueID & "_Grid-S"

		moGeneticAlgorithm.DeleteSamples()

		' The highest Bound column index is the discretization setting minus 2. With the default
		' of 8 this gives 6, so the loops below alter Bound0 through Bound6, seven columns.
		nMaximumCoder = CShort(oIni.LoadData("GASettings", "Discretization", 8) - 2)
		If oConn.TableExists(sRules) Then
			' SELECT INTO copies rows and column types but not keys or NOT NULL constraints, which
			' is why the primary key and NOT NULL rules are added back one statement at a time.
			sSQL = "SELECT * INTO [" & sRulesL & "] FROM [" & sRules & "]"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesL & "] ADD PRIMARY KEY ([ID])"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesL & "] ALTER [ID] INT NOT NULL"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesL & "] ALTER [Type] INT NOT NULL"
			oConn.ExecuteNonQuery(sSQL)
			For i = 0 To nMaximumCoder
				sSQL = "ALTER TABLE [" & sRulesL & "] ALTER [Bound" & CStr(i) & "] FLOAT NOT NULL"
				oConn.ExecuteNonQuery(sSQL)
			Next i

			sSQL = "SELECT * INTO [" & sRulesS & "] FROM [" & sRules & "]"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesS & "] ADD PRIMARY KEY ([ID])"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesS & "] ALTER [ID] INT NOT NULL"
			oConn.ExecuteNonQuery(sSQL)
			sSQL = "ALTER TABLE [" & sRulesS & "] ALTER [Type] INT NOT NULL"
			oConn.ExecuteNonQuery(sSQL)
			For i = 0 To nMaximumCoder
				sSQL = "ALTER TABLE [" & sRulesS & "] ALTER [Bound" & CStr(i) & "] FLOAT NOT NULL"
				oConn.ExecuteNonQuery(sSQL)
			Next i

			' The source table is dropped only after both copies exist; dropping it earlier would
			' lose the rule data.
			sSQL = "DROP TABLE [" & sRules & "]"
			oConn.ExecuteNonQuery(sSQL)

		End If

	End Sub

#End Region

#Region "Handle Upgrade - 2005 R2Experimental -> 2005 R2"

	''' <summary>
	''' Replaces the generic "Moving Average" measurement, whose variant was held in a separate Type
	''' parameter, with one measurement name per variant.
	''' </summary>
	Private Sub ConvertFrom2005R2to2005R2E(ByVal oConn As CADOConnection)

		' Index order matches enuMAType, so a stored Type of 2 becomes "Moving Average
		' (Triangular)". A stored value outside 0 to 3 makes the array lookup raise an index
		' exception.
		Dim asMATypes() As String = {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
		Dim sSQL As String
		Dim sMeasurements As String
		Dim sParameters As String
		Dim oTable As DataTable
		Dim oParams As DataTable
		Dim i As Integer
		Dim sName As String
		Dim nValue As Integer


		sMeasurements = msUniqueID & "_Measurements"
		sParameters = msUniqueID & "_Parameters"

		If oConn.TableExists(sMeasurements) Then
			sSQL = "SELECT * FROM [" & sMeasurements & "] WHERE [Measurement]='Moving Average'"
			oTable = oConn.GetDataTable(sSQL, sMeasurements)
			If oTable.Rows.Count > 0 Then
				For i = 0 To oTable.Rows.Count - 1
					sName = CStr(oTable.Rows(i).Item("Name"))
					sSQL = "SELECT * FROM [" & sParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND ParameterName = 'Type'"
					oParams = oConn.GetDataTable(sSQL, sParameters)
					' Measurements without a Type parameter row are left unchanged.
					If oParams.Rows.Count > 0 Then
						nValue = CInt(oParams.Rows(0)("Value"))
						' The Type parameter is removed once its value has been read into nValue,
						' because the variant is now carried by the measurement name set below.
						sSQL = "DELETE * FROM [" & sParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
						oConn.ExecuteNonQuery(sSQL)
						sSQL = "UPDATE [" & sParameters & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
						oConn.ExecuteNonQuery(sSQL)
						sSQL = "UPDATE [" & sMeasurements & "] SET [Measurement] = '" & SQLFixup(asMATypes(nValue)) & "' WHERE Name='" & SQLFixup(sName) & "'"
						oConn.ExecuteNonQuery(sSQL)
					End If
				Next i
			End If

		End If

	End Sub

#End Region

#Region "Handle Upgrade - 2005 R2E -> 2005 R3"

	Private Sub ConvertFrom2005R2Eto2005R3(ByVal oConn As CADOConnection)

		Dim sTable As String

		'Execute command to add SignalType to Data table if not present
		sTable = msUniqueID & "_Data"
		If oConn.TableExists(sTable) Then
			If Not oConn.FieldExists(sTable, "SignalType") Then
				' The NOT NULL column is added first and then every existing row is set to 0,
				' giving old data a defined signal type.
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SignalType] INT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SignalType]=0")
			End If
		End If

		'Set that data table cannot be reexamined
		moGeneticAlgorithm.DeleteSamples()
		mbDataCollectionComplete = False

	End Sub

#End Region

#Region "Handle Upgrade - 2006 R1 -> 2006 R2 (GA)"

	''' <summary>
	''' Ensures the genes and system-parameter tables exist, then runs the shared ConvertToOT2006
	''' conversion with import enabled. The samples are cleared afterwards so data is collected
	''' again under the converted layout.
	''' </summary>
	Private Sub ConvertFrom2005R3to2006R1(ByVal oConn As CADOConnection, ByVal oIni As CIni)

		Dim bImport As Boolean

		bImport = True
		If Not oConn.TableExists(msUniqueID & GENES_TABLE) Then
			CreateGAGenesTable2006(oConn)
		End If
		If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
			CreateSystemParamsTable(oConn, SYSTEMPARAMS_TABLE)
		End If
		ConvertToOT2006(oConn, msUniqueID, bImport, msStrategyPath)

		moGeneticAlgorithm.DeleteSamples()
		mbDataCollectionComplete = False

	End Sub

#End Region

#Region "Handle Upgrade - 2006 R2 - Experimental"

	''' <summary>
	''' Adds the per-direction disable flags and iteration counts to the genes table. Each column is
	''' guarded by FieldExists, so running the step again leaves existing columns and values
	''' untouched.
	''' </summary>
	Private Sub ConvertFrom2006R1to2006R2E(ByVal oConn As CADOConnection)

		Dim sGenes As String
		Dim sInfo As String
		Dim nIterations As Integer
		Dim oNewGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm
		Dim bResult As Boolean

		' A separate solver object, given this block's strategy path and unique ID as Path and
		' Name, is used only to read the iteration counts already recorded for this block.
		oNewGA = New OSGeneticAlgorithmSolver.CGeneticAlgorithm
		oNewGA.Path = msStrategyPath
		oNewGA.Name = msUniqueID

		sGenes = msUniqueID & GENES_TABLE
		If oConn.TableExists(sGenes) Then
			If Not oConn.FieldExists(sGenes, "DisabledLong") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sGenes & "] ADD [DisabledLong] BIT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sGenes & "] SET [DisabledLong] = False")
			End If
			If Not oConn.FieldExists(sGenes, "DisabledShort") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sGenes & "] ADD [DisabledShort] BIT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sGenes & "] SET [DisabledShort] = False")
			End If
			If Not oConn.FieldExists(sGenes, "IterationsLong") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sGenes & "] ADD [IterationsLong] INT NOT NULL")
				sInfo = msUniqueID & "_Info-L"
				If oConn.TableExists(sInfo) Then
					' The count is read only when the long information table exists; otherwise
					' every row gets 0. The short branch below follows the same rule with _Info-S.
					oNewGA.GetNoOfIterations(True, Date.MinValue, nIterations)
				Else
					nIterations = 0
				End If
				oConn.ExecuteNonQuery("UPDATE [" & sGenes & "] SET [IterationsLong] = " & CStr(nIterations))
			End If
			If Not oConn.FieldExists(sGenes, "IterationsShort") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sGenes & "] ADD [IterationsShort] INT NOT NULL")
				sInfo = msUniqueID & "_Info-S"
				If oConn.TableExists(sInfo) Then
					oNewGA.GetNoOfIterations(False, Date.MinValue, nIterations)
				Else
					nIterations = 0
				End If
				oConn.ExecuteNonQuery("UPDATE [" & sGenes & "] SET [IterationsShort] = " & CStr(nIterations))
			End If
		End If

		oNewGA = Nothing

	End Sub

#End Region

#Region "Handle Upgrade - 2006 R2E -> 2006 R5C"

	''' <summary>
	''' Replaces old risk and excursion columns with new ones and adds SNR columns in the data table
	''' and both rule tables.
	''' </summary>
	Private Sub ConvertFrom2006R2Eto2006R5C(ByVal oConn As CADOConnection)

		Dim sTable As String

		'Add new fields to GA data, rules, information, etc...
		sTable = msUniqueID & "_Data"
		If oConn.TableExists(sTable) Then
			' The replacement column is added and zeroed before the old one is dropped, so old
			' values are not carried over. Checking for the old column makes each replacement
			' happen once.
			If oConn.FieldExists(sTable, "RewardRiskLong") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRiskLong] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRiskLong] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRiskLong]")
			End If
			If oConn.FieldExists(sTable, "RewardRiskShort") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRiskShort] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRiskShort] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRiskShort]")
			End If
			If Not oConn.FieldExists(sTable, "SNRLong") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNRLong] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNRLong] = 0")
			End If
			If Not oConn.FieldExists(sTable, "SNRShort") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNRShort] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNRShort] = 0")
			End If
		End If

		sTable = msUniqueID & "_Rules-L"
		If oConn.TableExists(sTable) Then
			If oConn.FieldExists(sTable, "RewardRisk") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRisk] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRisk] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRisk]")
			End If
			If oConn.FieldExists(sTable, "MaxExcursion") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Excursion] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Excursion] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [MaxExcursion]")
			End If
			If Not oConn.FieldExists(sTable, "SNR") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNR] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNR] = 0")
			End If
		End If

		sTable = msUniqueID & "_Rules-S"
		If oConn.TableExists(sTable) Then
			If oConn.FieldExists(sTable, "RewardRisk") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRisk] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRisk] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRisk]")
			End If
			If oConn.FieldExists(sTable, "MaxExcursion") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Excursion] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Excursion] = 0")
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [MaxExcursion]")
			End If
			If Not oConn.FieldExists(sTable, "SNR") Then
				oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNR] FLOAT NOT NULL")
				oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNR] = 0")
			End If
		End If

	End Sub

#End Region

#Region "Handle Upgrade 2008 R2C -> 2008 R2D"

	''' <summary>
	''' Adds zeroed long and short VBA target columns to the data table whenever the table exists;
	''' there is no FieldExists check here.
	''' </summary>
	Private Sub ConvertFrom2007R3Ato2008R2C(ByVal oConn As CADOConnection)

		Dim sTable As String

		'Add new field to data table for VBATarget/VBATargetLong
		sTable = msUniqueID & "_Data"
		If oConn.TableExists(sTable) Then
			oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [VBATargetLong] FLOAT NOT NULL")
			oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [VBATargetLong] = 0")
			oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [VBATargetShort] FLOAT NOT NULL")
			oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [VBATargetShort] = 0")
		End If

	End Sub

#End Region

#Region "Create table functions (GA specific)"

	Private Sub CreateGAGenesTable2006(ByVal oConn As CADOConnection)

		Dim sSQL As String

		' The table already includes the disable and iteration columns, so the FieldExists checks
		' in the 2006 R2E step skip a table created here.
		sSQL = "CREATE TABLE [" & msUniqueID & "_GAGenes] (" & "[Number]             INT NOT NULL, " & "[Measurement]         TEXT(255) NOT NULL, " & "[Symbol]              TEXT(255) NOT NULL, " & "[Tolerance]           INT NOT NULL, " & "[Signal]              INT NOT NULL, " & "[Type]                INT NOT NULL, " & "[DisabledLong]        BIT NOT NULL, " & "[DisabledShort]       BIT NOT NULL, " & "[IterationsLong]      INT NOT NULL, " & "[IterationsShort]     INT NOT NULL, " & "Primary Key ([Number]))"
		oConn.ExecuteNonQuery(sSQL)

	End Sub

#End Region

	Public Enum enuSymbolFilter
		enuSymbolFilterAll
		enuSymbolFilterCommodityGroup
		enuSymbolFilterSymbolList
	End Enum

	''' <summary>
	''' The first member, enuCustom, has the underlying value 0.
	''' </summary>
	Friend Enum enuCannedAccuracy
		enuCustom
		enuLow
		enuMedium
		enuHigh
	End Enum

	Private Enum enuMAType
		enuExponential
		enuSimple
		enuTriangular
		enuWeighted
	End Enum

	''' <summary>
	''' Symbol filter settings, where nNumCommodities must equal the number of entries used in
	''' asCommodities for Save to write every symbol.
	''' </summary>
	Public Structure TypeSymbolFilter
		Dim nFilter As enuSymbolFilter
		Dim sCommodityGroup As String
		Dim asCommodities() As String
		Dim nNumCommodities As Integer

		Friend Sub Load(ByVal oIni As CIni, ByVal sSection As String)
			Dim i As Integer

			nFilter = CType(oIni.LoadData(sSection, "SymbolFilter", 0), enuSymbolFilter)
			sCommodityGroup = oIni.LoadData(sSection, "CommodityGroup", "")
			nNumCommodities = oIni.LoadData(sSection, "NumCommodities", 0)

			' When the count is 0 this yields a zero-length array, so the loop and the sort do
			' nothing.
			ReDim asCommodities(nNumCommodities - 1)
			For i = 0 To nNumCommodities - 1
				' Symbols are trimmed and upper-cased before sorting, so " es" and "ES" are stored
				' as the same sorted entry.
				asCommodities(i) = oIni.LoadData(sSection, "Commoditiy_" & i.ToString, "").Trim.ToUpper
			Next i
			Array.Sort(asCommodities)

		End Sub

		''' <summary>
		''' Writes the count and then one key per symbol indexed from 0, the same key names that
		''' Load reads, so a saved filter loads back in sorted order.
		''' </summary>
		Friend Sub Save(ByVal oIni As CIni, ByVal sSection As String)
			Dim i As Integer

			oIni.SaveData(sSection, "SymbolFilter", CInt(nFilter))
			oIni.SaveData(sSection, "CommodityGroup", sCommodityGroup)
			oIni.SaveData(sSection, "NumCommodities", nNumCommodities)

			For i = 0 To nNumCommodities - 1
				oIni.SaveData(sSection, "Commoditiy_" & i.ToString, asCommodities(i))
			Next i

		End Sub

	End Structure

End Class
