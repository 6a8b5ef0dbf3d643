' Stores, removes and reports on trained networks kept as tables in a Jet database file. Each
' table name is the block's unique ID plus a long or short suffix. SaveNetworkData writes the
' weight matrices, the grid, the per-epoch certainties and the per-input statistics as INSERT
' rows. When updating, PrepareTableForUpdate first deletes the matching rows. DeleteResults and
' DeleteNetwork drop these tables, and CheckNetworkExistance, IsTrainedSymbol and IsTrainedDate
' test for them. GetNetworkInfo builds report text from GetFinalCertainty, the block's ini
' settings, table timestamps and a reloaded network.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports EldeLin
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.CDBUtility
Imports OSUtility.modDBUtils
Imports OSUtility.modUtility
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class CNeuralNetwork
	Implements ISerializable

#Region "Private Class Members:"

#End Region

	''' <summary>
	''' Every row starts with its index, followed by the text from AddNecessaryFields for symbol,
	''' end date and individual. The next value is appended with no separator, so that text is
	''' relied on to end with one. Values go through NumericToUS so decimals are written the same
	''' way in SQL regardless of locale.
	''' </summary>
	Private Sub SaveNetworkData(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, _
	ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bUpdate As Boolean, ByVal nEpoch As Integer)

		Try

			' In data-mining mode the weight, grid and info tables are skipped entirely, and
			' control jumps straight to the statistics block.
			If mbDataMining = True Then GoTo SaveStats

			Dim sSQL As String
			Dim sTable As String
			Dim sValues As String
			Dim nHiddenCount As Short
			Dim i, j As Integer

            ' Save the Input Layer
			sTable = sUniqueID & CStr(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE))
			If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)
			' The upper bound is inclusive, so this writes mnNumInputs + 1 rows, one per index
			' from 0 to mnNumInputs. For example, 5 inputs give rows 0 to 5, each holding
			' mnNumHiddenNeurons weight columns.
			For i = 0 To mnNumInputs
				sValues = NumericToUS(i) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
				For j = 0 To (mnNumHiddenNeurons - 1)
					sValues = sValues & NumericToUS(mafWih(i, j)) & ", "
				Next
				' Drops the trailing ", " left by the last pass of the column loop, so the VALUES
				' list is well formed.
				sValues = sValues.Substring(0, sValues.Length - 2)
                sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValues & ")"
				oConn.ExecuteNonQuery(sSQL)
			Next

            ' Save the Second Hidden Layer
			If mbExtraLayer = True Then

				' The hidden-to-hidden matrix is stored only for networks with a second hidden
				' layer. It has rows 0 to mnNumHiddenNeurons and mnNumHiddenNeuronsTwo columns.
				sTable = sUniqueID & CStr(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE))
				If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)
				For i = 0 To mnNumHiddenNeurons
					sValues = NumericToUS(i) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
					For j = 0 To (mnNumHiddenNeuronsTwo - 1)
						sValues = sValues & NumericToUS(mafWhh(i, j)) & ", "
					Next
					sValues = sValues.Substring(0, sValues.Length - 2)
                    sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValues & ")"
					oConn.ExecuteNonQuery(sSQL)
				Next
				' nHiddenCount is the size of whichever hidden layer feeds the output. The output
				' table therefore gets nHiddenCount + 1 rows; with 8 neurons in the second layer
				' it gets rows 0 to 8.
				nHiddenCount = mnNumHiddenNeuronsTwo
			Else
				nHiddenCount = mnNumHiddenNeurons
            End If

            ' Save the Output Layer
            sTable = sUniqueID & CStr(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE))
			If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)
			' The output table holds one weight per row, unlike the layer tables, which hold a
			' whole row of the matrix per index.
			For j = 0 To nHiddenCount
				sValues = NumericToUS(j) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
				sValues = sValues & NumericToUS(mafWho(j))
				sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValues & ")"
				oConn.ExecuteNonQuery(sSQL)
			Next

			' The grid is written only on a fresh save. No PrepareTableForUpdate call is made for
			' the grid table, so an update leaves its existing rows as they are.
			If bUpdate = False Then
				For j = 0 To mnNumInputs
					sValues = NumericToUS(j) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
					' The mabPerf flag is converted with CStr rather than NumericToUS. It is
					' followed by GRID_POINTS + 1 grid values, because the bound is inclusive.
					sValues = sValues & CStr(mabPerf(j)) & ", "
					For i = 0 To GRID_POINTS
						sValues = sValues & NumericToUS(mafGrid(j, i)) & ", "
					Next
					sValues = sValues.Substring(0, sValues.Length - 2)
                    sSQL = "INSERT INTO [" & sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
					sSQL = sSQL & "] VALUES(" & sValues & ")"
					oConn.ExecuteNonQuery(sSQL)
				Next
			End If

            ' Save the Generalization Results
            sTable = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
			If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)
			' Epochs are numbered from 1 to mnLastEpoch. The validation and generalization columns
			' are added only when their flags are set, so the row width depends on those flags.
			' GetFinalCertainty reads the table back under the same flags.
			For j = 1 To mnLastEpoch
				sValues = NumericToUS(j) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
				sValues = sValues & NumericToUS(mafCertainty(j))
				If mbValidation Then
					sValues = sValues & ", " & NumericToUS(mafCertaintyValidation(j))
				End If
				If mbGeneralization Then
					sValues = sValues & ", " & NumericToUS(mafCertaintyGeneralization(j))
                End If
                sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValues & ")"
                oConn.ExecuteNonQuery(sSQL)
            Next

