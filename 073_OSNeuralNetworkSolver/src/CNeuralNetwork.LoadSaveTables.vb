' Saves a neural network's weights, grid bounds, per-epoch certainties and per-input bin
' statistics in Jet database tables, and loads them back into the class's member arrays. Each
' table name is the unique ID plus a long or short suffix. Rows carry SYMBOL, DATE and INDIVIDUAL
' key columns only when the network is not global, is dynamic or is clustered. SaveNetwork creates
' the tables when GetNoOfIterations reports no iterations, then hands off to SaveNetworkData.
' LoadNetwork checks that the network was trained for the symbol and date, then reads the input,
' optional second hidden, output, info and grid tables in that order; in data-mining mode it reads
' the per-input statistics tables through LoadNetworkStatistics instead. All table creators share
' CreateNecessaryFields and CreateConstraint, so the key columns match across tables.
Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSUtility.modDBUtils
Imports EldeLin.modOTError

Partial Public Class CNeuralNetwork

#Region " Variables "

#End Region

#Region " LoadNetworkStatistics "

	''' <summary>
	''' Fills matVariableStats with one entry per input, read from tables named with a one-based
	''' input number, ordered by Bin. The loop stops at the first table that does not exist and
	''' still returns True, so inputs from that point on keep their old contents. An existing table
	''' that yields no rows, or any exception while reading, returns False.
	''' </summary>
	Public Function LoadNetworkStatistics( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String, _
	  ByVal sSymbol As String, _
	  ByVal dEndDate As Date, _
	  ByVal nIndividual As Integer _
	  ) As Boolean

		Dim sCurrentTable As String
		Dim nVar As Integer
		Dim tData As DataTable
		Dim sql As String
		Dim bSuccess As Boolean
		Dim nRow As Integer
		Dim sNativeInfo As String = String.Empty

		' Passed to AddWhereStatement as the fixed start of the date range, with dEndDate as its
		' end.
		Const dStartDate As Date = #1/1/1970#

		LoadNetworkStatistics = False

		Try

			Try

				' The upper bound is mnNumInputs, so there is one more slot than the loop fills.
				ReDim matVariableStats(mnNumInputs)
				bSuccess = True

				For nVar = 0 To mnNumInputs - 1
					If Not bSuccess Then Exit For
					' With sUniqueID "X" and bLong True, the first input reads from "X_Stats1-L".
					sCurrentTable = sUniqueID & "_Stats" & nVar + 1 & IIf(bLong, "-L", "-S")
					If Not oConn.TableExists(sCurrentTable) Then Exit For

					sql = "SELECT * FROM [" & sCurrentTable & "]"
					sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
					sql = sql & " ORDER BY BIN ASC"
					tData = oConn.GetDataTable(sql, sCurrentTable)

					' An existing but empty table fails the whole load.
					If tData Is Nothing OrElse tData.Rows.Count = 0 Then
						bSuccess = False
						Exit For
					Else

						With matVariableStats(nVar)

							' nBins is an upper bound, so 12 rows give arrays indexed 0 to 11.
							Dim nBins As Integer = tData.Rows.Count - 1

							ReDim .afAvg(nBins)
							ReDim .afBinHigh(nBins)
							ReDim .afBinLow(nBins)
							ReDim .afMax(nBins)
							ReDim .afMin(nBins)
							ReDim .afMedian(nBins)
							ReDim .afQuartileDown(nBins)
							ReDim .afQuartileUp(nBins)
							ReDim .afStDev(nBins)
							ReDim .anSamples(nBins)

							For nRow = 0 To nBins
								.anSamples(nRow) = tData.Rows(nRow)("Samples")
								' Bins with no samples keep the zeros set by ReDim and their
								' statistics columns are not read.
								If .anSamples(nRow) > 0 Then
									.afAvg(nRow) = tData.Rows(nRow)("AvgTarget")
									.afBinHigh(nRow) = tData.Rows(nRow)("BinHigh")
									.afBinLow(nRow) = tData.Rows(nRow)("BinLow")
									.afMax(nRow) = tData.Rows(nRow)("Max")
									.afMin(nRow) = tData.Rows(nRow)("Min")
									.afMedian(nRow) = tData.Rows(nRow)("Median")
									.afQuartileDown(nRow) = tData.Rows(nRow)("LowerQuartile")
									.afQuartileUp(nRow) = tData.Rows(nRow)("UpperQuartile")
									.afStDev(nRow) = tData.Rows(nRow)("StDeviation")
								End If
							Next

						End With

					End If

				Next

				If tData IsNot Nothing Then
					tData.Dispose()
					tData = Nothing
				End If

			Catch
				' This catch takes any failure in the block, so the outer filtered handler only
				' sees exceptions raised outside it.
				bSuccess = False
			End Try

			LoadNetworkStatistics = bSuccess

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			' Runs only when FilterNativeException accepts the exception and fills sNativeInfo,
			' which is appended to the stack trace; the function then returns the False it was
			' given at the start.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Function

