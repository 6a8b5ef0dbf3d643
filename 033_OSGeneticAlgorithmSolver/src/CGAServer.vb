' Talks to the GaltaTo SOAP web service for the genetic-algorithm solver through shared methods
' that each create their own client. Input statistics move both ways: SaveInputStatsToServer
' creates or clears a run and then uploads one record per qualifying gene for one side, and
' DownloadInputs pages the server's inputs back into a hash-keyed sorted list.
' UploadHighQualityRuleToServer builds an XML description of one chromosome, its genes and the
' strategy's data filters read from a local database file, then sends it with summary statistics.
' NCLubServerEnabled returns the service's NClubServerEnabled answer for the current customer, and
' customer details come from goGlobals and goProfile.
Imports OSUtility
Imports EldeLin

Public Class CGAServer
	Private Const OT_SITE_KEY As String = "YOUR_SITE_KEY"	'This key must be sent via web service and it needs to match our internal key to use the service

	''' <summary>
	''' Callback for progress text; SaveInputStatsToServer calls it once per gene, skipped genes
	''' included.
	''' </summary>
	Friend Delegate Sub DelegateDisplayStatus(ByVal sStatus As String)

	''' <summary>
	''' Sent to the service as the table ID argument, with enuDirty = 1, enuClean = 2 and enuHans =
	''' 3.
	''' </summary>
	Enum enuTable
		enuDirty = 1
		enuClean
		enuHans
	End Enum

	Friend Shared Sub SaveInputStatsToServer(ByVal nTableID As enuTable, ByRef nRunID As Integer, ByVal atGenes() As TypeInput, ByVal bLong As Boolean, ByVal sStrategy As String, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer, ByVal delDisplayStatus As DelegateDisplayStatus)
		Dim oGAServer As New GaltaTo.GaltaToSoapClient("GaltaToSoap")

		If dTrainingPeriodStart = Nothing Then dTrainingPeriodStart = #1/1/1970#	'DateTime can't serialize Nothing to .NET 2005
		If dTrainingPeriodEnd = Nothing Then dTrainingPeriodEnd = #1/1/1970#

		' nRunID is ByRef: zero makes the service create a run from the given settings and the new
		' ID is written back to the caller, while a non-zero ID reuses that run and first deletes
		' its stored input stats so this upload replaces them rather than adding to them. Nothing
		' here catches service errors, so they reach the caller.
		If nRunID = 0 Then
			nRunID = oGAServer.GACreateRunIDEx(nTableID, goGlobals.CustNum, goProfile.Name, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules)
		Else
			oGAServer.GADeleteInputStatsEx(nTableID, nRunID, goGlobals.CustNum)
		End If

		' The progress text counts from 0 to Length - 1, so ten genes show 0/9 through 9/9.
		For nGene As Integer = 0 To atGenes.Length - 1
			delDisplayStatus("Uploading input statistics to the server " & nGene & "/" & atGenes.Length - 1)
			With atGenes(nGene)
				' The negated chain is true when nType is enuDynamicComb, enuDynamicLimitOrder or
				' enuDynamicStopLoss; enuFrequency is also accepted, and every other type is
				' skipped.
				If (Not ((.nType <> enuAIMeasurementType.enuDynamicComb) AndAlso (.nType <> enuAIMeasurementType.enuDynamicLimitOrder) AndAlso (.nType <> enuAIMeasurementType.enuDynamicStopLoss))) OrElse (.nType = enuAIMeasurementType.enuFrequency) Then
					' AndAlso binds tighter than OrElse, so this reads as (long side with
					' nIterationsLong > 0) or (short side with nIterationsShort > 0); genes never
					' tried on the chosen side are not sent.
					If ((bLong = True) AndAlso (.nIterationsLong > 0)) OrElse (bLong = False) AndAlso (.nIterationsShort > 0) Then
						' Nothing strings are sent as empty text, tab and vertical-tab characters
						' are stripped from the formula, and each statistic comes from the Long or
						' Short field matching bLong.
						oGAServer.GASaveInputStatsEx(nTableID, nRunID, bLong, If(.sFormula Is Nothing, "", .sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")), .nType, If(.sSymbol Is Nothing, "", .sSymbol), .bRequired, If(.sCondition Is Nothing, "", .sCondition), TimeframeToString(.nTimeframe), If(bLong = True, .nIterationsLong, .nIterationsShort), If(bLong = True, .nUsedLong, .nUsedShort), If(bLong = True, .nRemovedLong, .nRemovedShort), If(bLong = True, .dDeltaPPTLong, .dDeltaPPTShort), If(bLong = True, .dStDevPPTLong, .dStDevPPTShort), If(bLong = True, .dDeltaHRLong, .dDeltaHRShort), If(bLong = True, .dStDevHRLong, .dStDevHRShort), If(bLong = True, .dDeltaECLong, .dDeltaECShort), If(bLong = True, .dStDevECLong, .dStDevECShort))
					End If
				End If
			End With
		Next
	End Sub
	Friend Shared Function DownloadInputs(ByVal nTableID As enuTable, ByVal bLong As Boolean) As SortedList(Of String, CInputTracking)
		Dim oGAServer As New GaltaTo.GaltaToSoapClient("GaltaToSoap")

		Dim colInputs As New SortedList(Of String, CInputTracking)
		Dim oInput As CInputTracking
		Dim nNumInputs As Integer
		Dim oInputHash As GaltaTo.ArrayOfString = Nothing
		Dim oInputFormula As GaltaTo.ArrayOfString = Nothing
		Dim oInputSymbol As GaltaTo.ArrayOfString = Nothing
		Dim oInputType As GaltaTo.ArrayOfInt = Nothing
		Dim oInputConditionName As GaltaTo.ArrayOfString = Nothing
		Dim oDeltaPPTLong As GaltaTo.ArrayOfFloat = Nothing
		Dim oStDevPPTLong As GaltaTo.ArrayOfInt = Nothing
		Dim oDeltaHRLong As GaltaTo.ArrayOfFloat = Nothing
		Dim oStDevHRLong As GaltaTo.ArrayOfInt = Nothing
		Dim oDeltaPPTShort As GaltaTo.ArrayOfFloat = Nothing
		Dim oStDevPPTShort As GaltaTo.ArrayOfInt = Nothing

		Dim sLastHash As String = ""

		' Pages through the server 1000 inputs at a time: sLastHash, empty on the first call and
		' then the hash of the last input added, marks where the previous page ended, and the
		' ByRef arrays are refilled with the next page. The loop stops at the first call that
		' returns zero rows, so an empty server yields an empty list.
		Do
			' The count is appended only once at least one input has arrived.
			goProcess.ProcessMajor = "Downloading Server Inputs (" & If(bLong, "Longs", "Shorts") & ")" & If(colInputs.Count > 0, ": " & colInputs.Count, "")
			goProcess.DoEvents(False)
			nNumInputs = oGAServer.GAGetInputsEx(nTableID, 1000, bLong, sLastHash, oInputHash, oInputFormula, oInputSymbol, oInputType, oInputConditionName, oDeltaPPTLong, oStDevPPTLong, oDeltaHRLong, oStDevHRLong, oDeltaPPTShort, oStDevPPTShort)
			For i As Integer = 0 To nNumInputs - 1
				' Both long and short statistics are passed to each CInputTracking whatever bLong
				' is.
				oInput = New CInputTracking(oInputConditionName(i), bLong, oInputHash(i), oInputFormula(i), oInputSymbol(i), oInputType(i), oDeltaPPTLong(i), oStDevPPTLong(i), oDeltaHRLong(i), oStDevHRLong(i), oDeltaPPTShort(i), oStDevPPTShort(i))
				' Keyed by input hash; SortedList.Add throws ArgumentException if the service
				' returns a hash already in the list, and no handler here catches it.
				colInputs.Add(oInput.msInputHash, oInput)
				sLastHash = oInput.msInputHash
			Next i
		Loop While nNumInputs > 0

		DownloadInputs = colInputs
	End Function
	''' <summary>
	''' Examples: 0 gives "Current", 3 gives "Current +3", -2 gives "Current -2".
	''' </summary>
	Private Shared Function TimeframeToString(ByVal nTimeframe As Integer) As String
		TimeframeToString = "Current"
		If nTimeframe > 0 Then
			TimeframeToString = TimeframeToString & " +" & nTimeframe
		ElseIf nTimeframe < 0 Then
			TimeframeToString = TimeframeToString & " -" & System.Math.Abs(nTimeframe)
		End If
	End Function
	''' <summary>
	''' Returns False when the call fails and the native-exception filter takes the error, because
	''' the function's value is then never assigned; the error is logged.
	''' </summary>
	Public Shared Function NCLubServerEnabled() As Boolean
		Dim sProcedure As String = ""
		Try
			Dim oGAServer As New GaltaTo.GaltaToSoapClient("GaltaToSoap")
			' Sends the customer number, DalrizaId and the site key constant with the check.
			NCLubServerEnabled = oGAServer.NClubServerEnabled(goGlobals.CustNum, goGlobals.DalrizaId, OT_SITE_KEY)
		Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
			LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
		End Try
	End Function

	Public Shared Sub UploadHighQualityRuleToServer(ByVal bLong As Boolean, ByVal oRule As CChromosome, ByVal sPath As String, ByVal sName As String, ByVal sTimeFrame As String, ByVal sFitnessType As String, ByVal nDataSetValidationMethod As CGADataSet.EnumDataSetMethod, ByVal nNumValidationDataSets As Integer, ByVal nValidationTrainingNumBars As Integer, ByVal nValidateNumBars As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumDataSamples As Integer, ByVal nDiscretization As Integer, ByVal colGeneMapping As SortedList(Of Integer, Integer), ByVal atGenes() As TypeInput, ByVal afGrid(,) As Single)
		Dim sProcedure As String = ""
		Try
			Dim oGAServer As GaltaTo.GaltaToSoapClient
			Dim sBuffer As System.Text.StringBuilder
			Dim oWriter As System.Xml.XmlWriter
			Dim nActualNumGenes As Integer
			Dim nGeneIndex As Integer
			Dim nMappedGene As Integer
			Dim nGene As Integer
			Dim sSQL As String
			Dim nNumDataFilters As Integer
			Dim nNumParams As Integer
			Dim sRuleXML As String
			Dim sCommaGenes As String

			'Convert the TypeInput to an XML document
			sBuffer = New System.Text.StringBuilder
			sCommaGenes = ""
			' This first pass only counts, because NumGenes goes on the Genes element before any
			' gene element is written. A gene counts when its signal is not the opposite side's
			' and its mapped chromosome slot is not -1.
			For nGene = 0 To atGenes.Length - 1
				If atGenes(nGene).nSignal <> If(bLong = True, enuAISignalType.enuShort, enuAISignalType.enuLong) Then	  'The Long system will have 1 = Long where the Short system will have 2 = Short and vice versa
					' colGeneMapping maps the gene's nNumber to a 1-based chromosome slot, hence
					' the - 1; for example, number 7 mapped to 3 reads oRule.Genes(2). A number
					' missing from the map makes Item throw, which ends the method in the handler
					' below.
					nMappedGene = colGeneMapping.Item(atGenes(nGene).nNumber) - 1
					If oRule.Genes(nMappedGene) <> -1 Then nActualNumGenes += 1
				End If
			Next
			' The XmlWriter writes into sBuffer through this StringWriter, and sRuleXML is read
			' only after oWriter.Close, so all buffered output is in the StringBuilder by then.
			Using oStringWriter As New System.IO.StringWriter(sBuffer)
				oWriter = System.Xml.XmlWriter.Create(oStringWriter)
				oWriter.WriteStartDocument()
				oWriter.WriteStartElement("Rule")
				oWriter.WriteStartElement("Training")
				oWriter.WriteAttributeString("StrategyName", System.IO.Path.GetFileNameWithoutExtension(sPath))
				oWriter.WriteAttributeString("Validation_Method", nDataSetValidationMethod.ToString())
				oWriter.WriteAttributeString("nNumValidationPeriods", nNumValidationDataSets.ToString())
				oWriter.WriteAttributeString("Validation_TrainingNumBars", nValidationTrainingNumBars.ToString())
				oWriter.WriteAttributeString("Validation_ValidationNumBars", nValidateNumBars.ToString())
				oWriter.WriteAttributeString("Long", oRule.mbLong.ToString())
				oWriter.WriteAttributeString("NumDataSamples", nNumDataSamples.ToString())
				oWriter.WriteAttributeString("NumSymbols", nNumSymbols.ToString())
				oWriter.WriteAttributeString("TimeFrame", sTimeFrame)
				oWriter.WriteAttributeString("FitnessType", sFitnessType)
				' Dates and numbers are formatted by ToString with the current culture, so their
				' text depends on the machine's regional settings.
				oWriter.WriteAttributeString("TrainingPeriodStart", dTrainingPeriodStart.ToString())
				oWriter.WriteAttributeString("TrainingPeriodEnd", dTrainingPeriodEnd.ToString())
				oWriter.WriteEndElement() 'Training
				oWriter.WriteString(vbCrLf)
				oWriter.WriteStartElement("RuleStats")
				oWriter.WriteAttributeString("APR", oRule.APR.ToString())
				oWriter.WriteAttributeString("AvgBarsInTrade", oRule.AvgBarsInTrade.ToString())
				oWriter.WriteAttributeString("EC", oRule.EC.ToString())
				oWriter.WriteAttributeString("Excursion", oRule.Excursion.ToString())
				oWriter.WriteAttributeString("HitRate", oRule.HitRate.ToString())
				oWriter.WriteAttributeString("Hits", oRule.Hits.ToString())
				oWriter.WriteAttributeString("NumActiveGenes", oRule.NumActiveGenes.ToString())
				oWriter.WriteAttributeString("Profit", oRule.Profit.ToString())
				oWriter.WriteAttributeString("SignalToNoiseRatio", oRule.SignalToNoiseRatio.ToString())
				oWriter.WriteAttributeString("StandardDeviation", oRule.StandardDeviation.ToString())
				oWriter.WriteAttributeString("Uniqueness", oRule.Uniqueness.ToString())
				oWriter.WriteAttributeString("WildersRisk", oRule.WildersRisk.ToString())
				oWriter.WriteEndElement() 'RuleStats
				oWriter.WriteString(vbCrLf)
				oWriter.WriteStartElement("Genes")   'Write out the Gene data
				oWriter.WriteAttributeString("NumGenes", nActualNumGenes.ToString())
				oWriter.WriteAttributeString("Discretization", nDiscretization.ToString())
				oWriter.WriteString(vbCrLf)
				' The second pass repeats the counting loop's filter, so the number of Gene_
				' elements equals NumGenes; nGeneIndex numbers them 0, 1, 2 with no gaps for
				' skipped genes.
				For nGene = 0 To atGenes.Length - 1
					If atGenes(nGene).nSignal <> If(bLong = True, enuAISignalType.enuShort, enuAISignalType.enuLong) Then	  'The Long system will have 1 = Long where the Short system will have 2 = Short and vice versa
						nMappedGene = colGeneMapping.Item(atGenes(nGene).nNumber) - 1
						If oRule.Genes(nMappedGene) <> -1 Then
							oWriter.WriteStartElement("Gene_" & nGeneIndex)
							oWriter.WriteAttributeString("Bin", oRule.Genes(nMappedGene).ToString())
							oWriter.WriteAttributeString("GeneType", CInt(atGenes(nGene).nType).ToString())
							oWriter.WriteAttributeString("GeneFormula", If(atGenes(nGene).sFormula Is Nothing, "", atGenes(nGene).sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")))
							oWriter.WriteAttributeString("GeneSymbol", atGenes(nGene).sSymbol)
							oWriter.WriteAttributeString("Timeframe", atGenes(nGene).nTimeframe.ToString())
							oWriter.WriteAttributeString("Tolerance", atGenes(nGene).nTolerance.ToString())
							oWriter.WriteAttributeString("Condition", atGenes(nGene).sCondition)
							oWriter.WriteAttributeString("FrequencyDomain", atGenes(nGene).sFrequencyDomain)
							If atGenes(nGene).nType = enuAIMeasurementType.enuDynamicComb Then
								' Writes nDiscretization - 1 values from row nMappedGene of
								' afGrid, so a discretization of 5 gives Grid_0 to Grid_3.
								For nCol As Integer = 0 To nDiscretization - 2
									oWriter.WriteAttributeString("Grid_" & nCol, afGrid(nMappedGene, nCol).ToString)    'Note: To save space we are NOT storing the last bin
								Next
							End If
							' A gene with an attached system also gets the system's name and a
							' nested SystemParameters element holding one Param_ attribute per
							' parameter.
							If atGenes(nGene).oSystem Is Nothing = False Then
								oWriter.WriteAttributeString("SystemName", CType(atGenes(nGene).oSystem, CPlottableBase).Name)
								oWriter.WriteStartElement("SystemParameters")
								oWriter.WriteAttributeString("NumParameters", CType(atGenes(nGene).oSystem, CPlottableBase).NumParameters.ToString())
								For nParam As Integer = 0 To CType(atGenes(nGene).oSystem, CPlottableBase).NumParameters - 1
									oWriter.WriteAttributeString("Param_" & nParam, CType(atGenes(nGene).oSystem, CPlottableBase).ParameterValue(nParam).ToString())
								Next
								oWriter.WriteEndElement() 'SystemParameters
							End If
							oWriter.WriteEndElement() 'Gene n
							oWriter.WriteString(vbCrLf)
							' sCommaGenes accumulates "formula:bin; " for each written gene and is
							' sent beside the XML as a plain summary.
							sCommaGenes = sCommaGenes & If(atGenes(nGene).sFormula Is Nothing, "", atGenes(nGene).sFormula.Replace(vbTab, "").Replace(vbVerticalTab, "")) & ":" & oRule.Genes(nMappedGene) & "; "
							nGeneIndex += 1
						End If
					End If
				Next nGene
				oWriter.WriteEndElement() 'Genes n
				oWriter.WriteString(vbCrLf)
				oWriter.WriteStartElement("DataFilters")
				' Opens the strategy's database file at sPath to copy its filter tables; sName
				' selects the tables, with any ] removed so the name stays inside its brackets.
				Using oCADO As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
					oCADO.Open()
					' The count is read first because NumDataFilters is an attribute and must be
					' written before the Param_ child elements.
					sSQL = "SELECT Count(*) As MyCount FROM [" & Replace(sName, "]", "") & "_DataFilters]"
					Using oDR As System.Data.Common.DbDataReader = oCADO.GetDataReader(sSQL)
						If oDR.Read() = True Then
							nNumDataFilters = oDR.Item("MyCount")
						End If
					End Using
					oWriter.WriteAttributeString("NumDataFilters", nNumDataFilters.ToString())
					sSQL = "SELECT * FROM [" & Replace(sName, "]", "") & "_DataFilters]"
					Using oDR As System.Data.Common.DbDataReader = oCADO.GetDataReader(sSQL)
						While oDR.Read() = True
							' Param_ element names use the row's Number minus 1, while
							' FilterParams_ below uses Number unchanged.
							nNumParams = oDR.Item("Number") - 1
							oWriter.WriteStartElement("Param_" & nNumParams)
							oWriter.WriteAttributeString("Measurement", oDR.Item("Measurement"))
							oWriter.WriteAttributeString("Symbol", oDR.Item("Symbol"))
							oWriter.WriteAttributeString("TimeFrame", CInt(oDR.Item("TimeFrame")).ToString())
							oWriter.WriteAttributeString("Dynamic", CBool(oDR.Item("Dynamic")).ToString())
							oWriter.WriteAttributeString("Tolerance", CInt(oDR.Item("Tolerance")).ToString())
							oWriter.WriteAttributeString("Signal", CInt(oDR.Item("Signal")).ToString())
							oWriter.WriteAttributeString("Type", CInt(oDR.Item("Type")).ToString())
							oWriter.WriteAttributeString("Req", CBool(oDR.Item("Req")).ToString())
							oWriter.WriteEndElement() 'Param_n
							oWriter.WriteString(vbCrLf)
						End While
					End Using
					sSQL = "SELECT * FROM [" & Replace(sName, "]", "") & "_FilterParams]"
					Using oDR As System.Data.Common.DbDataReader = oCADO.GetDataReader(sSQL)
						While oDR.Read() = True
							nNumParams = oDR.Item("Number")
							oWriter.WriteStartElement("FilterParams_" & nNumParams)
							oWriter.WriteAttributeString("Parameter", CInt(oDR.Item("Parameter")).ToString())
							oWriter.WriteAttributeString("ParameterName", oDR.Item("ParameterName"))
							oWriter.WriteAttributeString("Value", CSng(oDR.Item("Value")).ToString())
							oWriter.WriteEndElement() 'FilterParams_n
							oWriter.WriteString(vbCrLf)
						End While
					End Using
					oCADO.Close()
				End Using
				oWriter.WriteEndElement() 'DataFilters
				oWriter.WriteString(vbCrLf)
				oWriter.WriteEndElement() 'Rule
				oWriter.WriteEndDocument()
				oWriter.Close()
				sRuleXML = sBuffer.ToString
			End Using

			' The service is called only after the whole XML is built, so any exception earlier in
			' the method means nothing is uploaded.
			oGAServer = New GaltaTo.GaltaToSoapClient("GaltaToSoap")
			oGAServer.GASaveHighQualityRuleEx(goGlobals.CustNum, sRuleXML, sCommaGenes, bLong, goProfile.Name, System.IO.Path.GetFileNameWithoutExtension(sPath), sFitnessType, sTimeFrame, nNumDataSamples, nNumSymbols, nNumValidationDataSets, dTrainingPeriodStart, dTrainingPeriodEnd, oRule.Hits, oRule.HitRate, oRule.Profit, oRule.AvgBarsInTrade, oRule.Uniqueness, oRule.EC, oRule.NumActiveGenes)

		Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
			LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
		End Try
	End Sub

End Class