' This point is reached after the normal save and also directly from the data-mining jump above.
SaveStats:
            ' Only save the stats if we are actually doing data mining

            If bUpdate = True Then GoTo ExitSub
            ' Statistics are written only on a fresh save and only when matVariableStats has been
            ' filled; otherwise the method ends here.
            If matVariableStats Is Nothing Then GoTo ExitSub

            If mbDataMining = True Then

                ' Each input gets its own table, numbered from 1. For example, input 0 of a long
                ' network goes to the unique ID followed by "_Stats1-L". DeleteNetwork relies on
                ' this numbering when it drops the tables.
                For j = 0 To mnNumInputs - 1

                    sTable = sUniqueID & "_Stats" & (j + 1) & CStr(IIf(bLong = True, "-L", "-S"))

                    ''''''''''''''''''''''''''''''''''
                    ' STORE THE DISTRIBUTION DATA    '
                    ''''''''''''''''''''''''''''''''''

                    For i = 0 To (manBins(j) - 1)

                        ' Bin rows are numbered from 1, and manBins(j) gives the bin count for
                        ' each input separately.
                        sValues = NumericToUS(i + 1) & ", " & (AddNecessaryFields(sSymbol, dEndDate, nIndividual))
                        With matVariableStats(j)
                            ' Column order is average, max, min, bin high, bin low, median, lower
                            ' quartile, upper quartile, standard deviation and sample count. The
                            ' table layout must match this order.
                            sValues = sValues & NumericToUS(.afAvg(i)) & ", " & NumericToUS(.afMax(i)) & ", " & NumericToUS(.afMin(i)) & ", " & NumericToUS(.afBinHigh(i)) & ", " & NumericToUS(.afBinLow(i)) & ", " & NumericToUS(.afMedian(i)) & ", " & NumericToUS(.afQuartileDown(i)) & ", " & NumericToUS(.afQuartileUp(i)) & ", " & NumericToUS(.afStDev(i)) & ", " & NumericToUS(.anSamples(i))

                        End With
                        sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sValues & ")"
                        oConn.ExecuteNonQuery(sSQL)
                    Next i
                Next j

            End If