#End Region

#Region " LoadNetwork "

	''' <summary>
	''' Loads the long or short network for one symbol, date and individual from the database at
	''' msPath. It calls ResetNetwork and returns False when both layer tables are missing, when the
	''' symbol or date was not trained, or when a required read returns nothing; otherwise it
	''' returns True. bData reports whether the matching data table exists. bRegression is set only
	''' in data-mining mode.
	''' </summary>
	Public Function LoadNetwork( _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String, _
	  ByVal sSymbol As String, _
	  ByVal dDate As Date, _
	  ByVal nIndividual As Integer, _
	  ByVal anInputTypes() As Integer, _
	  ByRef bData As Boolean, _
	  ByRef bRegression As Boolean _
	  ) As Boolean

		Dim bLongInputLayerExists As Boolean
		Dim bShortInputLayerExists As Boolean
		Dim bLongOutputLayerExists As Boolean
		Dim bShortOutputLayerExists As Boolean
		Dim bLongDataExists As Boolean
		Dim bShortDataExists As Boolean
		Dim bNetworkMissing As Boolean

		Dim nRow As Integer
		Dim nCol As Integer
		Dim sql As String
		Dim sCurrentTable As String
		Dim tData As DataTable
		Dim sNativeInfo As String = String.Empty

		Const dStartDate As Date = #1/1/1970#
		' dDate becomes the end of the date range for every query below.
		Dim dEndDate As Date = dDate

		LoadNetwork = False

		Try

			' Each Return below is preceded by closing and disposing this connection.
			Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

			oConn.Open()

			CheckNetworkExistance(oConn, sUniqueID, bLongInputLayerExists, bShortInputLayerExists, bLongOutputLayerExists, bShortOutputLayerExists, bLongDataExists, bShortDataExists)

			' The network counts as present when either its input or its output layer table exists
			' for the chosen side.
			If Not CBool(IIf(bLong, bLongInputLayerExists Or bLongOutputLayerExists, bShortInputLayerExists Or bShortOutputLayerExists)) Then
				bNetworkMissing = True
			End If

			' A non-global network is stored per symbol, so the symbol must be among the trained
			' ones.
			If (Not (mbGlobal)) AndAlso (Not IsTrainedSymbol(oConn, sUniqueID, sSymbol)) Then
				bNetworkMissing = True
			End If

			' A dynamic network is stored per date, and an untrained date fails the load.
			If (mbDynamic = True) AndAlso (IsTrainedDate(oConn, sUniqueID, dDate) = False) Then
				bNetworkMissing = True
			End If

			If bNetworkMissing Then

				ResetNetwork()

				oConn.Close()
				oConn.Dispose()

				Return False

			End If

			' Set before the weights are read, so the caller gets it even when a later read
			' returns False.
			bData = IIf(bLong, bLongDataExists, bShortDataExists)

			Try

				' Holds one flag per input, with upper bound mnNumInputs, filled from the grid
				' table or from the input types below.
				ReDim mabPerf(mnNumInputs)

				If Not mbDataMining Then

					If Not bNetworkMissing Then

						sCurrentTable = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)

						sql = "SELECT * FROM [" & sCurrentTable & "]"
						sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
						sql = sql & " ORDER BY ID ASC"
						' Rows come in ID order, so the row position becomes the first index of
						' mafWih.
						tData = oConn.GetDataTable(sql, sCurrentTable)

						If tData Is Nothing OrElse tData.Rows.Count = 0 Then
							ResetNetwork()
							If tData IsNot Nothing Then
								tData.Dispose()
							End If
							tData = Nothing
							oConn.Close()
							oConn.Dispose()
							Return False
						Else

							' All arrays are sized before rows are read: with mnNumInputs 4 and
							' mnNumHiddenNeurons 6, mafWih spans 0..4 by 0..5, so up to five
							' input-layer rows fit.
							ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)

							ReDim mafWho(mnNumHiddenNeurons)
							ReDim mafNet(mnNumHiddenNeurons - 1)

							ReDim mafGrid(mnNumInputs, GRID_POINTS + 1)

							' With a second hidden layer, mafWho is resized again to follow
							' mnNumHiddenNeuronsTwo instead of the first layer.
							If mbExtraLayer Then
								ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
								ReDim mafWho(mnNumHiddenNeuronsTwo)
								ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
							End If

							For nRow = 0 To tData.Rows.Count - 1
								For nCol = 1 To mnNumHiddenNeurons
									' Columns H1..Hn map to hidden indices 0..n-1.
									mafWih(nRow, nCol - 1) = CSng(tData.Rows(nRow)("H" & nCol))
								Next nCol
							Next nRow

							tData.Dispose()
							tData = Nothing

							If mbExtraLayer Then

								sCurrentTable = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)

								sql = "SELECT * FROM [" & sCurrentTable & "]"
								sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
								sql = sql & " ORDER BY ID ASC"
								tData = oConn.GetDataTable(sql, sCurrentTable)

								' Unlike the input layer, an empty hidden-layer table is accepted;
								' only a Nothing result fails the load.
								If tData Is Nothing Then
									ResetNetwork()
									oConn.Close()
									oConn.Dispose()
									Return False
								End If

								For nRow = 0 To tData.Rows.Count - 1
									For nCol = 1 To mnNumHiddenNeuronsTwo
										mafWhh(nRow, nCol - 1) = CSng(tData.Rows(nRow)("H" & nCol))
									Next nCol
								Next nRow

								tData.Dispose()
								tData = Nothing

							End If

							sCurrentTable = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)

							sql = "SELECT * FROM [" & sCurrentTable & "]"
							sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
							sql = sql & " ORDER BY ID ASC"
							tData = oConn.GetDataTable(sql, sCurrentTable)

							If tData Is Nothing Then
								ResetNetwork()
								oConn.Close()
								oConn.Dispose()
								Return False
							End If

							For nRow = 0 To tData.Rows.Count - 1
								' Each output row holds one weight in OUT, stored at its row
								' position.
								mafWho(nRow) = CSng(tData.Rows(nRow)("OUT"))
							Next nRow

							tData.Dispose()
							tData = Nothing

							sCurrentTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

							sql = "SELECT * FROM [" & sCurrentTable & "]"
							sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
							' Descending order puts the highest epoch in the first row, which then
							' sizes the certainty arrays.
							sql = sql & " ORDER BY Epoch DESC"

							' When the info table has no rows this stays -1, and ReDim with upper
							' bound -1 gives empty arrays.
							mnLastEpoch = -1
							tData = oConn.GetDataTable(sql, sCurrentTable)

							If tData Is Nothing Then
								ResetNetwork()
								oConn.Close()
								oConn.Dispose()
								Return False
							End If

							If tData.Rows.Count > 0 Then
								mnLastEpoch = tData.Rows(0)("Epoch")
							End If

							ReDim mafCertainty(mnLastEpoch)
							If mbValidation Then ReDim mafCertaintyValidation(mnLastEpoch)
							If mbGeneralization Then ReDim mafCertaintyGeneralization(mnLastEpoch)

							For nRow = 0 To tData.Rows.Count - 1
								' Values are placed by their Epoch value, not their row position,
								' so missing epochs stay zero.
								mafCertainty(tData.Rows(nRow)("Epoch")) = tData.Rows(nRow)("Certainty")
								If mbValidation Then mafCertaintyValidation(tData.Rows(nRow)("Epoch")) = tData.Rows(nRow)("ValidationCertainty")
								If mbGeneralization Then mafCertaintyGeneralization(tData.Rows(nRow)("Epoch")) = tData.Rows(nRow)("GeneralizationCertainty")
							Next nRow

							tData.Dispose()
							tData = Nothing

						End If

					End If

					' A missing grid table is not an error; mabPerf is then derived from the input
					' types instead.
					sCurrentTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
					If oConn.TableExists(sCurrentTable) Then

						sql = "SELECT * FROM [" & sCurrentTable & "]"
						sql = sql & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
						sql = sql & " ORDER BY ID ASC"
						tData = oConn.GetDataTable(sql, sCurrentTable)

						If tData Is Nothing Then
							ResetNetwork()
							oConn.Close()
							oConn.Dispose()
							Return False
						End If

						For nRow = 0 To tData.Rows.Count - 1
							' Perf is stored as BIT, and any non-zero value counts as True.
							mabPerf(nRow) = CInt(tData.Rows(nRow)("Perf")) <> 0
							' Each row reads GRID_POINTS + 1 bound columns, Bound0 through
							' BoundGRID_POINTS; mafGrid has one more column slot than is read.
							For nCol = 0 To GRID_POINTS
								mafGrid(nRow, nCol) = CSng(tData.Rows(nRow)("Bound" & nCol))
							Next nCol
						Next nRow

						tData.Dispose()
						tData = Nothing

					Else

						For nRow = 0 To anInputTypes.Length - 1
							' An input is flagged unless its type is a filter or a system
							' measurement.
							mabPerf(nRow) = (Not (anInputTypes(nRow) = enuAIMeasurementType.enuFilter)) And _
							  (Not (anInputTypes(nRow) = enuAIMeasurementType.enuSystem))
						Next nRow

					End If

				Else

					' In data-mining mode no weights or grid are read, and the flags always come
					' from the input types.
					For nRow = 0 To anInputTypes.Length - 1
						mabPerf(nRow) = (Not (anInputTypes(nRow) = enuAIMeasurementType.enuFilter)) And _
						  (Not (anInputTypes(nRow) = enuAIMeasurementType.enuSystem))
					Next nRow

				End If

				If mbDataMining = True Then

					' bRegression tells the caller whether the statistics tables loaded.
					bRegression = LoadNetworkStatistics(oConn, _
					  bLong, _
					  sUniqueID, _
					  sSymbol, _
					  dEndDate, _
					  nIndividual)

				End If

			Catch
			End Try

			' Errors inside the loading block are swallowed, so execution reaches this point and
			' returns True with whatever arrays were filled.
			oConn.Close()
			oConn.Dispose()

			Return True

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Function

#End Region

#Region " SaveNetwork "

	''' <summary>
	''' Reads a whole table, ordered ascending by sOrderField, with no symbol, date or individual
	''' filter. It returns False and leaves dtData Nothing when the read fails or the table is
	''' empty, disposing an empty table first.
	''' </summary>
	Private Function GetDataTable(ByVal oConn As CADOConnection, _
	  ByVal sTable As String, _
	  ByVal sOrderField As String, _
	  ByRef dtData As DataTable) As Boolean

		Dim sql As String

		sql = "SELECT * FROM [" & sTable & "]"
		sql = sql & " ORDER BY " & sOrderField & " ASC"
		dtData = oConn.GetDataTable(sql, sTable)

		If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then
			If dtData IsNot Nothing Then
				dtData.Dispose()
			End If
			dtData = Nothing
			Return False
		Else
			Return True
		End If

	End Function

	''' <summary>
	''' Writes the current network for one side, symbol, date and individual. When GetNoOfIterations
	''' returns zero, the tables are created before saving, and the count and bTraining flag are
	''' passed on to SaveNetworkData. The Finally block releases the connection even when saving
	''' throws.
	''' </summary>
	Public Sub SaveNetwork(ByVal bLong As Boolean, _
	  ByVal sUniqueID As String, _
	  ByVal sSymbol As String, _
	  ByVal dEndDate As Date, _
	  ByVal nIndividual As Integer _
	  )

		Dim sNativeInfo As String = String.Empty

		Try

			Dim sCertaintyTable As String = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
			Dim nIterations As Integer = GetNoOfIterations(msPath, sUniqueID, bLong, sSymbol, dEndDate, nIndividual)
			Dim bTraining As Boolean = (nIterations > 0)

			Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oConn.Open()

			Try
				If Not bTraining Then
					CreateAllTables(oConn, bLong, sUniqueID)
				End If

				SaveNetworkData(oConn, bLong, sUniqueID, sSymbol, dEndDate, nIndividual, bTraining, nIterations)
			Finally
				oConn.Close()
				oConn.Dispose()
			End Try

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

#End Region

#Region " Creation Functions "

	''' <summary>
	''' Drops each of the five table kinds for one side only if it exists, so it works on a partial
	''' set. Statistics tables are not touched here.
	''' </summary>
	Private Sub DeleteAllTables(ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sInputLayerTable As String = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
		Dim sHiddenLayerTable As String = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
		Dim sOutputLayerTable As String = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
		Dim sGridTable As String = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
		Dim sCertaintyTable As String = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		If oConn.TableExists(sInputLayerTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sInputLayerTable & "]")
		End If

		If oConn.TableExists(sHiddenLayerTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sHiddenLayerTable & "]")
		End If

		If oConn.TableExists(sOutputLayerTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sOutputLayerTable & "]")
		End If

		If oConn.TableExists(sGridTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sGridTable & "]")
		End If

		If oConn.TableExists(sCertaintyTable) Then
			oConn.ExecuteNonQuery("DROP TABLE [" & sCertaintyTable & "]")
		End If

	End Sub

	''' <summary>
	''' Creates the table set for one side: layer, grid and info tables normally, or only the
	''' per-input statistics tables in data-mining mode. Each creator skips tables that already
	''' exist, so calling this again is harmless.
	''' </summary>
	Public Sub CreateAllTables(ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sNativeInfo As String = String.Empty

		Try

			If Not mbDataMining Then
				CreateInputLayerTable(oConn, bLong, sUniqueID)
				CreateHiddenLayerTable(oConn, bLong, sUniqueID)
				CreateOutputLayerTable(oConn, bLong, sUniqueID)
				CreateGridTable(oConn, bLong, sUniqueID)
				CreateInfoTable(oConn, bLong, sUniqueID)
			Else
				CreateStatTables(oConn, bLong, sUniqueID)
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

	''' <summary>
	''' Builds the text that follows the first column's type in CREATE TABLE. For a global,
	''' non-dynamic, non-cluster network the first column becomes the sole primary key inline.
	''' Otherwise SYMBOL, DATE and INDIVIDUAL columns are added as the flags require, and
	''' CreateConstraint builds the composite key. Example: non-global and dynamic gives " NOT NULL,
	''' [SYMBOL] TEXT(255) NOT NULL, [DATE] DATE NOT NULL".
	''' </summary>
	Private Function CreateNecessaryFields() As String

		If mbGlobal And (Not mbDynamic) And (Not mbCluster) Then
			CreateNecessaryFields = "PRIMARY KEY"
		End If

		CreateNecessaryFields = CreateNecessaryFields & " NOT NULL"

		If Not mbGlobal Then
			CreateNecessaryFields = CreateNecessaryFields & ", [SYMBOL] TEXT(255) NOT NULL"
		End If

		If mbDynamic Then
			CreateNecessaryFields = CreateNecessaryFields & ", [DATE] DATE NOT NULL"
		End If

		If mbCluster Then
			CreateNecessaryFields = CreateNecessaryFields & ", [INDIVIDUAL] INT NOT NULL"
		End If

	End Function

	''' <summary>
	''' Produces values for the same extra columns as CreateNecessaryFields, in the same order, each
	''' followed by ", " so the caller can append further values. The symbol is escaped with
	''' SQLFixup, and the date is written in US format between # signs, as Jet date literals use.
	''' </summary>
	Private Function AddNecessaryFields(ByVal sSymbol As String, _
	  ByVal dEndDate As Date, _
	  ByVal nIndividual As Integer) As String

		AddNecessaryFields = ""
		If Not mbGlobal Then AddNecessaryFields = AddNecessaryFields & "'" & SQLFixup(sSymbol) & "', "
		If mbDynamic Then AddNecessaryFields = AddNecessaryFields & "#" & DateFormatToUS(dEndDate) & "#, "
		If mbCluster Then AddNecessaryFields = AddNecessaryFields & nIndividual & ", "

	End Function

	''' <summary>
	''' Adds a named composite primary key over the first field plus the extra columns. It does
	''' nothing in the global, non-dynamic, non-cluster case, where CreateNecessaryFields already
	''' declared the key inline. Example: a non-global cluster table with first field ID gets
	''' PRIMARY KEY ([ID], [SYMBOL], [INDIVIDUAL]).
	''' </summary>
	Private Sub CreateConstraint(ByVal oConn As CADOConnection, _
	  ByVal sTable As String, _
	  ByVal sFirstField As String, _
	  ByVal sConstraint As String)

		Dim sql As String

		If mbGlobal And (Not mbDynamic) And (Not mbCluster) Then Exit Sub

		sql = "ALTER TABLE [" & sTable & "] ADD CONSTRAINT " & sConstraint & " PRIMARY KEY ([" & sFirstField & "]"

		If Not mbGlobal Then sql = sql & ", [SYMBOL]"
		If mbDynamic Then sql = sql & ", [DATE]"
		If mbCluster Then sql = sql & ", [INDIVIDUAL]"

		sql = sql & ")"

		oConn.ExecuteNonQuery(sql)

	End Sub

	''' <summary>
	''' Creates one FLOAT column per hidden neuron, H1..Hn, the columns LoadNetwork reads into
	''' mafWih.
	''' </summary>
	Private Sub CreateInputLayerTable( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sInputLayerTable As String = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
		Dim sql As String
		Dim sNecessaryFields As String = CreateNecessaryFields()
		Dim nCount As Short

		If (Not oConn.TableExists(sInputLayerTable)) Then

			sql = "CREATE TABLE [" & sInputLayerTable & "] ([ID] INT " & sNecessaryFields
			For nCount = 1 To mnNumHiddenNeurons
				sql = sql & ", [H" & nCount & "] FLOAT NOT NULL"
			Next nCount
			sql = sql & ")"

			oConn.ExecuteNonQuery(sql)
			CreateConstraint(oConn, sInputLayerTable, "ID", "Network")

		End If

	End Sub

	''' <summary>
	''' Created only when a second hidden layer is configured; its H columns follow
	''' mnNumHiddenNeuronsTwo, matching what LoadNetwork reads into mafWhh.
	''' </summary>
	Private Sub CreateHiddenLayerTable( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		If mbExtraLayer Then

			Dim sHiddenLayerTable As String = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
			Dim sql As String
			Dim sNecessaryFields As String = CreateNecessaryFields()
			Dim nCount As Short

			If (Not oConn.TableExists(sHiddenLayerTable)) Then

				sql = "CREATE TABLE [" & sHiddenLayerTable & "] ([ID] INT " & sNecessaryFields
				For nCount = 1 To mnNumHiddenNeuronsTwo
					sql = sql & ", [H" & nCount & "] FLOAT NOT NULL"
				Next nCount
				sql = sql & ")"

				oConn.ExecuteNonQuery(sql)
				CreateConstraint(oConn, sHiddenLayerTable, "ID", "Network")

			End If

		End If

	End Sub

	''' <summary>
	''' Each row holds one output weight in OUT, keyed by ID.
	''' </summary>
	Private Sub CreateOutputLayerTable( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sOutputLayerTable As String = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
		Dim sql As String
		Dim sNecessaryFields As String = CreateNecessaryFields()

		If (Not oConn.TableExists(sOutputLayerTable)) Then

			sql = "CREATE TABLE [" & sOutputLayerTable & "] ([ID] INT " & sNecessaryFields
			sql = sql & ", [OUT] FLOAT NOT NULL)"

			oConn.ExecuteNonQuery(sql)
			CreateConstraint(oConn, sOutputLayerTable, "ID", "Network")

		End If

	End Sub

	''' <summary>
	''' Creates the grid table with a Perf flag and the columns Bound0 through BoundGRID_POINTS,
	''' which LoadNetwork reads back into mabPerf and mafGrid.
	''' </summary>
	Public Sub CreateGridTable( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sNativeInfo As String = String.Empty

		Try

			Dim sGridTable As String = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
			Dim sql As String
			Dim nCount As Short
			Dim sNecessaryFields As String = CreateNecessaryFields()

			If (Not oConn.TableExists(sGridTable)) Then

				sql = "CREATE TABLE [" & sGridTable & "] ([ID] INT " & sNecessaryFields
				sql = sql & ", [Perf] BIT NOT NULL, "
				For nCount = 0 To GRID_POINTS
					sql = sql & "[Bound" & nCount & "] FLOAT NOT NULL, "
				Next nCount
				' Every column was appended with a trailing ", ", so the last two characters are
				' cut before the closing parenthesis.
				sql = sql.Substring(0, sql.Length - 2) & ")"

				oConn.ExecuteNonQuery(sql)
				CreateConstraint(oConn, sGridTable, "ID", "Bounds")

			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try

	End Sub

	''' <summary>
	''' The validation and generalization certainty columns exist only when those modes are on,
	''' matching the columns LoadNetwork reads.
	''' </summary>
	Private Sub CreateInfoTable( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sInfoTable As String = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		Dim sql As String
		Dim sNecessaryFields As String = CreateNecessaryFields()

		If (Not oConn.TableExists(sInfoTable)) Then

			sql = "CREATE TABLE [" & sInfoTable & "] ([Epoch] INT " & sNecessaryFields
			sql = sql & ", [Certainty] FLOAT NOT NULL"

			If mbValidation Then sql = sql & ", [ValidationCertainty] FLOAT NOT NULL"
			If mbGeneralization Then sql = sql & ", [GeneralizationCertainty] FLOAT NOT NULL"
			sql = sql & ")"

			oConn.ExecuteNonQuery(sql)
			CreateConstraint(oConn, sInfoTable, "Epoch", "Info")

		End If

	End Sub

	''' <summary>
	''' Creates one table per input, named the same way LoadNetworkStatistics reads them (for
	''' example "X_Stats1-L" for the first long input). Each row is one bin keyed by Bin plus the
	''' extra key columns.
	''' </summary>
	Private Sub CreateStatTables( _
	  ByVal oConn As CADOConnection, _
	  ByVal bLong As Boolean, _
	  ByVal sUniqueID As String _
	  )

		Dim sNecessaryFields As String = CreateNecessaryFields()
		Dim sql As String
		Dim sCurrentTable As String
		Dim nVar As Integer

		For nVar = 0 To mnNumInputs - 1

			sCurrentTable = sUniqueID & "_Stats" & nVar + 1 & IIf(bLong, "-L", "-S")

			If (Not oConn.TableExists(sCurrentTable)) Then

				sql = "CREATE TABLE [" & sCurrentTable & "] ([Bin] INT " & sNecessaryFields
				sql = sql & ", [AvgTarget] FLOAT NOT NULL, [Max] FLOAT NOT NULL, [Min] FLOAT NOT NULL, [BinHigh] FLOAT NOT NULL, [BinLow] FLOAT NOT NULL, [Median] FLOAT NOT NULL, [LowerQuartile] FLOAT NOT NULL, [UpperQuartile] FLOAT NOT NULL, [StDeviation] FLOAT NOT NULL, [Samples] INT NOT NULL)"

				oConn.ExecuteNonQuery(sql)
				CreateConstraint(oConn, sCurrentTable, "Bin", "Stats")

			End If

		Next

	End Sub

#End Region

End Class