ExitSub:

            Exit Sub
        Catch ex As Exception
            ' Logs the error and rethrows it so the caller sees the failure. Rows inserted before
            ' the failure are not undone here.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace, False)
            Throw
        End Try


    End Sub

	''' <summary>
	''' Removes the rows matching this symbol and individual, using the filter AddWhereStatement
	''' builds from a fixed start date to dEndDate. Re-inserting afterwards then replaces those rows
	''' instead of duplicating them.
	''' </summary>
	Private Sub PrepareTableForUpdate(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer)
		Dim sSQL As String
        sSQL = "DELETE FROM [" & sTable & "]" & AddWhereStatement(sSymbol, DateSerial(1970, 1, 1), dEndDate, nIndividual, False)
        oConn.ExecuteNonQuery(sSQL)
    End Sub

	''' <summary>
	''' Clears both the long and the short table sets for a block. DeleteNetwork catches its own
	''' filtered errors, so a failure on the long side does not stop the short side from being
	''' processed.
	''' </summary>
	Public Shared Sub DeleteResults(ByVal sPath As String, ByVal sUniqueID As String, ByVal bResume As Boolean)

		Dim sError As String = String.Empty
		Try
			DeleteNetwork(sPath, sUniqueID, True, bResume)
			DeleteNetwork(sPath, sUniqueID, False, bResume)

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
			& "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try

	End Sub

	''' <summary>
	''' Opens its own connection to the database file given by sPath. The data table is always
	''' dropped. When bResume is True only the data table goes, and the grid, layer, info and
	''' statistics tables are kept.
	''' </summary>
	Public Shared Sub DeleteNetwork(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal bResume As Boolean)
		Dim sError As String = String.Empty
		Dim oConn As CADOConnection = Nothing
		Try

			Dim sTable As String

			' Mode=Share Deny None opens the file without locking out other connections to it.
			oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
			oConn.Open()

			sTable = sUniqueID & CStr(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE))
			If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
			If bResume = False Then
				sTable = sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
				If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

				sTable = sUniqueID & CStr(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE))
				If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

				sTable = sUniqueID & CStr(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE))
				If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                sTable = sUniqueID & CStr(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE))
                If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

				sTable = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
				If oConn.TableExists(sTable) = True Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

                ' Delete the Statistics Tables That May Exist
                Dim i As Integer = 0
                ' Statistics tables are dropped in sequence from 1 until the first number that
                ' does not exist. If Stats1 and Stats3 exist but Stats2 does not, only Stats1 is
                ' dropped.
                While (oConn.TableExists(sUniqueID & "_Stats" & (i + 1) & CStr(IIf(bLong, "-L", "-S"))))
                    oConn.ExecuteNonQuery("DROP TABLE [" & sUniqueID & "_Stats" & (i + 1) & CStr(IIf(bLong, "-L", "-S")) & "]")
                    i = i + 1
                End While

            End If
			' On success the connection is closed and set to Nothing, so the Finally block skips
			' it. On a caught error, the Finally block still disposes it.
			oConn.Close()
			oConn.Dispose()
			oConn = Nothing

		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
			& "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		Finally
			If oConn IsNot Nothing Then oConn.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Uses the caller's open connection and neither opens nor closes it. A network counts as
	''' present when its info table exists, statistics when table Stats1 exists, and data when the
	''' data table exists. If an error is caught, flags not yet assigned keep whatever values the
	''' caller passed in.
	''' </summary>
	Public Sub CheckNetworkExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, _
	ByRef bLongNet As Boolean, ByRef bShortNet As Boolean, _
	ByRef bLongStat As Boolean, ByRef bShortStat As Boolean, _
	ByRef bLongData As Boolean, ByRef bShortData As Boolean)

		Dim sError As String = String.Empty
		Try
			bLongNet = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
			bShortNet = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)
			bLongStat = oConn.TableExists(sUniqueID & "_Stats1" & "-L")
			bShortStat = oConn.TableExists(sUniqueID & "_Stats1" & "-S")
			bLongData = oConn.TableExists(sUniqueID & LONG_DATA_TABLE)
			bShortData = oConn.TableExists(sUniqueID & SHORT_DATA_TABLE)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
			& "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
		End Try

	End Sub

    ''' <summary>
    ''' Builds human-readable summaries for the long and short networks. A short connection is
    ''' opened only to test for the info tables. If neither exists, the message goes into
    ''' sResultLong and the method returns before any other file or ini access.
    ''' </summary>
    Public Sub GetNetworkInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, _
    ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef sResultLong As String, ByRef sResultShort As String, _
    ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork)

        Dim sError As String = String.Empty
		Dim oDB As dao.Database = Nothing
		Dim oIni As CIni = Nothing
		Try

			Dim oConn As CADOConnection
			Dim nCounterLong, nCounterShort As Integer
			Dim fCertaintyLong, fCertaintyShort As Single
			Dim fCertaintyValLong, fCertaintyGenerLong As Single
			Dim fCertaintyValShort, fCertaintyGenerShort As Single

            ' Get the basic NN information from the NNInfo table
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            oConn.Open()

            ' Check Existence of Networks
            bLong = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
            bShort = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)
            oConn.Close()
            oConn.Dispose()
            If bLong = False And bShort = False Then
                sResultLong = TL("No networks for this NN Score block were trained yet.")
                Exit Sub
            End If

            If bLong = True Then
                ' Fills in the epoch count and the certainties of the last stored epoch for the
                ' long network. The same call is made for the short network below.
                GetFinalCertainty(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, nCounterLong, fCertaintyLong, fCertaintyValLong, fCertaintyGenerLong)
            End If
            If bShort = True Then
                GetFinalCertainty(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, nCounterShort, fCertaintyShort, fCertaintyValShort, fCertaintyGenerShort)
            End If
            oIni = New CIni(sPath, sUniqueID)
            ' -100 is a marker for "no periodicity stored", and it suppresses the timeframe line
            ' further down.
            Dim nPeriodicity As enuPeriodicity = oIni.LoadData("Train", "Periodicity", -100)
            Dim nCompression As Short = oIni.LoadData("Train", "Compression", 0)
            ' A DAO handle is opened so the LastUpdated time of the input-layer table can be
            ' reported as the training time.
            oDB = goDBEngine.OpenDatabase(sPath, False, True)

            If bLong = True Then
                sResultLong = TL("A neural network for longs was trained on " & CStr(oDB.TableDefs(sUniqueID & LONG_INPUTLAYER_TABLE).LastUpdated), New Object() {}) & ". " & vbNewLine
                ' A stored final certainty of -1 marks a network whose training did not converge.
                ' The check compares the text form of the value.
                If CStr(fCertaintyLong) = "-1" Then
                    sResultLong = sResultLong & TL("The training process did not converge. " & vbNewLine & vbNewLine, New Object() {})
                Else
                    ' Epochs, certainties, sample counts and the breakeven score are shown only
                    ' for global blocks or when a specific symbol was given.
                    If mbGlobal = True OrElse (sSymbol IsNot Nothing AndAlso sSymbol.Length > 0) Then
                        ''''''''''''''''''''''''''''''''''
                        ' SINGLE-STOCK CASE              '
                        ''''''''''''''''''''''''''''''''''
                        sResultLong = sResultLong & TL("Number of epochs: ", New Object() {}) & CStr(nCounterLong) & ". " & vbNewLine _
                        & TL("Final certainty: ", New Object() {}) & CStr(fCertaintyLong) & " %. " & vbNewLine
                        If mbValidation = True Then
                            sResultLong = sResultLong & TL("Validation Certainty: ", New Object() {}) & CStr(fCertaintyValLong) & "%. " & vbNewLine
                        End If
                        If mbGeneralization = True Then
                            sResultLong = sResultLong & TL("Generalization Certainty: ", New Object() {}) & CStr(fCertaintyGenerLong) & "%. " & vbNewLine
                        End If

                        If mbGlobal = True Then

                            Dim nSamples As Integer = oIni.LoadData("Samples", "NumLong", 0)
                            If nSamples > 0 Then sResultLong = sResultLong & TL("Number of collected samples: ", New Object() {}) & CStr(nSamples) & ". " & vbNewLine

                        End If

                        If (oLongNN Is Nothing) = False Then

                            With oLongNN
                                .Path = sPath
                                ' Loads the saved long network into the caller's instance, which
                                ' also changes that instance's Path.
                                .LoadNetwork(True, sUniqueID, sSymbol, dDate, nIndividual, Nothing, False, False)
                                ' The breakeven score is Rescale(0, Inputs) times 100, rounded by
                                ' CInt; for example, 0.537 becomes 54.
                                Dim nBE As Integer = CInt(.Rescale(0, .Inputs) * 100)

                                sResultLong = sResultLong & "Breakeven Score: " & CStr(nBE) & ". " & vbCrLf

                            End With

                        End If

                    End If
                End If
            End If

            If bShort = True Then
                sResultShort = TL("A neural network for shorts was trained on " & CStr(oDB.TableDefs(sUniqueID & SHORT_INPUTLAYER_TABLE).LastUpdated), New Object() {}) & ". " & vbNewLine
                If CStr(fCertaintyShort) = "-1" Then
                    sResultShort = sResultShort & TL("The training process did not converge. " & vbNewLine & vbNewLine, New Object() {})
                Else
                    If mbGlobal = True OrElse (sSymbol IsNot Nothing AndAlso sSymbol.Length > 0) Then
                        ''''''''''''''''''''''''''''''''''
                        ' SINGLE-STOCK CASE              '
                        ''''''''''''''''''''''''''''''''''
                        sResultShort = sResultShort & TL("Number of epochs: ", New Object() {}) & CStr(nCounterShort) & ". " & vbNewLine _
                        & TL("Final certainty: ", New Object() {}) & CStr(fCertaintyShort) & " %. " & vbNewLine
                        If mbValidation = True Then
                            sResultShort = sResultShort & TL("Validation Certainty: ", New Object() {}) & CStr(fCertaintyValShort) & "%. " & vbNewLine
                        End If
                        If mbGeneralization = True Then
                            sResultShort = sResultShort & TL("Generalization Certainty: ", New Object() {}) & CStr(fCertaintyGenerShort) & "%. " & vbNewLine
                        End If

                        If mbGlobal = True Then

                            Dim nSamples As Integer = oIni.LoadData("Samples", "NumShort", 0)
                            If nSamples > 0 Then sResultShort = sResultShort & TL("Number of collected samples: ", New Object() {}) & CStr(nSamples) & ". " & vbNewLine

                        End If

                        If (oShortNN Is Nothing) = False Then

                            With oShortNN
                                .Path = sPath
                                .LoadNetwork(False, sUniqueID, sSymbol, dDate, nIndividual, Nothing, False, False)
                                Dim nBE As Integer = CInt(.Rescale(0, .Inputs) * 100)

                                sResultShort = sResultShort & "Breakeven Score: " & CStr(nBE) & ". " & vbCrLf

                            End With

                        End If

                    End If
                End If
            End If
            ' Closes the DAO handle and sets it to Nothing, so the Finally block does not close it
            ' a second time.
            oDB.Close()
            oDB = Nothing

            If bLong = False And bShort = False Then
                sResultLong = TL("No networks for this NN Score block were trained yet.")
            Else

                ' The timeframe and date-range lines are appended to sResultLong even when only a
                ' short network exists. Because of the defaults, the range appears only for
                ' non-dynamic blocks whose stored start is before today and whose stored end is
                ' after the fixed base date.
                Dim dStartData As Date = oIni.LoadData("Samples", "StartDate", Today)
                Dim dEndData As Date = oIni.LoadData("Samples", "EndDate", DateSerial(1970, 1, 1))
                If nPeriodicity <> -100 Then
                    sResultLong = sResultLong & vbCrLf & "Timeframe: " & CPeriod.GetDescription(New CPeriod(nPeriodicity, nCompression), CType(0, CPeriod.enuCPeriodDescription)) & "."
                End If
                If (mbDynamic = False AndAlso dStartData < Today) And dEndData > DateSerial(1970, 1, 1) Then
                    sResultLong = sResultLong & vbCrLf & "Data Collection Date Range: " & CStr(dStartData) & " to " & CStr(dEndData) & "." & vbNewLine & vbNewLine
                End If

                If bLong = False Then
                    ' When there is no long network, the long text holds only the timeframe and
                    ' range lines, and it is prefixed with five line breaks.
                    sResultLong = vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & sResultLong
                End If
            End If
            oIni.Dispose()
            oIni = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
            & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)

        Finally
            ' Cleans up after errors only; on success both objects were already released and set
            ' to Nothing.
            If oDB IsNot Nothing Then oDB.Close()
            If oIni IsNot Nothing Then oIni.Dispose()
        End Try

	End Sub

	''' <summary>
	''' Reads the info rows for this symbol, date and individual in ascending epoch order and walks
	''' every row, so the outputs end up holding the highest epoch's values. For example,
	''' certainties of 50, 60 and 65 for epochs 1 to 3 yield nCount 3 and fCertainty 65. If there
	''' are no rows, the outputs are left unchanged. There is no Catch block, so errors reach the
	''' caller after the Finally block closes the connection.
	''' </summary>
	Private Sub GetFinalCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, _
	 ByRef nCount As Integer, ByRef fCertainty As Single, ByRef fValCertainty As Single, ByRef fGenerCertainty As Single)

		Dim oTable As DataTable
		Dim oConn As CADOConnection
		Dim sTable, sSQL As String
		Dim nCurrent As Integer
		Dim dTemp As Date = DateSerial(1970, 1, 1)

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
		oConn.Open()
		Try
			If bLong = True Then
				sTable = sUniqueID & LONG_INFO_TABLE
			Else
				sTable = sUniqueID & SHORT_INFO_TABLE
			End If
            sSQL = "SELECT * FROM [" & sTable & "]"
			sSQL = sSQL & AddWhereStatement(sSymbol, dTemp, dDate, nIndividual, False)
			sSQL = sSQL & " ORDER BY Epoch ASC"
			oTable = oConn.GetDataTable(sSQL, sTable)
			If oTable Is Nothing = False Then
				If oTable.Rows.Count = 0 Then
					bLong = False
				Else
					For nCurrent = 0 To oTable.Rows.Count - 1
						nCount = CInt(oTable.Rows(nCurrent).Item("Epoch"))
						fCertainty = CSng(oTable.Rows(nCurrent).Item("Certainty"))
						' The optional columns are read only under the same flags SaveNetworkData
						' used to write them, so the column names match the stored layout.
						If mbValidation = True Then fValCertainty = CSng(oTable.Rows(nCurrent).Item("ValidationCertainty"))
						If mbGeneralization = True Then fGenerCertainty = CSng(oTable.Rows(nCurrent).Item("GeneralizationCertainty"))
					Next
                End If
                oTable.Dispose()
                oTable = Nothing
            End If
        Finally
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Asks GetTrainedNets for the per-symbol networks and compares each symbol exactly. Returns
    ''' False when none are found or when a filtered error is logged, because the function result is
    ''' then never assigned.
    ''' </summary>
    Public Function IsTrainedSymbol(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean

        Dim sError As String = String.Empty
        Try

            Dim asSymbols() As String = Nothing
            Dim adDates() As Date = Nothing
            Dim anIndividuals() As Integer = Nothing

            If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuSymbol, _
            asSymbols, adDates, anIndividuals) = True Then

                For Each sSymb As String In asSymbols
                    If sSymb = sSymbol Then
                        Return True
                    End If
                Next
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
            & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)

        End Try

    End Function

    ''' <summary>
    ''' Same lookup as IsTrainedSymbol but by date, using exact Date equality, so the time part must
    ''' match too. There is no error handler here, so exceptions reach the caller.
    ''' </summary>
    Private Function IsTrainedDate(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal dDate As Date) As Boolean

        Dim asSymbols() As String = Nothing
        Dim adDates() As Date = Nothing
        Dim anIndividuals() As Integer = Nothing

        If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuDate, _
        asSymbols, adDates, anIndividuals) = True Then

            For Each dDateTemp As Date In adDates
                If dDateTemp = dDate Then
                    Return True
                End If
            Next
        End If

    End Function


End Class
