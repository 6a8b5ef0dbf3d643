' Runs the voting engine's self-tests from a COM-visible class: strategy blocks, INI and results
' storage, calculation objects, Point & Figure output, stops, scripted stops and systems, AI
' training state and margin. Each public test takes ByRef counters for tests run and tests failed
' and adds to them as it goes. CheckForErrors later turns those counters and the pending Err state
' into Passed/Failed lines. The stop tests share fixtures built here: GetPositions supplies
' position mixes, CreateStopsData and CreateVBAStopDataSet supply synthetic bars, and
' GetParameterCombinations enumerates parameter grids. Exceptions are caught only when
' FilterNativeException accepts them, and LogError then records both the managed and the native
' stack text.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSGraphs
Imports OSUtility
Imports OSVBA
Imports OSDataStoreAPI
Imports OSNeuralNetworkSolver
Imports OSConsensusMatrixSolver
Imports OSGeneticAlgorithmSolver

''' <summary>
''' The two GUIDs are the COM class and interface identities that COM clients bind to, so changing
''' them breaks any client registered against the current values.
''' </summary>
<ComClass("D2B25F00-AF64-4C06-AFC2-144C0AB028D5", "58951DCF-4DA5-4C23-9BF9-60D32A47D089")> _
Public Class CTesting
	Const BRIGHTRED As Long = &H80FF

	''' ******************************************************************************************
	''' Description: This function will test the advisor signal with the advisor code in frmStrategyMain
	'''
	''' Parameters:
	''' bErrorOnFailure - Raise an error if rating is different
	''' lNumTests - Number of tests done
	''' lNumFailed - Number of failed tests
	''' ******************************************************************************************
	Public Sub TestFLAdvisorRating(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, _
	 ByRef lNumFailed As Integer, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
	 ByVal nRating As Integer, ByVal oSignals As CVotingSignalsBase)
		Dim nDPadvisorRating As Integer
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestFLAdvisorRating"

		Try

			' Leaves without counting a test when there are no signals, no data object or no bars,
			' so the caller's test count only grows for comparisons that actually run.
			If (oSignals Is Nothing) OrElse (oDP Is Nothing) OrElse (oDP.NumRec = 0) Then Exit Sub
			lNumTests = lNumTests + 1

			' Recomputes the advisor rating at the last bar (NumRec - 1) with the data object's
			' own periodicity and compression. The result is then compared with the focus-list
			' rating the caller passed in.
			nDPadvisorRating = CStrategyManager.DoAdvisor(oDP, oSignals, oSymbol, oDP.Periodicity, oDP.Compression, oDP.NumRec - 1, False)

			' The failure counter is raised before the throw, so the ByRef count keeps the failure
			' even though control jumps to the Catch. The exception is thrown whatever
			' bErrorOnFailure holds.
			If nDPadvisorRating <> nRating Then
				lNumFailed = lNumFailed + 1
				Throw New Exception("The value of the focus list (" & nRating & ") for symbol " & oSignals.Symbol & " does not match the value of the advisor ( " & nDPadvisorRating & ").")
			End If
		Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' ******************************************************************************************
	''' Description: This function will test the sidevote probe with the sidevote probe code in frmStrategyMain
	'''
	''' Parameters:
	''' bErrorOnFailure - Raise an error if rating is different
	''' lNumTests - Number of tests done
	''' lNumFailed - Number of failed tests
	''' ******************************************************************************************
	Public Sub TestSidVoteProbe(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, _
	 ByVal oDP As CNSDPBase, ByVal nSidSig As enuSignals, ByVal oSignals As CVotingSignalsBase, ByVal sBlock As String, ByVal nRec As Integer)
		Dim nShortSignal As enuSignals
		Dim nLongSignal As enuSignals
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestSidVoteProbe"

		Try
			lNumTests = lNumTests + 1

			' oSignals is ByVal, so swapping in the block-specific signals only changes the local
			' reference, not the caller's object.
			oSignals = oSignals.GetSignals(sBlock)
			' GetBlockSignal fills nLongSignal and nShortSignal by reference for the single record
			' nRec. Both start at zero because they are fresh locals.
			frmStrategyMain.GetBlockSignal(oDP, oSignals, nRec, nLongSignal, nShortSignal)

			' Both directions non-zero on one record is a structural error, so it is counted and
			' thrown. A mismatch on the next branch is only counted.
			If nLongSignal <> 0 And nShortSignal <> 0 Then
				lNumFailed = lNumFailed + 1
				Throw New Exception("A strategy block cannot have a long and a short at the same record.")
			ElseIf nLongSignal <> nSidSig Or nShortSignal <> 0 Then
				lNumFailed = lNumFailed + 1
			End If
		Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' ******************************************************************************************
	''' Description: This function will test each strategy block currently testable thru the Blocks UI
	'''
	''' Parameters:
	''' bErrorOnFailure - Raise an error if rating is different
	''' lNumTests - Number of tests done
	''' lNumFailed - Number of failed tests
	''' ******************************************************************************************
	Public Sub TestStrategyBlocks(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByRef sResults As String)

		Dim sItem As String
		Dim dSeconds As Double
		Dim oSB As CStrategyBlockBase
		Dim colStrategies As SortedList
		Dim sName As String
		Dim sPath As String
		Dim oDP As CDP
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestStrategyBlocks"

		Try

			' Keyed by block Name (see CreateAllStrategyBlocks), so the loops below visit blocks
			' in name order.
			colStrategies = New SortedList
			' Every phase reads and writes the same test strategy database, so each block's
			' settings must live in tables that do not collide with other blocks.
			sPath = UserAppPath & "\Strategies\Test.ots"
			oDP = New CDP

			goIDE.NumNotifyObjects()

			' One test is counted for the suite as a whole; each TestStrategyBlock call below adds
			' its own counts.
			lNumTests = lNumTests + 1

			CreateAllStrategyBlocks(colStrategies)

			Log("")
			' First pass runs the full single-block test for each type. That test builds its own
			' fresh instance from the type name, so the instances held in colStrategies are
			' untouched here.
			For Each oSB In colStrategies.Values
				'Call each blocks test function
				TestStrategyBlock(oSB.GetType.ToString, bErrorOnFailure, lNumTests, lNumFailed, oDP, sResults)
			Next

			' Second pass times a load from empty settings. Each block is first given a readable
			' UniqueID and its previous settings are deleted.
			For Each oSB In colStrategies.Values
				sName = oSB.GetType.ToString()
				'Temporary fix to delete old values from testing.
				'Default names made it very difficult to read results.
				oSB.UniqueID = "xxx" & SafeTableName(oSB.GetType.ToString.Substring(10))
				oSB.DeleteSettings(sPath)
				' Blocks are disposed between phases and loaded again afterwards, so every block's
				' Dispose must leave it in a state where LoadSettings can bring it back.
				TryCast(oSB, IDisposable)?.Dispose()

				' DateAndTime.Timer is seconds since midnight as a Double, so each difference
				' logged below is elapsed seconds formatted to milliseconds.
				dSeconds = DateAndTime.Timer
				oSB.LoadSettings(sPath, sPath, UserAppPath & "\Results\default.otr", "")
				Log("Load (new): " & sName & vbTab & ": " & Format(DateAndTime.Timer - dSeconds, "0.000"))

			Next

			Log("")
			' Third pass times SaveSettings for every block; the save uses False as its second
			' argument.
			For Each oSB In colStrategies.Values
				sName = oSB.GetType.ToString()

				dSeconds = DateAndTime.Timer
				oSB.SaveSettings(sPath, False)
				Log("Save: " & sName & vbTab & ": " & Format(DateAndTime.Timer - dSeconds, "0.000"))
				TryCast(oSB, IDisposable)?.Dispose()
			Next

			Log("")
			' Fourth pass times a reload of the settings that the save pass just wrote.
			For Each oSB In colStrategies.Values
				sName = oSB.GetType.ToString()

				dSeconds = DateAndTime.Timer
				oSB.LoadSettings(sPath, sPath, UserAppPath & "\Results\default.otr", "")
				Log("Load: " & sName & vbTab & ": " & Format(DateAndTime.Timer - dSeconds, "0.000"))
			Next

			Log("")
			' Final pass times deletion so the shared test database is left without these blocks'
			' tables.
			For Each oSB In colStrategies.Values
				sName = oSB.GetType.ToString()

				dSeconds = DateAndTime.Timer
				oSB.DeleteSettings(sPath)
				Log("Delete: " & sName & vbTab & ": " & Format(DateAndTime.Timer - dSeconds, "0.000"))
				TryCast(oSB, IDisposable)?.Dispose()
			Next
		Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' <summary>
	''' Instantiates every registered strategy block ProgID and logs how long each creation took.
	''' The main strategy and the manager are left out of the collection because the suite's
	''' save/load passes are not run on them.
	''' </summary>
	Private Sub CreateAllStrategyBlocks(ByVal colStrategies As SortedList)

		Dim oSB As CStrategyBlockBase
		Dim sItem As String
		Dim sProgID As String
		Dim dSeconds As Double
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.CreateAllStrategyBlocks"

		' gcolAllStrategyBlocks is the global registry; only its values (ProgIDs) are used here.
		For Each sProgID In gcolAllStrategyBlocks.Values

			dSeconds = DateAndTime.Timer
			oSB = CVotingEngineLib.CreateStrategyBlock(sProgID)
			Log("Creation: " & sProgID & vbTab & ": " & Format(DateAndTime.Timer - dSeconds, "0.000"))

			If Not TypeOf oSB Is CStrategyMain AndAlso Not TypeOf oSB Is CStrategyManager Then
				' SortedList.Add throws on a duplicate key, so two blocks reporting the same Name
				' abort creation, and the error reaches the caller's Catch.
				colStrategies.Add(oSB.Name, oSB)
			Else
				' A created main strategy is disposed at once since it is not kept; a created
				' manager is simply dropped.
				If TypeOf oSB Is CStrategyMain Then CType(oSB, CStrategyMain).Dispose()
			End If

		Next
	End Sub


	''' ******************************************************************************************
	''' Description: This function will test a single strategy block
	'''
	''' Parameters:
	''' bErrorOnFailure - Raise an error if rating is different
	''' lNumTests - Number of tests done
	''' lNumFailed - Number of failed tests
	''' ******************************************************************************************
	Public Sub TestStrategyBlock(ByVal sProgID As String, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByVal oDP As COTDPBase, ByRef sResults As String)
		' A Static local keeps its value between calls on this instance. The first call seeds it
		' randomly from 0 to 9999, and later calls add one, so each tested block gets a different
		' UniqueID. For example, Rnd() = 0.4231 gives 4231, then 4232 on the next call. If Rnd()
		' yields a value under 0.0001 the seed is 0 and the next call reseeds.
		Static giRand As Integer
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty
		Dim sName As String
		Dim oSB As CStrategyBlockBase
		Dim oSignals As CVotingSignalsBase
		Dim objOTND2 As TypeAnalyzeSettings
		Dim bNestedTransaction As Boolean
		Dim nNumObjIDs As Integer
		Dim oData As CADOConnection
		Dim i As Integer
		Dim sPath As String
		Dim lNumTables As Integer
		Dim lNumTablesAfterLoad As Integer
		Dim nNumTablesAfterSave As Integer
		Dim nNumTablesAfterDelete As Integer


		sCurrentProcedure = "CTesting.TestStrategyBlock"

		Try
			sPath = UserAppPath & "\Strategies\Test.ots"
			' A separate Jet OLE DB connection to the same strategy file is opened only to count
			' tables before and after the settings calls, independently of the block's own storage
			' code.
			oData = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

			objOTND2 = New TypeAnalyzeSettings
			Dim aePers(0) As enuPeriodicity
			Dim memstream As New System.IO.MemoryStream
			Dim aFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
			Dim anTest(0) As Integer

			' Create test data
			If giRand = 0 Then
				Randomize()
				giRand = CInt(10000 * Rnd())
			Else
				giRand = giRand + 1
			End If

			' The template is copied over the test file on every call, so each block starts from
			' the same database regardless of what earlier blocks left behind.
			FileCopy(UserAppPath & "\Strategies\Template\Default.ots", sPath)

			' ********************
			' Test each strategy
			' ********************
			'Let's make sure we are actually getting back an object for the ProgID we supply.
			oSB = CVotingEngineLib.CreateStrategyBlock(sProgID)

			lNumTests = lNumTests + 1

			' VB's Or evaluates all three lengths; an empty Name, Description or LongDescription
			' each fails the block. The failure is counted before Err.Raise jumps to the Catch.
			If (Len(oSB.Name) = 0) Or (Len(oSB.Description) = 0) Or (Len(oSB.LongDescription) = 0) Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "Name, Description, or LongDescription not set")
			End If

			'All strategy blocks must also implement IStrategyID.
			'Testing IStrategyID.
			oSB.UniqueID = "MyUnID_" & giRand.ToString()
			' Reads UniqueID back, which checks that the setter actually stores the value the test
			' will use later to name its settings.
			If oSB.UniqueID <> "MyUnID_" & giRand.ToString() Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "UniqueID cannot be set")
			End If

			'Test the LoadSettings property
			lNumTests = lNumTests + 1
			' A newly created block must report Dirty; LoadSettings with Nothing as the second
			' path must then clear it.
			If oSB.Dirty = False Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "Dirty should be set on creation.")
			End If
			Call oSB.LoadSettings(sPath, Nothing, UserAppPath & "\Results\default.otr", "")
			If oSB.Dirty = True Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "LoadSettings does not reset the Dirty flag")
			End If

			'Make sure no tables are saved when LoadSettings is called.
			oData.Open()
			' Table count right after loading is the baseline. After DeleteSettings the file must
			' have no more tables than this.
			lNumTablesAfterLoad = oData.NumTables()
			oData.Close()

			lNumTests = lNumTests + 1

			' Test deleting non-existing settings.
			Call oSB.DeleteSettings(sPath)
			Call oSB.DeleteSettings(sPath)

			TryCast(oSB, IDisposable)?.Dispose()

			'Save settings for the very object.
			'This new function ensures that LoadSettings is fully reset.
			lNumTests = lNumTests + 1
			' Load, save and Dispose, then load again on the same object below. This checks that
			' Dispose does not prevent the block from being reloaded and saved.
			Call oSB.LoadSettings(sPath, sPath, UserAppPath & "\Results\default.otr", "")
			oSB.SaveSettings(sPath, False)
			TryCast(oSB, IDisposable)?.Dispose()

			'Now lets do a normal strategy block load.
			Call oSB.LoadSettings(sPath, sPath, UserAppPath & "\Results\default.otr", "")
			oSB.SaveSettings(sPath, False)

			'Make sure all tables are removed when DeleteSettings is called.
			oSB.DeleteSettings(sPath)
			oData.Open()
			nNumTablesAfterDelete = oData.NumTables()
			oData.Close()
			' Any table left above the post-load baseline means DeleteSettings did not remove
			' everything the save created.
			If (nNumTablesAfterDelete > lNumTablesAfterLoad) Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "Not all tables/settings are removed properly!")
			End If

			' Round-trips the block through BinaryFormatter, so every block type and its members
			' must be serializable. Position is reset to 0 because Deserialize reads from the
			' current stream position, which is at the end after Serialize.
			aFormatter.Serialize(memstream, oSB)
			TryCast(oSB, IDisposable)?.Dispose()
			oSB = Nothing
			memstream.Position = 0
			'Bug 677
			oSB = CType(aFormatter.Deserialize(memstream), CStrategyBlockBase)
			memstream.Close()


			' A block rebuilt by deserialization is expected to report Dirty, just like a newly
			' created one.
			If oSB.Dirty = False Then
				lNumFailed = lNumFailed + 1
				Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "LoadSettings does not reset the Dirty flag")
			End If

			' Name is compared case-insensitively with the two full type names. Only a block whose
			' Name matches runs a real Analyze pass on daily bars for a test symbol.
			If (StrComp(oSB.Name, "OSVotingEngine.CStrategyMain", CompareMethod.Text) = 0) Or (StrComp(oSB.Name, "OSVotingEngine.CStrategyManager", CompareMethod.Text) = 0) Then

				oDP = oDP.GetDPEx("ZZZ", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)
				' Analyze settings: backtest ending ten days ago, 250 bars long, market and
				' statistics dates set to now, and the neural network pass set to data-collection
				' initialize.
				objOTND2.dBTEndDate = Now.AddDays(-10)
				objOTND2.nLenBT = 250
				objOTND2.dMarketDate = Now
				objOTND2.dStatsDate = Now
				objOTND2.nPass = enuNeuralNetworkPass.enuCollectDataInitialize
				oSignals = Nothing

				oSB.LoadSettings(sPath, sPath, UserAppPath & "\Results\default.otr", "")
				' oSignals was set to Nothing and is passed for Analyze to fill; the check below
				' treats a still-empty reference as failure.
				oSB.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, 0, False, objOTND2, Nothing, Nothing, oSignals, Nothing, Nothing)

				If oSignals Is Nothing Then
					lNumFailed = lNumFailed + 1
					Err.Raise(-1, "TestBasicStrategyCalls: " & oSB.GetType.ToString(), "oStrategy.Analyze did not return a signals object!")
				End If
			End If

			oData.Dispose()
			TryCast(oSB, IDisposable)?.Dispose()

			' lNumFailed is the caller's running total, so the count written into sResults is
			' cumulative over all blocks tested so far, not per block.
			CheckForErrors("Strategy Block - " & oSB.Name, lNumFailed, sResults)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub


	''' ******************************************************************************************
	''' Description: This function will test the INI settings storage
	'''
	''' Parameters:
	''' bErrorOnFailure - Raise an error if a test fails
	''' nNumTests - Number of tests done
	''' nNumFailed - Number of failed tests
	''' ******************************************************************************************

	Public Sub TestINI(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty
		Dim TempDate As Date
		Dim lTicks As Long

		sCurrentProcedure = "CTesting.TestINI"

		Try

			' Order matters. Concurrency and the 5x5 load/save run first, then TestINIFunctions
			' deletes those sections and drops the table, so the 1x5 and 1x100 runs that follow
			' start from an empty table.
			TestINIConcurrency(bErrorOnFailure, nNumTests, nNumFailed)
			TestINILoadSave(bErrorOnFailure, 5, 5, nNumTests, nNumFailed)
			TestINIFunctions(bErrorOnFailure, nNumTests, nNumFailed)

			TempDate = Now
			lTicks = TempDate.Ticks

			TestINILoadSave(bErrorOnFailure, 1, 5, nNumTests, nNumFailed)
			TempDate = Now
			lTicks = TempDate.Ticks

			TestINILoadSave(bErrorOnFailure, 1, 100, nNumTests, nNumFailed)

		Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Private Sub TestINIConcurrency(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim OTIni1 As CIni
		Dim OTIni2 As CIni
		Dim i As Integer
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestIniConcurrency"

		nNumTests = nNumTests + 1
		' Two independent CIni instances on the same file and table: the second must see the value
		' the first saved while the first is still open.
		OTIni1 = New CIni(UserAppPath & "\TestIni.otd", "Test")
		i = OTIni1.LoadData("Test", "Test", 0)
		' The stored counter advances once per run and wraps at 1000, so it stays in 0..999. For
		' example, a stored 999 becomes 0.
		i = (i + 1) Mod 1000
		OTIni1.SaveData("Test", "Test", i)
		OTIni2 = New CIni(UserAppPath & "\TestIni.otd", "Test")
		' A mismatch is counted and raised only when bErrorOnFailure is True; otherwise it passes
		' silently.
		If i <> OTIni2.LoadData("Test", "Test", 0) Then
			If bErrorOnFailure = True Then
				nNumFailed = nNumFailed + 1
				Err.Raise(-1, "CTesting.TestIni", "Saved data is not read in properly. Database Concurrency problem!")
			End If
		End If
		OTIni1.Dispose()
		OTIni2.Dispose()
	End Sub

	Private Sub TestINILoadSave(ByVal bErrorOnFailure As Boolean, ByVal nNumSections As Integer, ByVal nNumItems As Integer, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim i As Long
		Dim z As Long
		Dim OTiNI As New CIni
		Dim TempDate As Date
		Dim sFileName As String
		Dim sTable As String
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestIniLoadSave"

		nNumTests = nNumTests + 1
		sFileName = UserAppPath & "\TestIni.otd"
		sTable = "INITest"

		' One instance writes and immediately reads back every value. Each read uses a default
		' that differs from the saved value, so a missing key shows as a mismatch instead of
		' passing by accident.
		OTiNI.Initialize(sFileName, sTable)

		' Runs nNumSections by nNumItems cells with eight typed values per cell. The 5x5 call
		' makes 200 save/load pairs, and the 1x100 call makes 800.
		For i = 0 To nNumSections - 1
			For z = 0 To nNumItems - 1
				' Dates differ by z hours per item, and the read-back must equal the saved Date
				' exactly.
				TempDate = Now.AddHours(z)
				OTiNI.SaveData("Test_" & CStr(i), "Boolean_" & CStr(z), True)
				If OTiNI.LoadData("Test_" & CStr(i), "Boolean_" & CStr(z), False) <> True Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type BOOLEAN could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "Date_" & CStr(z), TempDate)
				If OTiNI.LoadData("Test_" & CStr(i), "Date_" & CStr(z), #1/1/1970#) <> TempDate Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Date type could not be saved or loaded.")
				End If
				' Decimal is used for the currency type. For example, z = 3 stores 3.55, and the
				' default of 1.25 cannot match any stored value.
				OTiNI.SaveData("Test_" & CStr(i), "Currency_" & CStr(z), CDec(z + 0.55))
				If OTiNI.LoadData("Test_" & CStr(i), "Currency_" & CStr(z), CDec(1.25)) <> CDec(z + 0.55) Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type CURRENCY could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "Integer_" & CStr(z), CInt(15000 + z))
				' Integer values run from 15000 upward and the default is 3000, so a missing key
				' always fails the comparison.
				If OTiNI.LoadData("Test_" & CStr(i), "Integer_" & CStr(z), 3000) <> 15000 + z Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type INTEGER could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "Single_" & CStr(z), CSng(z + 0.23))
				' The saved Single CSng(z + 0.23) is compared exactly with what is read back, so
				' the store must preserve the Single value without conversion loss.
				If OTiNI.LoadData("Test_" & CStr(i), "Single_" & CStr(z), 1.25F) <> CSng(z + 0.23) Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type SINGLE could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "Long_" & CStr(z), 55000 + z)
				If OTiNI.LoadData("Test_" & CStr(i), "Long_" & CStr(z), 33000L) <> 55000 + z Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type LONG could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "Double_" & CStr(z), CDbl(65323432.23 + z))
				' The Double includes a fractional part, so the store must keep full Double
				' precision for the exact comparison to hold.
				If OTiNI.LoadData("Test_" & CStr(i), "Double_" & CStr(z), 1.25) <> CDbl(65323432.23 + z) Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type DOUBLE could not be saved or loaded.")
				End If
				OTiNI.SaveData("Test_" & CStr(i), "String_" & CStr(z), "Testing #" & CStr(z))
				' The string embeds z, so reading another item's value would also fail.
				If OTiNI.LoadData("Test_" & CStr(i), "String_" & CStr(z), "Foo") <> "Testing #" & CStr(z) Then
					nNumFailed = nNumFailed + 1
					If bErrorOnFailure = True Then Err.Raise(-1, "TestINILoadSave", "Data type STRING could not be saved or loaded.")
				End If
			Next
		Next

		OTiNI.Dispose()

	End Sub

	Private Sub TestINIFunctions(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim i As Long
		Dim z As Long
		Dim OTiNI As New CIni
		Dim sFileName As String
		Dim sTable As String
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestIniFunctions"
		nNumTests = nNumTests + 1
		sFileName = UserAppPath & "\TestIni.otd"
		sTable = "INITest"

		OTiNI.Initialize(sFileName, sTable)

		' Walks sections 0..5 and items 0..5, one more of each than the 5x5 run wrote. DeleteItem
		' and DeleteSection are therefore also exercised on keys that do not exist.
		For i = 0 To 5
			For z = 0 To 5
				OTiNI.DeleteItem("Test_" & CStr(i), "Boolean_" & CStr(z))
				OTiNI.DeleteItem("Test_" & CStr(i), "String_" & CStr(z))
			Next
			' Copies each section onto the one before it before deleting it. For i = 0 the target
			' is "Test_-1", a section no other test writes.
			OTiNI.CopySection("Test_" & CStr(i), "Test_" & CStr(i - 1))
			OTiNI.DeleteSection("Test_" & CStr(i))
		Next
		' Dropping the table leaves nothing behind for the following load/save runs.
		OTiNI.DropTable()

		OTiNI.Dispose()

	End Sub

	''' ******************************************************************************************
	''' Description: This function will test the DHB data store speed and basic functions
	''' ******************************************************************************************
	Public Sub TestDataStore(ByVal sPath As String, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)

		Dim oData As CResultsMgr
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestDataStore"

		Try
			' The constructor and Initialize get the same file, table and results database. All
			' four data-store tests share this one manager, so they read and write the same stored
			' result.
			oData = New CResultsMgr(sPath & "\Results\TestDataStore.otr", "TestDataStore", goDBResults())

			oData.Initialize(sPath & "\Results\TestDataStore.otr", "TestDataStore", goDBResults())

			TestDataStoreBoolean(oData, bErrorOnFailure, lNumTests, lNumFailed)
			TestDataStoreSingle(oData, bErrorOnFailure, lNumTests, lNumFailed)
			TestDataStoreSingleArray(oData, bErrorOnFailure, lNumTests, lNumFailed)
			' The speed run uses 50000 symbols with one save/load each, so it dominates the
			' running time of this test.
			TestDataStoreSpeed(oData, bErrorOnFailure, 50000, 1, lNumTests, lNumFailed)

			oData.Dispose()

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub

	''' ******************************************************************************************
	''' Description: Save\Load data store (Boolean) properties
	''' ******************************************************************************************
	Private Sub TestDataStoreBoolean(ByVal oData As CResultsMgr, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oResult As CVotingResultBase
		Dim oResult2 As CVotingResultBase
		Dim oResult3 As CVotingResultBase = Nothing
		Dim bBoolean As Boolean
		Dim bBooleanReturned As Boolean
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestDataStoreBoolean"

		'Boolean
		oResult = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
		lNumTests = lNumTests + 1
		' Removes today's daily "TestB" item, then opens a second handle for the same result key.
		' Both handles must report the item absent, which checks that the delete is visible
		' outside the handle that made it.
		oResult.DeleteItem(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB")
		oResult2 = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)

		If oResult.LoadBoolean(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB", bBoolean) Or oResult2.LoadBoolean(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB", bBoolean) Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Item found after it got deleted.")
		End If
		' A random value means a value left over from an earlier run fails half of the time
		' instead of never.
		bBoolean = Rnd() > 0.5
		oResult.SaveBoolean(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB", bBoolean)
		If oResult.LoadBoolean(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB", bBooleanReturned) Then
			If bBoolean <> bBooleanReturned Then
				lNumFailed = lNumFailed + 1
				If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data does not return original")
			End If
		Else
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data is not found")
		End If

		' A third, newly fetched handle must also see the saved value, so the save has to reach
		' shared storage, not only the handle that wrote it.
		oResult3 = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)

		If oResult3.LoadBoolean(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestB", bBooleanReturned) Then
			If bBoolean <> bBooleanReturned Then
				lNumFailed = lNumFailed + 1
				If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data does not return original")
			End If
		Else
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data is not found")
		End If

		oResult3.Dispose()
		oResult2.Dispose()

	End Sub

	''' ******************************************************************************************
	''' Description: Save\Load data store (Single) properties
	''' ******************************************************************************************
	Private Sub TestDataStoreSingle(ByVal oData As CResultsMgr, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oResult As CVotingResultBase
		Dim oResult2 As CVotingResultBase
		Dim oResult3 As CVotingResultBase = Nothing
		Dim fSingle As Single
		Dim fSingleReturned As Single
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestDataStoreSingle"

		'Single
		oResult = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
		lNumTests = lNumTests + 1
		' Same delete, save and reload sequence as the Boolean test, on the float item "TestF".
		oResult.DeleteItem(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF")
		oResult2 = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
		If oResult.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingle) Or oResult2.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingle) Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Item found after it got deleted.")
		End If
		oResult.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingle)
		' The value saved is whatever the load left in fSingle plus 1.5. The checks below compare
		' that exact Single, so the store must round-trip it with no loss.
		fSingle = fSingle + CType(1.5, Single)
		oResult.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingle)
		If oResult.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingleReturned) Then
			If fSingle <> fSingleReturned Then
				lNumFailed = lNumFailed + 1
				If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data does not return original")
			End If
		Else
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data is not found")
		End If

		' A handle fetched after the save must return the identical Single value.
		oResult3 = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)

		If oResult3.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestF", fSingleReturned) Then
			If fSingle <> fSingleReturned Then
				lNumFailed = lNumFailed + 1
				If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data does not return original")
			End If
		Else
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save single; data is not found")
		End If

		oResult3.Dispose()
		oResult2.Dispose()

	End Sub

	''' ******************************************************************************************
	''' Description: Save\Load data store (Single array) properties
	''' ******************************************************************************************

	Private Sub TestDataStoreSingleArray(ByVal oData As CResultsMgr, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oResult As CVotingResultBase
		Dim oResult2 As CVotingResultBase
		Dim fData() As Single
		Dim fDataSet(2) As Single
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestDataStoreSingleArray"

		'Arrays
		oResult = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
		lNumTests = lNumTests + 1
		' DeleteAll clears every item of this result, including the Boolean and float items
		' written by the two previous tests.
		oResult.DeleteAll()
		fDataSet(0) = 1
		fDataSet(1) = 2
		fDataSet(2) = 3

		' Any element count above zero after DeleteAll means the delete did not take effect.
		If oResult.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestAF", fData) > 0 Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "LoadDataArray delete did not actually delete!")
		End If
		oResult.SaveFloatArray(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestAF", fDataSet)
		' Both the returned count and the array length must be 3, matching the three values saved.
		If oResult.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestAF", fData) <> 3 Or fData.Length <> 3 Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save returned different number of elements!")
		End If
		' CopyTo overwrites fDataSet with what was loaded, so the check below compares loaded
		' values against the literals 1, 2 and 3, not against the array that was saved.
		fData.CopyTo(fDataSet, 0)
		If fDataSet(0) <> 1 Or fDataSet(1) <> 2 Or fDataSet(2) <> 3 Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save returned different values!")
		End If

		' A second handle must read back the same three elements with the same values.
		oResult2 = oData.GetResult("Test", "CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
		If oResult2.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "TestAF", fData) <> 3 Or fData.Length <> 3 Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save returned different number of elements!")
		End If
		fData.CopyTo(fDataSet, 0)
		If fDataSet(0) <> 1 Or fDataSet(1) <> 2 Or fDataSet(2) <> 3 Then
			lNumFailed = lNumFailed + 1
			If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestDataStore", "Load/Save returned different values!")
		End If
		oResult2.Dispose()

	End Sub

	''' ******************************************************************************************
	''' Description: Test the speed of Load\Save operation for the data object
	''' ******************************************************************************************
	Private Sub TestDataStoreSpeed(ByVal oData As CResultsMgr, ByVal bErrorOnFailure As Boolean, ByVal nNumSymbols As Integer, ByVal nNumSaveLoads As Integer, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim i As Integer
		Dim z As Integer
		Dim lTime As Long
		Dim oResult As CVotingResultBase
		Dim fData As Single
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestDataStoreSpeed"

		lNumTests = lNumTests + 1

		lTime = Now.Ticks

		' Each iteration uses its own symbol and key ("CSCO" or "RSI-C" followed by z), so the run
		' measures creating and writing many distinct results. Only time is measured; the loaded
		' value is not compared.
		For z = 0 To nNumSymbols - 1
			For i = 0 To nNumSaveLoads - 1
				oResult = oData.GetResult("Test", "CSCO" & z.ToString(), "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
				oResult.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "RSI-C" & z.ToString(), 2)
				oResult.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, Now.Date, "RSI-C" & z.ToString(), fData)
				oResult.Dispose()
			Next
			' Forces a collection at z = 0, 1000, 2000 and so on, so handles disposed above do not
			' pile up over 50000 symbols.
			If (z Mod 1000) = 0 Then CVotingEngineLib.ForceGCShared()
		Next

		Timing(lTime, "DataStore Save\Load Time for (" & nNumSymbols.ToString() & ") symbols (" & nNumSaveLoads & ") time(s) each loading\saving: ")
	End Sub

	''' ******************************************************************************************
	''' Description: Test the Profile Import Code
	''' ******************************************************************************************
	Public Sub TestProfileImport(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oImport As CProfileImport
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestProfileImport"

		Try

			oImport = New CProfileImport
			lNumTests = (lNumTests + 1)
			' Uses fixed absolute profile and model paths. Only an exception marks failure; the
			' import's result is not inspected.
			oImport.ImportProfile("Z:\VB60\Profiles\Default.otp", "Default", "Z:\VB60\Models\")

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub

	Public Sub TestFlowChartEditor(ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)

		Dim sPFile As String
		Dim sSFile As String
		Dim oMain As frmStrategyMain
		Dim oVotingTree As CVotingTree
		Dim sBlock As String
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty
		Dim colInputs As SortedList

		sCurrentProcedure = "CTesting.TestFlowChartEditor"

		Try

			sPFile = UserAppPath & "\Profiles\TestFlowChartEditor.otp"
			sSFile = UserAppPath & "\Strategies\TestFlowChartEditor.ots"
			oMain = New frmStrategyMain
			oVotingTree = New CVotingTree
			colInputs = New SortedList


			lNumTests = lNumTests + 1

			' Dir returns an empty string when the file does not exist. In that case an empty
			' database is created with the given locale settings, and closed at once so the editor
			' can open it.
			If Len(Dir(sPFile, FileAttribute.Normal)) = 0 Then
				goDBEngine.CreateDatabase(sPFile, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
			End If

			If Len(Dir(sSFile, FileAttribute.Normal)) = 0 Then
				goDBEngine.CreateDatabase(sSFile, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
			End If

			' The same colInputs list is passed for both input collections, and the window title
			' marks the session as editing the test strategy.
			oMain.InitEditMode(Nothing, sSFile, sPFile, "", oVotingTree, "TestFlowChartEditor", "TestFlowChartEditor", _
			 colInputs, colInputs, True, "", "", True, "", "Editing: TestFlowChartEditor", Nothing, Nothing)

			oMain.Show()

			' Adds nine block types by ProgID through the editor's test hooks, as a user would
			' from the UI.
			oMain.TestAddingBlock("OSVotingEngine.CBlockSystemTesting")
			oMain.TestAddingBlock("OSVotingEngine.CBlockSystemRanking")
			oMain.TestAddingBlock("OSVotingEngine.CBlockClassicOTVoting")
			oMain.TestAddingBlock("OSVotingEngine.CBlockStops")
			oMain.TestAddingBlock("OSVotingEngine.CBlockClassicConfirmation")
			oMain.TestAddingBlock("OSVotingEngine.CBlockFilter")
			oMain.TestAddingBlock("OSVotingEngine.CBlockScoring")
			oMain.TestAddingBlock("OSVotingEngine.CBlockGASignals")
			oMain.TestAddingBlock("OSVotingEngine.CBlockTradePlans")

			' Each move names a block and four related block names by display name, and an empty
			' string leaves that neighbour unset. The calls are replayed in sequence, so each acts
			' on the layout the previous ones left.
			oMain.TestMovingBlock("Orders", "Vote", "Confirm", "Systems", "Performance")
			oMain.TestMovingBlock("Orders", "Systems", "Performance", "", "Systems")
			oMain.TestMovingBlock("Orders", "", "Systems", "Filter", "")
			oMain.TestMovingBlock("Orders", "Filter", "", "", "Confirm")
			oMain.TestMovingBlock("Vote", "Performance", "Confirm", "", "Orders")
			oMain.TestMovingBlock("Filter", "Confirm", "", "Orders", "")

			' Deletes blocks by display name. The names here are the displayed names, not the
			' ProgIDs used when adding.
			oMain.TestDeletingBlock("Filter")
			oMain.TestDeletingBlock("Voter")
			oMain.TestDeletingBlock("Orders")
			oMain.TestDeletingBlock("Performance")
			oMain.TestDeletingBlock("System Testing")
			oMain.TestDeletingBlock("Confirm")
			oMain.TestDeletingBlock("NN Score")
			oMain.TestDeletingBlock("GA Signals")
			oMain.TestDeletingBlock("TradePlans")

			' Re-adds two blocks so the editor closes with a non-empty chart.
			oMain.TestAddingBlock("OSVotingEngine.CBlockClassicOTVoting")
			oMain.TestAddingBlock("OSVotingEngine.CBlockStops")

			' DialogResult is set to OK before Close so the form treats the session as accepted,
			' not cancelled.
			oMain.DialogResult = DialogResult.OK
			oMain.Close()

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub


	Public Sub TestCalcObjectSpeed(ByVal oTestOT As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer, ByVal nCalcType As enuDPCalculationType)
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty
		Dim oDPs() As COTDPBase
		Dim i As Integer
		Dim oCalc As CCalculationsBase
		Dim lTimeStart As Long
		Dim dElapsedSeconds As Double
		Dim j As Integer

		sCurrentProcedure = "CTesting.TestCalcObjectSpeed"

		Try
			nNumTests = nNumTests + 1

			Try

				' Futures bars are requested only for the COT net-long calculation; every other
				' type uses the stock list. A failed setup counts as one failure and skips the
				' timing.
				If Not SetupCalcObjectTest(oTestOT, 1000, nCalcType = enuDPCalculationType.enuDPCalculationTypeCOTNetLongData, oDPs) Then
					nNumFailed = nNumFailed + 1
					Exit Sub
				End If

				oCalc = GetCalcObject(nCalcType)

				goProcess.DoEvents(False)
				goProcess.ProcessMajor = "Testing calculation speed for '" & oCalc.Name & "'; NumRec(" & CStr(1000) & ")"

				lTimeStart = Now.Ticks()
				' Full recalculation, 200 times over every symbol with at least 1000 bars. Start
				' record 0 means the whole series is computed each time.
				For j = 1 To 200 'Run 200 times
					For i = 0 To oDPs.Length - 1
						If oDPs(i).NumRec >= 1000 Then
							oCalc.Calculate(oDPs(i), 0)
						End If
					Next
				Next
				' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. For
				' example, 25,000,000 ticks is 2.5 seconds.
				dElapsedSeconds = (Now.Ticks() - lTimeStart) / 10000000.0
				Log("SPEED" & vbTab & vbTab & vbTab & oCalc.Name & vbTab & vbTab & CStr(1000) & vbTab & Format(dElapsedSeconds, "0.000") & vbTab & "NumSymbols: " & CStr(oDPs.Length))

				goProcess.ProcessMajor = "Testing incremental calculation speed for '" & oCalc.Name
				lTimeStart = Now.Ticks()
				For j = 1 To 200
					For i = 0 To oDPs.Length - 1
						If oDPs(i).NumRec >= 1000 Then
							' Incremental timing: starting at the last record asks the object to
							' update only the newest bar.
							oCalc.Calculate(oDPs(i), oDPs(i).NumRec - 1)
						End If
					Next
				Next
				dElapsedSeconds = (Now.Ticks() - lTimeStart) / 10000000.0
				Log("SPEED INCREMENTAL" & vbTab & oCalc.Name & vbTab & vbTab & CStr(1000) & vbTab & Format(dElapsedSeconds, "0.000"))

			Catch ex As Exception
				Throw ex
			Finally
				' The Finally also runs on the Exit Sub above, so the progress text reads "Done."
				' whichever path ends the test.
				goProcess.ProcessMajor = "Done."
			End Try
		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Public Sub TestCalcObjectIncremental(ByVal oTestOT As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer, ByVal nCalcType As enuDPCalculationType)
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty
		Dim oDPs() As COTDPBase
		Dim oCalc1 As CCalculationsBase
		Dim oCalc2 As CCalculationsBase
		Dim i As Integer
		Dim j As Integer
		Dim oDP As COTDPBase

		sCurrentProcedure = "CTesting.TestCalcObjectSpeed"

		Try
			nNumTests = nNumTests + 1

			If Not SetupCalcObjectTest(oTestOT, 1000, nCalcType = enuDPCalculationType.enuDPCalculationTypeCOTNetLongData, oDPs) Then
				nNumFailed = nNumFailed + 1
				Exit Sub
			End If

			' Each symbol gets a newly built pair of calculation objects, so no state carries over
			' between symbols.
			For i = 0 To oDPs.Length - 1
				goProcess.DoEvents(False)
				oCalc1 = GetCalcObject(nCalcType)
				oCalc2 = GetCalcObject(nCalcType)

				goProcess.ProcessMajor = "Testing incremental calculation for '" & oCalc2.Name & "' " & String.Format("{0}/{1}", i, oDPs.Length - 1)

				For j = 0 To oDPs(i).NumRec - 1
					' For every record j, a copy built from the data by Copy(j) is processed, then
					' computed twice: in full from record 0, and incrementally from j - 1 (which
					' is -1 when j = 0). Both must agree.
					oDP = CType(CType(oDPs(i), CDP).Copy(j), COTDPBase)
					oDP.ProcessDP(True, False, 0, False)
					oCalc1.Calculate(oDP, 0)
					oCalc2.Calculate(oDP, j - 1)
					' A non-zero CompareTo counts one failure per record, so a single symbol can
					' add many failures.
					If oCalc2.CompareTo(oCalc1) <> 0 Then
						nNumFailed = nNumFailed + 1
					End If
				Next
			Next

			goProcess.ProcessMajor = "Done"

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' <summary>
	''' Builds the standard test profile (the futures one, or the "Dow 30" list for stocks) with
	''' nNumRec bars. If too few bars exist it shows the error in a message box and returns False,
	''' leaving aoDP unset.
	''' </summary>
	Private Function SetupCalcObjectTest(ByVal oTestOT As IOTTesting, ByVal nNumRec As Integer, ByVal bFutures As Boolean, ByRef aoDP() As COTDPBase) As Boolean
		Dim sErr As String

		If bFutures Then
			oTestOT.CreateStandardProfile("CalcObjectsFutures-Test", True, "", nNumRec)
		Else
			oTestOT.CreateStandardProfile("CalcObjects-Test", False, "Dow 30", nNumRec)
		End If

		If oTestOT.CheckMinBars(nNumRec, sErr) = False Then
			MsgBox(sErr, MsgBoxStyle.Critical)
			Return False
		End If

		aoDP = GetDPs(oTestOT)

		Return True
	End Function

	''' <summary>
	''' Maps the calculation type to a new calculation object, sets the medium term, and resets
	''' every parameter to its default. Each test therefore starts from the same settings whatever a
	''' previous object used.
	''' </summary>
	Private Function GetCalcObject(ByVal nCalcType As enuDPCalculationType) As CCalculationsBase
		Dim oCalc As CCalculationsBase
		Dim i As Integer

		Select Case nCalcType
			Case enuDPCalculationType.enuDPCalculationTypeVolatility
				oCalc = New OSIndi.CCalc_DPVolatility
			Case enuDPCalculationType.enuDPCalculationTypeTrendLines
				oCalc = New OSIndi.CCalc_DPTrendLines
			Case enuDPCalculationType.enuDPCalculationTypeTrendLines
				oCalc = New OSIndi.CCalc_DPZigZags
			Case enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg
				oCalc = New OSIndi.CCalc_SimpleMovAvg
			Case enuDPCalculationType.enuDPCalculationTypeMedian
				oCalc = New OSIndi.CCalc_DPMedian
			Case enuDPCalculationType.enuDPCalculationTypeCOTNetLongData
				oCalc = New OSIndi.CCalc_DPCOTData
			Case enuDPCalculationType.enuDPCalculationTypePointAndFigure
				oCalc = New OSIndi.CCalc_PointAndFigure
			Case Else
				Log("Unknown calc type: " & CStr(CInt(nCalcType)))
				oCalc = Nothing
		End Select

		oCalc.Term = enuTerm.enuTermMedium

		For i = 0 To oCalc.NumParameters - 1
			oCalc.ParameterValue(i) = oCalc.ParameterValueDefault(i)
		Next

		Return oCalc
	End Function

	''' <summary>
	''' Fetches the daily focus-list data and copies it into a typed array of nNumSymbols items.
	''' With zero symbols, ReDim to -1 yields an empty array; a missing array returns Nothing.
	''' </summary>
	Private Function GetDPs(ByVal oTestOT As IOTTesting) As COTDPBase()
		Dim aoOTDP() As IOTDP
		Dim aoDP() As COTDPBase
		Dim i As Integer
		Dim nNumSymbols As Integer

		oTestOT.GetFocusListData(enuPeriodicity.enuPeriodDaily, 1, aoOTDP, nNumSymbols)

		If aoOTDP Is Nothing Then
			Return Nothing
		End If

		ReDim aoDP(nNumSymbols - 1)

		For i = 0 To nNumSymbols - 1
			aoDP(i) = CType(aoOTDP.GetValue(i), COTDPBase)
		Next

		Return aoDP
	End Function

	Public Sub TestPointAndFigure(ByVal oTestOT As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim sErr As String
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestPointAndFigure"

		Try
			Try
				' The busy cursor is cleared in the Finally, which also runs on the early Exit Sub
				' when bars are missing.
				goMouse.Busy()

				' Builds a "Nasdaq 100" profile with 1000 bars; both sub-tests below then work on
				' that profile.
				oTestOT.CreateStandardProfile("AutoTestCalculations", False, "Nasdaq 100", 1000)

				If oTestOT.CheckMinBars(1000, sErr) = False Then
					MsgBox(sErr, MsgBoxStyle.Critical)
					Exit Sub
				End If

				TestPointAndFigureAntiCheat1(oTestOT, bErrorOnFailure, nNumTests, nNumFailed)
				TestPointAndFigureAnticheatRealData(oTestOT, bErrorOnFailure, nNumTests, nNumFailed)
			Finally
				goMouse.Done()
			End Try

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Private Sub TestPointAndFigureAntiCheat1(ByVal oTestOT As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim oDP As COTDPBase
		Dim nNumData As Integer
		Dim i As Integer
		Dim nDS As Integer	' current data set
		Dim nRec As Integer 'current record
		Dim sErr As String
		Dim nParamSet As Integer ' current param set index
		Dim nIndex As Integer
		Dim oCalc As CCalculationsBase
		Dim atColumns() As CPNFColumn
		Dim nNumColumns As Integer
		Dim atBoxes() As CPNFBox
		Dim nNumBoxes As Integer
		Dim afStartVal(2) As Single
		Dim afEndVal(2) As Single
		Dim afIncrementVal(2) As Single
		Dim afDefVal(2) As Single
		Dim afCurVal(2) As Single
		Dim abOptimize(2) As Boolean
		Dim afParam()() As Single
		Dim nNumCombin As Integer
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestPointAndFigureAntiCheat1"

		goProcess.DoEvents(False)

		' Fill parameter data
		' Param 0:
		afStartVal(0) = 1
		afEndVal(0) = 3
		afIncrementVal(0) = 1
		afDefVal(0) = 1
		abOptimize(0) = True
		' Param 1:
		afStartVal(1) = 1
		afEndVal(1) = 5
		afIncrementVal(1) = 1
		afDefVal(1) = 1
		abOptimize(1) = True
		' Param 2:
		afStartVal(2) = 1
		afEndVal(2) = 4
		afIncrementVal(2) = 1
		afDefVal(2) = 3
		abOptimize(2) = True

		' Get parameter value combinations to be tested
		Call GetParameterCombinations(3, 2, afStartVal, afEndVal, afIncrementVal, afDefVal, afCurVal, abOptimize, afParam, nNumCombin)

		' Test
		For i = 0 To 2
			' Loops over three start-record modes, three synthetic data sets and four sizes (200,
			' 300, 400, 500 bars), with all 60 parameter sets each: 2160 calculations in total.
			For nDS = 0 To 2
				goProcess.DoEvents(False)

				For nNumData = 200 To 500 Step 100
					goProcess.ProcessMajor = "Testing Point&Figure (" & CStr(nDS) & ", " & CStr(nNumData) & ");  Anti-Cheat 1."

					oDP = New CDP
					' The calculation is bound to this data object using the first parameter set.
					' The inner loop then overwrites its parameters for each combination.
					oCalc = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePointAndFigure, enuTerm.enuTermMedium, afParam(0))

					' Fill data set
					oTestOT.CreateDataSet(nDS, oDP, nNumData, enuPeriodicity.enuPeriodDaily, 1, False)

					' Picks the record passed to Calculate. Mode 0 uses 100. Mode 1 uses NumRec -
					' 250 but not below 99. Mode 2 uses 250 but not past the last bar. With 200
					' bars, mode 1 gives 99 and mode 2 gives 199; with 500 bars both give 250.
					Select Case i
						Case 0
							nRec = 100 ' Earliest record to calculate
						Case 1
							nRec = CInt(IIf((oDP.NumRec - 250) < 99, 99, oDP.NumRec - 250))
						Case 2
							nRec = CInt(IIf(oDP.NumRec > 250, 250, oDP.NumRec - 1))
					End Select

					' Try all optimization combinations
					For nParamSet = 0 To nNumCombin - 1

						' Set current optimizaiton parameters
						For nIndex = 0 To oCalc.NumParameters - 1
							oCalc.ParameterValue(nIndex) = afParam(nParamSet)(nIndex)
						Next

						' Calculate
						oCalc.Calculate(oDP, nRec)
						oCalc.PointAndFigureData(atColumns, nNumColumns, atBoxes, nNumBoxes, Nothing)

						' Validate data
						If Not ValidatePFData(oDP, 0, nNumData, atColumns, nNumColumns, atBoxes, nNumBoxes, sErr) Then
							sErr = String.Format("Symbol={0}, StartDate={1}, EndDate={2}, DataSet={3}: {4}", oDP.Symbol, oDP.Date(nRec), oDP.Date(oDP.NumRec - 1), nDS, sErr)
							If bErrorOnFailure Then
								Throw New ApplicationException(sErr)
							Else
								Log(sErr)
							End If
						End If

						goProcess.DoEvents(False)
					Next
				Next
			Next
		Next
		nNumTests = nNumTests + 1
	End Sub

	Private Sub TestPointAndFigureAnticheatRealData(ByVal oTestOT As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim aoDP() As IOTDP
		Dim nNumDPs As Integer
		Dim i As Integer
		Dim sErr As String
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestPointAndFigureAnticheatRealData"

		oTestOT.GetFocusListData(enuPeriodicity.enuPeriodDaily, 1, aoDP, nNumDPs)

		' With no focus-list symbols the test either throws or logs and returns, and then no test
		' is counted.
		If nNumDPs = 0 Then
			sErr = "TestStrategyAnticheatRealData: no symbols to test."
			If bErrorOnFailure Then
				Throw New ApplicationException(sErr)
			Else
				Log(sErr)
				Exit Sub
			End If
		End If

		For i = 0 To nNumDPs - 1
			TestPointAndFigureSymbolRealData(CType(aoDP(i), COTDPBase), bErrorOnFailure)
		Next
		nNumTests = nNumTests + 1
	End Sub

	Private Sub TestPointAndFigureSymbolRealData(ByVal oDP As COTDPBase, ByVal bErrorOnFailure As Boolean)
		Dim nStartRec As Integer
		Dim nEndRec As Integer
		Dim nRec As Integer
		Dim nIndex As Integer ' current param set index
		Dim sErr As String
		Dim oCalc As CCalculationsBase
		Dim atColumns() As CPNFColumn
		Dim nNumColumns As Integer
		Dim atBoxes() As CPNFBox
		Dim nNumBoxes As Integer
		Dim atPrevColumns() As CPNFColumn = Nothing
		Dim nPrevNumColumns As Integer
		Dim atPrevBoxes() As CPNFBox = Nothing
		Dim nPrevNumBoxes As Integer
		Dim nPrevEndRec As Integer
		Dim nIndex2 As Integer
		Dim bError As Boolean
		Dim oPrevDP As COTDPBase
		Dim afStartVal(2) As Single
		Dim afEndVal(2) As Single
		Dim afIncrementVal(2) As Single
		Dim afDefVal(2) As Single
		Dim afCurVal(2) As Single
		Dim abOptimize(2) As Boolean
		Dim afParam()() As Single
		Dim nNumCombin As Integer
		Dim sCurrentProcedure As String

		sCurrentProcedure = "CTesting.TestPointAndFigureSymbolRealData"

		goProcess.ProcessMajor = oDP.Symbol + ": Testing P&F real data range."
		goProcess.DoEvents(False)

		' Fill parameter data
		' Param 0:
		afStartVal(0) = 1
		afEndVal(0) = 3
		afIncrementVal(0) = 1
		afDefVal(0) = 1
		abOptimize(0) = True
		' Param 1:
		afStartVal(1) = 1
		afEndVal(1) = 5
		afIncrementVal(1) = 1
		afDefVal(1) = 1
		abOptimize(1) = True
		' Param 2:
		afStartVal(2) = 1
		afEndVal(2) = 4
		afIncrementVal(2) = 1
		afDefVal(2) = 3
		abOptimize(2) = True

		' Get parameter value combinations to be tested
		Call GetParameterCombinations(3, 2, afStartVal, afEndVal, afIncrementVal, afDefVal, afCurVal, abOptimize, afParam, nNumCombin)


		' One calculation object per symbol, bound to this data, first with parameter set 0.
		oCalc = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePointAndFigure, enuTerm.enuTermMedium, afParam(0))

		nEndRec = oDP.NumRec - 1
		' Tests only the last 500 bars. With 1000 bars, records 500..999 are checked, which for 60
		' parameter sets means 30,000 calculations per symbol.
		nStartRec = oDP.NumRec - 500

		' Try all param sets
		For nIndex = 0 To nNumCombin - 1
			For nIndex2 = 0 To oCalc.NumParameters - 1
				oCalc.ParameterValue(nIndex2) = afParam(nIndex)(nIndex2)
			Next

			' Clearing the previous column count makes the first record of each parameter set only
			' validated, since there is no earlier result to compare with.
			nPrevNumColumns = 0

			'Testing anticheat
			For nRec = nStartRec To nEndRec
				goProcess.ProcessMajor = oDP.Symbol + ": Testing P&F real data(ParamSet=" + CStr(nIndex) + "/" + CStr(nNumCombin) + ", EndDate=" + Format(oDP.Date(nRec), "") + ", EndRec=" + CStr(nRec) + ")"

				' Each step computes from a copy built with Copy(nRec + 1), and the result is
				' validated against records 0..nRec. The output for bar nRec can then be compared
				' with the output for bar nRec - 1.
				oPrevDP = DirectCast(CType(oDP, CDP).Copy(nRec + 1), COTDPBase)

				oCalc.Calculate(oPrevDP, 0)
				oCalc.PointAndFigureData(atColumns, nNumColumns, atBoxes, nNumBoxes, Nothing)

				bError = Not ValidatePFData(oPrevDP, 0, nRec, atColumns, nNumColumns, atBoxes, nNumBoxes, sErr)
				' The anti-cheat comparison runs only when validation passed and a previous step
				' exists. Everything the previous step had finished must come out unchanged now
				' that one more bar is visible.
				If Not bError AndAlso nPrevNumColumns > 0 Then
					bError = Not CheckPFDataAnticheat(oPrevDP, atColumns, nNumColumns, atBoxes, nNumBoxes, nRec, atPrevColumns, nPrevNumColumns, atPrevBoxes, nPrevNumBoxes, nPrevEndRec, sErr)
				End If

				' The current output becomes the reference for the next record.
				atPrevColumns = atColumns
				nPrevNumColumns = nNumColumns
				atPrevBoxes = atBoxes
				nPrevNumBoxes = nNumBoxes
				nPrevEndRec = nRec

				If bError Then
					' The message reports the whole tested window (start and end dates), not the
					' single record that failed.
					sErr = String.Format("Symbol={0}, StartDate={1}, EndDate={2}: {3}", oDP.Symbol, oDP.Date(nStartRec), oDP.Date(nEndRec), sErr)
					If bErrorOnFailure Then
						Throw New ApplicationException(sErr)
					Else
						Log(sErr)
					End If
				End If

				goProcess.DoEvents(False)
			Next
		Next

	End Sub

	' Checks
	Private Function ValidatePFData(ByVal oDP As COTDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal atBoxes() As CPNFBox, ByVal nNumBoxes As Integer, ByRef sErr As String) As Boolean
		Dim i As Integer

		' Checks structural consistency of Point & Figure output, first per column and then per
		' box, and returns False with a description in sErr at the first problem. Having no
		' columns or no boxes at all is itself a failure.
		If nNumColumns <= 0 Or nNumBoxes <= 0 Then
			sErr = "No P&F data calculated"
			Return False
		End If

		For i = 0 To nNumColumns - 1
			With atColumns(i)
				If .nDirection <> enuDirection.enuDirectionDown And .nDirection <> enuDirection.enuDirectionUp Then
					sErr = String.Format("Columns {0} has invalid direction: {1}", i, .nDirection)
					Return False
				End If

				If .nNumBoxes <= 0 Then
					sErr = String.Format("Columns {0} has ZERO boxes.", i)
					Return False
				End If

				' Within a column, the box index in slot 0 (down) must not exceed the one in slot
				' 1 (up).
				If .anBox(0) > .anBox(1) Then
					sErr = String.Format("Columns {0}: Invalid Up/Down Box Index values: DownBox={1}, UpBox={2}.", i, .anBox(0), .anBox(1))
					Return False
				End If

				' First and last box indexes must lie in 0..nNumBoxes inclusive and be in order.
				If .nFirstBoxIndex < 0 Or .nFirstBoxIndex > nNumBoxes Or .nLastBoxIndex < 0 Or .nLastBoxIndex > nNumBoxes Or .nFirstBoxIndex > .nLastBoxIndex Then
					sErr = String.Format("Columns {0}: Invalid First/Last Box Index values: FirstBox={1}, LastBox={2}.", i, .nFirstBoxIndex, .nLastBoxIndex)
					Return False
				End If
			End With
		Next

		For i = 0 To nNumBoxes - 1
			With atBoxes(i)
				If .nDirection <> enuDirection.enuDirectionDown And .nDirection <> enuDirection.enuDirectionUp Then
					sErr = String.Format("Box {0} has invalid direction: {1}", i, .nDirection)
					Return False
				End If

				' The column number is accepted in 0..nNumColumns inclusive.
				If .nColumn < 0 Or .nColumn > nNumColumns Then
					sErr = String.Format("Box {0} has out-of-range Column Number (nColumn) value: {1}", i, .nColumn)
					Return False
				End If

				If .nPriceIndex < nStartRec Or .nPriceIndex > nEndRec Then
					sErr = String.Format("Box {0} has out-of-range PriceIndex value: {1}", i, .nPriceIndex)
					Return False
				End If

				' The next-box price index must be within the range, except for the final box,
				' which may point one past the end. For example, with nEndRec = 299 the last box
				' may hold 300, but not 301.
				If .nPriceIndexNextBox < nStartRec Or (i < nNumBoxes - 1 And .nPriceIndexNextBox > nEndRec) Or (i = nNumBoxes - 1 And .nPriceIndexNextBox > nEndRec + 1) Then
					sErr = String.Format("Box {0} has out-of-range PriceIndexNextBox value: {1}", i, .nPriceIndexNextBox)
					Return False
				End If

				' A box's next-box index may not come before its own price index.
				If .nPriceIndexNextBox < .nPriceIndex Then
					sErr = String.Format("Box {0} has bad relation between PriceIndex/PriceIndexNextBox values: PriceIndex={1}, PriceIndexNextBox={2}", i, .nPriceIndex, .nPriceIndexNextBox)
					Return False
				End If
			End With
		Next
		Return True
	End Function

	Private Function CheckPFDataAnticheat(ByVal oDP As COTDPBase, ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal atBoxes() As CPNFBox, ByVal nNumBoxes As Integer, ByVal nEndRec As Integer, ByVal atPrevColumns() As CPNFColumn, ByVal nPrevNumColumns As Integer, ByVal atPrevBoxes() As CPNFBox, ByVal nPrevNumBoxes As Integer, ByVal nPrevEndRec As Integer, ByRef sErr As String) As Boolean
		Dim i As Integer
		Dim j As Integer
		Dim atCol As CPNFColumn
		Dim atPrevCol As CPNFColumn
		Dim atBox As CPNFBox
		Dim atPrevBox As CPNFBox
		Dim nStartCol As Integer

		' Number of columns anticheat
		If nNumColumns < nPrevNumColumns Then
			sErr = String.Format("Too many columns: Current number of columns={0} > previous number of columns={1}.", nNumColumns, nPrevNumColumns)
			Return False
		ElseIf nNumBoxes < nPrevNumBoxes Then
			sErr = String.Format("Too many columns: Current number of boxes={0} > previous number of boxes={1}.", nNumBoxes, nPrevNumBoxes)
			Return False
		End If

		' We want to test everything except for last column
		If nNumColumns = nPrevNumColumns Then
			' nStartCol = count - 2 makes the exact comparison below skip the last column. For
			' example, with 5 columns before and after, columns 0..3 are compared exactly and
			' column 4 was checked above.
			nStartCol = nPrevNumColumns - 2

			' If the same number of columns, we expect last column changes allowed within current box array range
			' All other boxes should be the same as in the previous calc
			i = nNumColumns - 1
			atCol = atColumns(i)
			atPrevCol = atPrevColumns(i)
			If atCol.nDirection <> atPrevCol.nDirection _
					Or atCol.nFirstBoxIndex <> atPrevCol.nFirstBoxIndex _
					Or atCol.nLastBoxIndex < atPrevCol.nLastBoxIndex _
					Or atCol.nNumBoxes < atPrevCol.nNumBoxes Then
				sErr = String.Format("Column {0}: data from the future has been used.", i)
				Return False
			End If
			If atCol.nDirection = enuDirection.enuDirectionDown Then
				If atCol.anBox(1) <> atPrevCol.anBox(1) Or atCol.anBox(0) > atPrevCol.anBox(0) Then
					sErr = String.Format("Column {0}: data from the future has been used.", i)
					Return False
				End If
			Else
				If atCol.anBox(0) <> atPrevCol.anBox(0) Or atCol.anBox(1) < atPrevCol.anBox(1) Then
					sErr = String.Format("Column {0}: data from the future has been used.", i)
					Return False
				End If
			End If
		Else
			' When a column was added, every previous column, including the old last one, must now
			' be final. For example, going from 5 to 6 columns compares columns 0..4 exactly.
			nStartCol = nPrevNumColumns - 1
		End If

		' The rest of columns
		For i = 0 To nStartCol
			atCol = atColumns(i)
			atPrevCol = atPrevColumns(i)
			If atCol.nDirection <> atPrevCol.nDirection _
					Or atCol.nFirstBoxIndex <> atPrevCol.nFirstBoxIndex _
					Or atCol.nLastBoxIndex <> atPrevCol.nLastBoxIndex _
					Or atCol.nNumBoxes <> atPrevCol.nNumBoxes Then
				sErr = String.Format("Column {0}: data from the future has been used.", i)
				Return False
			End If

			' Check box indexes
			For j = 0 To atPrevCol.anBox.Length - 1
				If atPrevCol.anBox(j) <> atCol.anBox(j) Then
					sErr = String.Format("Column {0}: data from the future has been used.", i)
					Return False
				End If
			Next
		Next

		' Now let's check all boxes, they should be exactly the same
		For i = 0 To nPrevNumBoxes - 1
			atBox = atBoxes(i)
			atPrevBox = atPrevBoxes(i)
			If atBox.nDirection <> atPrevBox.nDirection _
							Or atBox.nBox <> atPrevBox.nBox _
							Or atBox.nBoxColIndex <> atPrevBox.nBoxColIndex _
							Or atBox.nColumn <> atPrevBox.nColumn _
							Or atBox.nPriceIndex <> atPrevBox.nPriceIndex _
							Or atBox.nPriceIndexNextBox <> atPrevBox.nPriceIndexNextBox _
							Or atBox.fBoxPrice <> atPrevBox.fBoxPrice Then
				sErr = String.Format("Column {0}, Box {1}: data from the future has been used.", atPrevBox.nColumn, i)
				Return False
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Enumerates every parameter combination by recursion, from index nParNum down to 0, so
	''' parameter 0 varies fastest. Each completed combination (nParNum &lt; 0) is appended to the
	''' jagged afParam, which ReDim Preserve grows one row at a time. The caller must start
	''' nNumCombin at 0.
	''' </summary>
	Private Sub GetParameterCombinations(ByVal nNumParam As Integer, ByVal nParNum As Integer, ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, ByVal afDef() As Single, ByVal afCur() As Single, ByVal abOptimize() As Boolean, ByRef afParam()() As Single, ByRef nNumCombin As Integer)
		Dim nIndex As Integer
		Dim fValue As Single

		' Can be done recursively
		If nParNum < 0 Then
			ReDim Preserve afParam(nNumCombin)
			ReDim Preserve afParam(nNumCombin)(nNumParam - 1)
			For nIndex = 0 To nNumParam - 1
				afParam(nNumCombin)(nIndex) = afCur(nIndex)
			Next
			nNumCombin = nNumCombin + 1
		ElseIf Not abOptimize(nParNum) Then
			' skip
			afCur(nParNum) = afDef(nParNum)
			Call GetParameterCombinations(nNumParam, nParNum - 1, afMin, afMax, afInc, afDef, afCur, abOptimize, afParam, nNumCombin)
		ElseIf afInc(nParNum) <= 0 Then
			' skip
			afCur(nParNum) = afMin(nParNum)
			Call GetParameterCombinations(nNumParam, nParNum - 1, afMin, afMax, afInc, afDef, afCur, abOptimize, afParam, nNumCombin)
		ElseIf (afMax(nParNum) - afMin(nParNum)) * afInc(nParNum) <= 0 Then
			' skip
			' MIN > MAX or MIN < MAX, but INC <0; do nothing
		Else
			' A Single loop from 1 to 4 in steps of 1 gives 1, 2, 3 and 4, and each value is
			' written into afCur before recursing on the next lower parameter.
			For fValue = afMin(nParNum) To afMax(nParNum) Step afInc(nParNum)
				afCur(nParNum) = fValue
				Call GetParameterCombinations(nNumParam, nParNum - 1, afMin, afMax, afInc, afDef, afCur, abOptimize, afParam, nNumCombin)
			Next
		End If

	End Sub


	''' ******************************************************************************************
	''' Description: This function will test all the AI Strategy UI Blocks.
	'''
	''' Parameters:
	''' nNumTests - Number of tests done
	''' nNumFailed - Number of failed tests
	''' ******************************************************************************************
	Public Sub TestAIBlocks(ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim oScore As frmBlockScore
		Dim oScoring As frmBlockScoring
		Dim oGA As frmBlockGA
		Dim oGASignals As frmBlockGASignals
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestAIBlocks"

		Try
			oScore = New frmBlockScore
			oScoring = New frmBlockScoring
			oGA = New frmBlockGA
			oGASignals = New frmBlockGASignals
			nNumTests = nNumTests + 1

			Try

				' Each AI block form is shown, closed and disposed in turn, so a failure in any of
				' them stops the remaining forms from being tried.
				oScore.Show()
				oScore.Close()
				oScore.Dispose()

				oScoring.Show()
				oScoring.Close()
				oScoring.Dispose()

				oGA.Show()
				oGA.Close()
				oGA.Dispose()

				oGASignals.Show()
				oGASignals.Close()
				oGASignals.Dispose()

			Catch ex As Exception
				' Wraps the failure together with the current Err number and description, so the
				' outer filter and LogError see both.
				Throw New CException(Err.Number, Err.Description, ex)
			Finally
				goProcess.ProcessMajor = "Done."

			End Try

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' ******************************************************************************************
	''' Description: This function will test all the AI systems in the test profile to make sure
	'''  they have completed training for all relevant data.
	'''
	''' Parameters:
	''' sNNPath - Path that holds neural network training data
	''' sGAPath - Path that holds genetic algorithm training data
	''' ******************************************************************************************
	Public Sub CheckTrainingSuccess(ByVal sNNPath As String, ByVal sGAPath As String, ByVal sNNSymbolPath As String, _
	 ByVal sNNDynamicPath As String, ByVal sNNClusterPath As String, ByVal sCMPath As String, ByVal sCMSymbolPath As String, _
	 ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
		Dim oGA As CGeneticAlgorithm
		Dim bLongGAComplete As Boolean
		Dim bShortGAComplete As Boolean
		Dim bAnyGAData As Boolean
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.CheckTrainingSuccess"

		Try
			' Five tests are counted up front regardless of outcome. Each failing check below adds
			' one failure and logs which network, matrix or algorithm failed.
			nNumTests = nNumTests + 5

			' Test neural networks
			If Not CheckNNTrainingSuccess(sNNPath, nNumFailed) Then

				Log("Global network training failed!")

			End If
			If Not CheckNNTrainingSuccess(sNNSymbolPath, nNumFailed) Then

				Log("Symbol network training failed!")

			End If

			If Not CheckNNTrainingSuccess(sNNDynamicPath, nNumFailed) Then

				Log("Dynamic network training failed!")

			End If

			If Not CheckNNTrainingSuccess(sNNClusterPath, nNumFailed) Then

				Log("Cluster network training failed!")

			End If


			If Not CheckConsensusTrainingSuccess(sCMPath, nNumFailed) Then

				Log("Global consensus matrix training failed!")

			End If

			If Not CheckConsensusTrainingSuccess(sCMSymbolPath, nNumFailed) Then

				Log("Symbol consensus matrix training failed!")

			End If

			' Test genetic algorithms
			oGA = New CGeneticAlgorithm("GA Signals", 10, sGAPath)
			' CheckKBs reports by reference whether long and short training finished and whether
			' any data was collected.
			oGA.CheckKBs(bLongGAComplete, bShortGAComplete, bAnyGAData)
			' Missing training on either side counts a single failure, even if both sides failed.
			If Not bLongGAComplete Or Not bShortGAComplete Then
				nNumFailed = nNumFailed + 1
				' IIf picks "D" or "No d" to complete the sentence, for example "No data was
				' collected..." when bAnyGAData is False.
				Log(CStr(IIf(bAnyGAData, "D", "No d")) & "ata was collected for training of genetic algorithm.")
				If Not bLongGAComplete Then
					Log("Training of long genetic algorithm failed!.")
				End If
				If Not bShortGAComplete Then
					Log("Training of short genetic algorithm failed!")
				End If
			End If

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' <summary>
	''' Opens the network database at the given path, asks for the training and data state of the
	''' "NN Score" network on both sides, and closes the connection before judging. Either side
	''' untrained counts one failure and returns False, with a log of whether data had been
	''' collected for it.
	''' </summary>
	Private Function CheckNNTrainingSuccess(ByVal sNNPath As String, ByRef nNumFailed As Integer) As Boolean
		Dim oNN As New CNeuralNetwork
		Dim oData As CADOConnection
		Dim bLongsAvail As Boolean
		Dim bShortsAvail As Boolean
		Dim bDataLong As Boolean
		Dim bDataShort As Boolean
		Dim bTrainLong As Boolean
		Dim bTrainShort As Boolean

		oData = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sNNPath)
		oData.Open()
		oNN.CheckNetworkExistance(oData, "NN Score", bTrainLong, bTrainShort, bLongsAvail, bShortsAvail, bDataLong, bDataShort)
		oData.Close()
		oData.Dispose()
		If bTrainLong = False Or bTrainShort = False Then

			nNumFailed = nNumFailed + 1

			If bTrainLong = False Then
				Log(CStr(IIf(bDataLong, "D", "No d")) & "ata was collected for training of long neural network.")
				Log("Training of long neural network failed.")
			End If
			If bTrainShort = False Then
				Log(CStr(IIf(bDataShort, "D", "No d")) & "ata was collected for training of short neural network.")
				Log("Training of short neural network failed.")
			End If

			' Return failure
			Return False

		Else

			Return True

		End If
	End Function

	''' <summary>
	''' Same pattern for the "Consensus" matrix: existence of trained long and short matrices, plus
	''' whether collected data exists for each side (bDatad for long, bDatat for short).
	''' </summary>
	Private Function CheckConsensusTrainingSuccess(ByVal sCMPath As String, ByRef nNumFailed As Integer) As Boolean
		Dim oMatrix As New CMatrix
		Dim oData As CADOConnection
		Dim bTrainLong As Boolean
		Dim bTrainShort As Boolean
		Dim bDatad As Boolean
		Dim bDatat As Boolean

		oData = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sCMPath)
		oData.Open()
		oMatrix.CheckMatrixExistance(oData, "Consensus", bTrainLong, bTrainShort)
		oMatrix.CheckDataExistance(oData, "Consensus", bDatad, bDatat)
		oData.Close()
		oData.Dispose()
		If bTrainLong = False Or bTrainShort = False Then

			nNumFailed = nNumFailed + 1

			If bTrainLong = False Then
				Log(CStr(IIf(bDatad, "D", "No d")) & "ata was collected for training of long consensus matrix.")
				Log("Training of long consensus matrix failed.")
			End If
			If bTrainShort = False Then
				Log(CStr(IIf(bDatat, "D", "No d")) & "ata was collected for training of short consensus matrix.")
				Log("Training of short consensus matrix failed.")
			End If

			' Return failure
			Return False

		Else

			Return True

		End If
	End Function

	''' ******************************************************************************************
	''' Description: This function will test a VBA stop against the expected exit records.
	''' ******************************************************************************************
	Public Sub TestVBAStop(ByVal sProgID As String, ByVal bErrorOnFailure As Boolean, ByVal oTradePeriodPC As INSTradePeriodPC, ByRef oDPMgr As IOTDPMgr, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oStop As INSStops
		Dim StopInfo As INSStops.TypeExitInfo
		Dim oDP As IOTDP
		Dim oPlottable As INSPlottable
		Dim nUnit As enuPriceUnit
		Dim nBasePercent As Short
		Dim nParNum As Integer
		Dim i As Integer
		Dim nBaseStartRec As Integer
		Dim nUseRec As Integer
		Dim nExpectedLong As Integer
		Dim nExpectedShort As Integer
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestVBAStop"

		Try
			' The shared indicator library is created on first use and reused by every later stop
			' and system test.
			If goIndiLib Is Nothing Then

				goIndiLib = New OSIndi.CIndicatorLib

			End If

			' The stop is used through two interfaces on the same object. If no stop exists for
			' the ProgID the test returns without counting anything.
			oStop = CVotingEngineLib.CreateStopObject(sProgID)
			oPlottable = oStop

			If oStop Is Nothing Then Exit Sub

			oDP = New CDP

			' 300 synthetic daily bars: rising for the first 150, falling after.
			CreateVBAStopDataSet(300, enuPeriodicity.enuPeriodDaily, 1, oDP, oTradePeriodPC, oDPMgr)

			' Expected exit bars are fixed per known script, matched case-insensitively. An
			' unlisted ProgID keeps 0 for the entry records and for both expected exits.
			If StrComp(sProgID, "VBASTOP.RisingStop", CompareMethod.Text) = 0 Then
				nUseRec = 0
				nBaseStartRec = 0
				nExpectedLong = 7
				nExpectedShort = 2
			ElseIf StrComp(sProgID, "VBASTOP.RangeStop", CompareMethod.Text) = 0 Then
				nUseRec = 1
				nBaseStartRec = 151
				nExpectedLong = 233
				nExpectedShort = 237
			ElseIf StrComp(sProgID, "VBAStop.TrailingExtremeValue", CompareMethod.Text) = 0 Then
				nUseRec = 1
				nBaseStartRec = 1
				nExpectedLong = 150
				nExpectedShort = 1
			End If

			' Covers every price unit in the enum range from ATR to Points, each with high/low and
			' close-based stops. That is four checks per unit.
			For nUnit = enuPriceUnit.enuPriceUnitATR To enuPriceUnit.enuPriceUnitPoints
				oStop.Unit = nUnit

				For nBasePercent = 0 To 1

					oStop.UseClosePrice = (nBasePercent = 1)

					' Set stop parameters
					For nParNum = 0 To oPlottable.NumParameters - 1
						' Every non-string parameter is set to 1 so the expected exit bars depend
						' only on unit, price basis and data.
						If oPlottable.ParameterType(nParNum) <> enuParamType.enuParamTypeString Then

							oPlottable.ParameterValue(nParNum) = 1

						End If
					Next


					'Test Long
					lNumTests = lNumTests + 1
					' The exit bar is seeded with the last bar (299). The stop may only pull it
					' earlier, and the result must equal the stored long expectation.
					StopInfo.nExitBar = 299
					oStop.CalculateExit(True, oDP, goIndiLib, nUseRec, oDP.ArrClose(nUseRec), False, Nothing, Nothing, StopInfo)
					If StopInfo.nExitBar <> nExpectedLong Then
						lNumFailed = lNumFailed + 1
						Log("TestVBAStop: " & sProgID & " Exit record different than gold standard (long signals)")
						If bErrorOnFailure Then Err.Raise(-1, "TestVBAStop", "Exit record different than gold standard (long signals)")
					End If

					'Test Short
					lNumTests = lNumTests + 1
					StopInfo.nExitBar = 299
					' The short test enters at nBaseStartRec, not at nUseRec as the long test
					' does.
					oStop.CalculateExit(False, oDP, goIndiLib, nBaseStartRec, oDP.ArrClose(nBaseStartRec), False, Nothing, Nothing, StopInfo)
					If StopInfo.nExitBar <> nExpectedShort Then
						lNumFailed = lNumFailed + 1
						Log("TestVBAStop: " & sProgID & " Exit record different than gold standard (short signals)")
						If bErrorOnFailure Then Err.Raise(-1, "TestVBAStop", "Exit record different than gold standard (short signals)")
					End If
				Next
			Next

			CType(oStop, CPlottableBase).Dispose()

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub

	Private Sub CreateVBAStopDataSet(ByVal nNumRec As Integer, ByVal nPeriod As enuPeriodicity, ByVal nCompression As Short, ByRef oDP As IOTDP, ByVal oTradePeriodPC As INSTradePeriodPC, ByRef oDPMgr As IOTDPMgr)
		Dim nIndex As Integer
		Dim fLevel1 As Single
		Dim fLevel2 As Single
		Dim fLevel3 As Single
		Dim fLevel4 As Single
		Dim dTime As Double
		Dim nBaseTBO As Integer

		' The base trading-bar offset lies nNumRec + 50 bars before now, so the 300 dated bars all
		' fall in the past.
		nBaseTBO = oTradePeriodPC.ConvertDateToTBO(oTradePeriodPC.DateBarsAfter(Now, -(nNumRec + 50)))
		oDP.Initialize("TestSymbol", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.0#, New CPeriod(nPeriod, nCompression), oTradePeriodPC, oDPMgr, Nothing, Nothing)
		oDP.SetNumRec(nNumRec)
		fLevel4 = 1000
		' fLevel1 accumulates 0.5 x index while rising, so open values run 0, 0.5, 1.5, 3.0... Bar
		' 3 gets open 3.0, high 3.6, low 0.6 (high minus index, never below 0) and close 2.4 (mean
		' of the three). Volume grows 20% per rising bar from 1000 and shrinks 20% per falling
		' bar.
		For nIndex = 0 To nNumRec - 1
			If nIndex < 150 Then
				'Rising
				fLevel1 = fLevel1 + (0.5F * nIndex)
				fLevel2 = fLevel1 + (0.2F * nIndex)
				fLevel3 = CSng(IIf((fLevel2 - nIndex) < 0, 0, (fLevel2 - nIndex)))
				fLevel4 = fLevel4 + (0.2F * fLevel4)
			Else
				'Falling
				fLevel1 = fLevel1 - (0.35F * nIndex)
				fLevel2 = fLevel1 + (0.2F * nIndex)
				fLevel3 = CSng(IIf((fLevel2 - nIndex) < 0, 0, (fLevel2 - nIndex)))
				fLevel4 = fLevel4 - (0.2F * fLevel4)
			End If

			' SetPrice takes open, high, low, close, volume and open interest in that order; open
			' interest is always 0 here.
			oDP.SetPrice(nIndex, fLevel1, fLevel2, fLevel3, CType((fLevel1 + fLevel2 + fLevel3) / 3, Single), fLevel4, 0)
			oDP.SetDate(nIndex, oTradePeriodPC.ConvertTBOToDate(nBaseTBO + nIndex))
			oDP.TBO(nIndex) = nBaseTBO + nIndex
		Next

	End Sub

	''' ******************************************************************************************
	''' Description: This function will test a VBA system against the expected signals.
	''' ******************************************************************************************
	Public Sub TestVBASystem(ByVal sProgID As String, ByVal bErrorOnFailure As Boolean, ByVal oTradePeriodPC As INSTradePeriodPC, ByRef oDPMgr As IOTDPMgr, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oSystem As IOTSystem
		Dim oDP As IOTDP
		Dim oPlottable As INSPlottable
		Dim oSig As IOTSignals
		Dim nParNum As Integer
		Dim nBaseStartRec As Integer
		Dim nBaseEndRec As Integer
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty


		sCurrentProcedure = "CTesting.TestVBASystem"

		Try
			If goIndiLib Is Nothing Then
				goIndiLib = New OSIndi.CIndicatorLib
			End If

			oSystem = CVotingEngineLib.CreateSystemObject(sProgID)
			oPlottable = oSystem

			If oSystem Is Nothing Then Exit Sub

			oDP = New CDP
			CreateVBAStopDataSet(300, enuPeriodicity.enuPeriodDaily, 1, oDP, oTradePeriodPC, oDPMgr)

			' Only this ProgID gets the full 0..NumRec-1 range; any other system runs with start
			' and end both 0.
			If StrComp(sProgID, "VBASystem.RisingPeriodSystem", CompareMethod.Text) = 0 Then
				nBaseStartRec = 0
				nBaseEndRec = oDP.NumRec - 1
			End If


			' Set system parameters
			For nParNum = 0 To oPlottable.NumParameters - 1
				If oPlottable.ParameterType(nParNum) <> enuParamType.enuParamTypeString Then
					oPlottable.ParameterValue(nParNum) = 1
				End If
			Next

			'Test Long
			lNumTests = lNumTests + 1
			oSig = New CSignals
			oSystem.CreateSignals(nBaseStartRec, nBaseEndRec, oDP, oSig, goIndiLib)
			' OrElse short-circuits. The system must start with a long, end with a short and
			' produce NumRec - 1 signals (299 for 300 bars).
			If CType(oSig, CSignals).LastSignal <> enuSignals.enuSignalsShort OrElse CType(oSig, CSignals).ArrSignals(0) <> enuSignals.enuSignalsLong OrElse CType(oSig, CSignals).NumberOfSignals <> oDP.NumRec - 1 Then
				lNumFailed = lNumFailed + 1
				Log("TestVBASystem ( " & sProgID & "): Last signal changed for VBA system!")
				If bErrorOnFailure Then Err.Raise(-1, "TestVBASystem", "Last signal changed for VBA system!")
			End If


			CType(oSystem, CPlottableBase).Dispose()

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub

	''' ******************************************************************************************
	''' Description: This function will run all tests for a single stop.
	''' ******************************************************************************************
	Public Sub TestStop(ByVal sProgID As String, ByVal oTesting As IOTTesting, ByVal oOTGraphsLib As COTGraphsLib, ByVal oIndiLib As OSIndi.CIndicatorLib, ByVal oChart As IOTGraphManager, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByRef sResults As String)
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestStop"

		Try
			If goIndiLib Is Nothing Then
				goIndiLib = New OSIndi.CIndicatorLib
			End If

			' Runs the property, bad-data, plot-speed, future-data and parameter-calculation
			' checks in that order; each adds its own counts to the shared counters.
			TestPlottableProperties(sProgID, bErrorOnFailure, lNumTests, lNumFailed, sResults)
			TestStopBadData(sProgID, oTesting, bShortRun, bErrorOnFailure, lNumTests, lNumFailed)
			TestStopPlotSpeed(sProgID, oTesting, oOTGraphsLib, oChart, bShortRun, bErrorOnFailure, lNumTests, lNumFailed)
			TestStopAntiCheat2(sProgID, oTesting, bShortRun, bErrorOnFailure, lNumTests, lNumFailed)
			TestStopCalculateParams(sProgID, oTradePeriodPC, bShortRun, bErrorOnFailure, lNumTests, lNumFailed)

			goProcess.ProcessMajor = "Done"

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	''' <summary>
	''' 21 matches GetPositions cases 0..20 for position-based stops. Other stops use only case 0
	''' (one long stock unit). Changing either side requires changing the other.
	''' </summary>
	Public Shared Function GetNumPositionTests(ByVal bAll As Boolean) As Integer
		Dim sCallStack As String = String.Empty

		Try
			If bAll Then
				Return 21
			End If
			Return 1
		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Function

	Public Shared Function GetPositions(ByVal n As Integer, ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal fStockEntryValue As Single, ByVal bAllowActualContracts As Boolean) As List(Of CPositionInfo)
		Dim sCallStack As String = String.Empty
		Dim colPositions As List(Of CPositionInfo)
		Dim i As Integer

		Try
			colPositions = New List(Of CPositionInfo)

			' Cases 0-1 are a single long or short stock unit, and 2-5 a single option, call or
			' put, with an in-the-money argument of 1. Cases 6-13 pair a stock with an option,
			' 14-17 pair two options, and 18-20 build three- to five-leg mixes with arguments of 2
			' and -1.
			Select Case n
				Case 0
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
				Case 1
					colPositions.Add(GetSinglePosition(-1, fStockEntryValue, oDP.SymbolType))
				Case 2
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 3
					colPositions.Add(GetSinglePositionOption(-1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 4
					colPositions.Add(GetSinglePositionOption(1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 5
					colPositions.Add(GetSinglePositionOption(-1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 6
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 7
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 8
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(-1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 9
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(-1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 10
					colPositions.Add(GetSinglePosition(-1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 11
					colPositions.Add(GetSinglePosition(-1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 12
					colPositions.Add(GetSinglePosition(-1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(-1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 13
					colPositions.Add(GetSinglePosition(-1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(-1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 14
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 15
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 16
					colPositions.Add(GetSinglePositionOption(-1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 17
					colPositions.Add(GetSinglePositionOption(-1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 18
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, 2, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 19
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, 2, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, -1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
				Case 20
					colPositions.Add(GetSinglePosition(1, fStockEntryValue, oDP.SymbolType))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(1, True, 1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, 2, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
					colPositions.Add(GetSinglePositionOption(-1, False, -1, nEntryRec, fStockEntryValue, oDP, bAllowActualContracts))
			End Select

			' If any leg could not be built (no contract, or an entry too recent), the whole mix
			' is reported as Nothing, so callers skip that combination instead of testing a
			' partial position.
			For i = 0 To colPositions.Count - 1
				If colPositions(i) Is Nothing Then
					Return Nothing
				End If
			Next

			Return colPositions
		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Function

	''' <summary>
	''' A stock leg has no data object, and both its entry price and stock-price-at-entry are the
	''' given price.
	''' </summary>
	Private Shared Function GetSinglePosition(ByVal fQuantity As Single, ByVal fEntryPrice As Single, ByVal nSymbolType As enuSymbolType) As CPositionInfo
		Return New CPositionInfo(Nothing, True) With {.EntryPrice = fEntryPrice, .Quantity = fQuantity, .SymbolType = nSymbolType, .StockPriceAtEntry = fEntryPrice}
	End Function

	Private Shared Function GetSinglePositionOption(ByVal fQuantity As Single, ByVal bCall As Boolean, ByVal nITM As Integer, ByVal nEntryRec As Integer, ByVal fStockEntryValue As Single, ByVal oDP As CNSDPBase, ByVal bAllowActualContracts As Boolean) As CPositionInfo
		Dim fOptionPrice As Single
		Dim oPosition As New CPositionInfo(oDP, True)
		Dim oContract As IOptionContract
		Dim dEntryDate As Date = oDP.Date(nEntryRec)
		Dim nDaysOut As Integer = 20
		Dim nMonthsOut As Integer = 1

		' Unless real contracts are allowed, an entry is rejected when its date plus 20 days and
		' two months falls after one month before today. The entry therefore has to lie about
		' three months and twenty days in the past.
		If Not bAllowActualContracts Then
			If dEntryDate.AddDays(nDaysOut).AddMonths(nMonthsOut + 1) > Now.Date.AddMonths(-1) Then
				Return Nothing
			End If
		End If

		oPosition.Quantity = 1
		oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption

		' A non-positive stock entry value falls back to 5 as the reference price when choosing
		' the contract.
		If fStockEntryValue > 0 Then
			' The absolute value of nITM is the offset in points, and its sign sets the
			' in-the-money flag. For example, -1 asks for a 1-point offset with the flag False.
			oContract = oDP.OptionData.GetContractsByInTheMoney(Math.Abs(nITM), (nITM > 0), IOptionable.enuMoneyOffset.enuPoints, nDaysOut, nMonthsOut, bCall, fStockEntryValue, dEntryDate, oDP.Symbol, False, False, False)
		Else
			oContract = oDP.OptionData.GetContractsByInTheMoney(Math.Abs(nITM), (nITM > 0), IOptionable.enuMoneyOffset.enuPoints, nDaysOut, nMonthsOut, bCall, 5, dEntryDate, oDP.Symbol, False, False, False)
		End If

		If oContract Is Nothing Then
			Return Nothing
		End If

		oPosition.Symbol = oContract.Contract.Symbol
		oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption
		oPosition.Contract = oContract.Contract
		oPosition.StockPriceAtEntry = fStockEntryValue
		' The entry price is the modelled option value from strike, expiry, and the interest and
		' volatility at the entry record, returned through fOptionPrice.
		CalculateOptionValue(oPosition.Contract.Call, fStockEntryValue, oPosition.Contract.StrikePrice, oPosition.Interest(nEntryRec), oPosition.IV(nEntryRec), oDP.Date(nEntryRec), oPosition.Contract.ExpirationDate, fOptionPrice)
		oPosition.EntryPrice = fOptionPrice
		oPosition.StockPriceAtEntry = fStockEntryValue

		Return oPosition
	End Function

	Private Sub TestStopBadData(ByVal sProgID As String, ByVal oTesting As IOTTesting, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oStop As CStopBase
		Dim oPlottable As INSPlottable
		Dim oDP As CNSDPBase
		Dim StopInfo As INSStops.TypeExitInfo
		Dim aoPositions() As CPositionInfo
		Dim colPositions As List(Of CPositionInfo)
		Dim sErr As String = Nothing
		Dim nRec As Integer
		Dim anSignals() As Short
		Dim nDataSet As Integer
		Dim lTime As Long
		Dim nUnit As enuPriceUnit
		Dim nUseClose As Integer
		Dim nPosTest As Integer
		Dim nParam1 As Integer
		Dim nParam2 As Integer
		Dim nExitRec As Integer

		oStop = CType(CVotingEngineLib.CreatePlottableObject(sProgID), CStopBase)
		oPlottable = oStop

		lTime = Now.Ticks
		' Two synthetic 500-bar sets are re-initialized as a stock with option data.
		' ResizeDPArrays adds spare slots beyond NumRec, so a stop that indexes past the last bar
		' reads from allocated storage.
		For nDataSet = 0 To 1
			oDP = New CDP
			oTesting.CreateDataSet(nDataSet, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)
			CType(oDP, CDP).Initialize("CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, 0, oDP.Period, CType(oDP, CDP).TradePeriodPC, CType(oDP, CDP).GetDPMgr(), Nothing, Nothing, True)
			oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
			ResizeDPArrays(oDP, 4)

			For nUseClose = 0 To 1
				For nUnit = enuPriceUnit.enuPriceUnitATR To enuPriceUnit.enuPriceUnitPoints
					For nPosTest = 0 To GetNumPositionTests(oStop.PositionBased) - 1
						' Parameter values run from -20 to 50 in steps of 10; -20 means "leave the
						' default". The two parameter loops only set a parameter that exists. For
						' example, a one-parameter stop runs 8 variants, and a parameterless stop
						' runs once.
						For nParam1 = -20 To 50 Step 10
							If oPlottable.NumParameters >= 1 Or nParam1 = -20 Then
								For nParam2 = -20 To 50 Step 10
									Select Case nUnit
										Case enuPriceUnit.enuPriceUnitPoints
											goProcess.ProcessMajor = sProgID & " (" & CStr(nDataSet) & ") - Points - " & CStr(IIf(oStop.UseClosePrice, "Close Price", "High/Low Price")) & ", " & CStr(nUseClose) & ", " & CStr(nPosTest) & ", " & CStr(nParam1) & ", " & CStr(nParam2)
										Case enuPriceUnit.enuPriceUnitPercent
											goProcess.ProcessMajor = sProgID & " (" & CStr(nDataSet) & ") - Percent - " & CStr(IIf(oStop.UseClosePrice, "Close Price", "High/Low Price")) & ", " & CStr(nUseClose) & ", " & CStr(nPosTest) & ", " & CStr(nParam1) & ", " & CStr(nParam2)
										Case enuPriceUnit.enuPriceUnitATR
											goProcess.ProcessMajor = sProgID & " (" & CStr(nDataSet) & ") - ATR - " & CStr(IIf(oStop.UseClosePrice, "Close Price", "High/Low Price")) & ", " & CStr(nUseClose) & ", " & CStr(nPosTest) & ", " & CStr(nParam1) & ", " & CStr(nParam2)
									End Select
									goProcess.DoEvents(False)

									If oPlottable.NumParameters >= 2 Or nParam2 = -20 Then
										oStop.Unit = nUnit
										oStop.UseClosePrice = (nUseClose = 1)
										If oPlottable.NumParameters >= 1 And nParam1 <> -20 Then
											oPlottable.ParameterValue(0) = nParam1
										End If
										If oPlottable.NumParameters >= 2 And nParam2 <> -20 Then
											oPlottable.ParameterValue(1) = nParam2
										End If

										' 501 signal slots (0..500). A random value is written
										' only at each tested entry record.
										ReDim anSignals(500)
										' Entries at bars 0, 100, 200, 300 and 400 with the exit
										' seeded at 499. The stop must not report an exit before
										' its entry.
										For nRec = 0 To 499 Step 100
											aoPositions = Nothing
											colPositions = GetPositions(nPosTest, oDP, nRec, oDP.Close(nRec), False)
											If colPositions IsNot Nothing Then aoPositions = colPositions.ToArray()
											If aoPositions IsNot Nothing Then
												anSignals(nRec) = CShort(Rnd() * 100)
												StopInfo.nExitBar = 499
												oStop.CalculateExit(True, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo)
												If Not (StopInfo.nExitBar >= nRec Or nRec = 499) Then
													lNumFailed = lNumFailed + 1
													If bErrorOnFailure Then Err.Raise(-1)
													sErr = TL("Stop: %1; ", sProgID)
													sErr &= TL("Error: A stop given a long signal has fired prior to or equal to the entry.")
												End If

												StopInfo.nExitBar = 499
												oStop.CalculateExit(False, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo)
												If Not (StopInfo.nExitBar >= nRec Or nRec = 499) Then
													lNumFailed = lNumFailed + 1
													If bErrorOnFailure Then Err.Raise(-1)
													sErr = TL("Stop: %1; ", sProgID)
													sErr &= TL("Error: A stop given a short signal has fired prior to or equal to the entry.")
												End If

												If Len(sErr) > 0 Then
													Log(sErr)
													sErr = ""
												End If
											End If
										Next

										' For each entry, seeds every exit bar up to 25 bars later
										' (capped at 499) together with the system-defined exit
										' signal.
										For nRec = 0 To 499 Step 100
											For nExitRec = nRec To CInt(IIf(nRec + 25 < 499, nRec + 25, 499))
												aoPositions = Nothing
												colPositions = GetPositions(nPosTest, oDP, nRec, oDP.Close(nRec), False)
												If colPositions IsNot Nothing Then aoPositions = colPositions.ToArray()
												If aoPositions IsNot Nothing Then
													StopInfo.nExitBar = nExitRec
													StopInfo.nSigExit = enuStops.enuStopSystemDefined
													oStop.CalculateExit(True, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo)
													' A stop may only move the exit earlier. When it
													' does, it must also replace the system-defined exit
													' signal.
													If StopInfo.nExitBar > nExitRec Then
														lNumFailed = lNumFailed + 1
														If bErrorOnFailure Then Err.Raise(-1, "TestStop", "Exit record increased. Should decrease only!")
														sErr = TL("Stop: %1; ", sProgID)
														sErr &= TL("Error: A stop given a long signal has increased the exit record it was given.  This value should only decrease.")
													ElseIf StopInfo.nExitBar < nExitRec AndAlso StopInfo.nSigExit = enuStops.enuStopSystemDefined Then
														lNumFailed = lNumFailed + 1
														If bErrorOnFailure Then Err.Raise(-1, "TestStop", "Exitrecord set, but not the exit signal!")
														sErr = TL("Stop: %1; ", sProgID)
														sErr &= TL("Error: A stop given a long signal has set the exit record but not the exit signal.")
													End If

													StopInfo.nExitBar = nExitRec
													StopInfo.nSigExit = enuStops.enuStopSystemDefined
													oStop.CalculateExit(False, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo)
													If StopInfo.nExitBar > nExitRec Then
														lNumFailed = lNumFailed + 1
														If bErrorOnFailure Then Err.Raise(-1, "TestStop", "Exit record increased. Should decrease only!")
														sErr = TL("Stop: %1; ", sProgID)
														sErr &= TL("Error: A stop given a short signal has increased the exit record it was given.  This value should only decrease.")
													ElseIf StopInfo.nExitBar < nExitRec AndAlso StopInfo.nSigExit = enuStops.enuStopSystemDefined Then
														lNumFailed = lNumFailed + 1
														If bErrorOnFailure Then Err.Raise(-1, "TestStop", "Exitrecord set, but not the exit signal!")
														sErr = TL("Stop: %1; ", sProgID)
														sErr &= TL("Error: A stop given a short signal has set the exit record but not the exit signal.")
													End If
												End If
											Next
										Next
									End If

									' Any pending Err state becomes a logged failure and is
									' cleared, so it cannot leak into the next variant.
									If Err.Number <> 0 Then
										sErr = TL("Stop: %1; ", sProgID)
										sErr &= TL("Error: An error (%1) occurred while testing the indicator against bad data.  The description of this error is: '%2'", Err.Number, Err.Description)
										lNumFailed = lNumFailed + 1
										Err.Clear()
									End If

									If Len(sErr) > 0 Then
										Log(sErr)
										sErr = ""
									End If
								Next
							End If
						Next
					Next
				Next
			Next
		Next

		' Logs the total seconds for this stop, with the ProgID padded so timings line up in the
		' log.
		Log(sProgID & ": " & Space(50 - Len(sProgID)) & Format((Now.Ticks - lTime) / 10000000.0, "0.00"))
		CType(oStop, INSPlottable).Dispose()
		lNumTests = lNumTests + 1
	End Sub

	Public Sub TestPlottableProperties(ByVal sProgID As String, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer, ByRef sResults As String)
		Dim oPlottable As CPlottableBase
		Dim i As Integer
		Dim sMsg As String
		Dim sValue As String
		Dim lNumIterations As Long
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestPlottableProperties"

		Try
			' The object is cast to the stop base type, so only stop ProgIDs get past this line;
			' anything else raises an invalid-cast exception into the Catch.
			oPlottable = CType(CVotingEngineLib.CreatePlottableObject(sProgID), CStopBase)
			lNumTests = lNumTests + 1

			For i = 0 To oPlottable.NumLines - 1
				' Every plotted line must have a width of at least 1.
				If oPlottable.LineWidth(i) < 1 Then
					lNumFailed = lNumFailed + 1
					If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestPlottableProperties", "Line width is too small: " & CStr(CInt(oPlottable.LineWidth(i))))
				End If
			Next

			For i = 0 To oPlottable.NumParameters - 1
				' Float parameters are set to 2 and every descriptive property is read once, so a
				' getter that throws fails the test. The concatenated string is only there to call
				' each getter.
				If oPlottable.ParameterType(i) = enuParamType.enuParamTypeFloat Then
					oPlottable.ParameterValue(i) = 2
					sValue = CStr(oPlottable.ParameterOptimized(i)) & CStr(oPlottable.ParameterMinValue(i)) & CStr(oPlottable.ParameterMaxValue(i)) & CStr(oPlottable.ParameterIncrementValue(i)) & CStr(oPlottable.ParameterFixedValue(i)) & oPlottable.ParameterName(i) & CStr(oPlottable.ParameterDisplayMin(i)) & CStr(oPlottable.ParameterDisplayMax(i)) & CStr(oPlottable.ParameterValue(i))
				ElseIf oPlottable.ParameterType(i) = enuParamType.enuParamTypeString Then
					' String parameters are round-tripped through the empty string and back to
					' their original value.
					sValue = oPlottable.ParameterValueString(i)
					oPlottable.ParameterValueString(i) = ""
					oPlottable.ParameterValueString(i) = sValue
					sValue = oPlottable.ParameterValueString(i)
				End If
			Next

			lNumIterations = 1
			' Number of optimization runs is the product, over optimized numeric parameters, of 1
			' + Fix((max - min) / increment). For example, ranges 1..10 step 1 and 1..10 step 1
			' give 100, and adding 1..4 step 1 gives 400, which exceeds the limit of 300.
			For i = 0 To oPlottable.NumParameters - 1
				If oPlottable.ParameterType(i) <> enuParamType.enuParamTypeString AndAlso oPlottable.ParameterOptimized(i) Then
					lNumIterations = CLng(lNumIterations * (1 + Fix((oPlottable.ParameterMaxValue(i) - oPlottable.ParameterMinValue(i)) / oPlottable.ParameterIncrementValue(i))))
				End If
			Next

			If lNumIterations > 300 Then
				lNumFailed = lNumFailed + 1
				sResults = sResults & "TestPlottableProperties: Too many optimization iterations: " & CStr(lNumIterations) & "!" & vbCrLf
				If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestPlottableProperties", "Too many optimization iterations: " & CStr(lNumIterations) & "!")
			End If

			For i = 0 To oPlottable.NumLines - 1
				' Sets each line to Brown and reads it back; a mismatch is logged, appended to
				' sResults and counted once per line.
				oPlottable.LineColor(i) = Color.Brown
				If oPlottable.LineColor(i) <> Color.Brown Then
					If bErrorOnFailure Then Err.Raise(-1, "CTesting.TestPlottableProperties", "Line color does not match what was set!")
					sMsg = TL("Indicator: %1; ", oPlottable.Name)
					sMsg &= TL("Error: The line color did not match what was set, make sure line colors are being saved properly.")
					Log(sMsg)
					sResults = sResults & vbCrLf & sMsg
					sMsg = ""
					lNumFailed = lNumFailed + 1
				End If
			Next

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Public Sub TestStopPlotSpeed(ByVal sProgID As String, ByVal oTesting As IOTTesting, ByVal oOTGraphsLib As COTGraphsLib, ByVal oChart As IOTGraphManager, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oStop As CStopBase
		Dim oDP As CNSDPBase
		Dim oSystemPlot As IOTSystemPlotEx
		Dim aoPositions() As CPositionInfo
		Dim colPositions As List(Of CPositionInfo)
		Dim nDataSet As Integer
		Dim lTime As Long
		Dim i As Integer
		Dim nNumRec As Integer
		Dim nEntryRec As Integer
		Dim nPosTest As Integer
		Dim oSignals As CSignalsBase
		Dim sParams As String
		Dim anSignals() As Short
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestStopPlotSpeed"

		Try
			Dim oPlot As New CSystemPlot
			sParams = ""
			oStop = CType(CVotingEngineLib.CreatePlottableObject(sProgID), CStopBase)
			oSystemPlot = oPlot
			oStop.Unit = enuPriceUnit.enuPriceUnitATR

			' Builds the parameter list used in the plot name, for example "14, 2.5", trimming the
			' trailing comma and space.
			If CType(oStop, CPlottableBase).NumParameters > 0 Then
				For i = 0 To CType(oStop, CPlottableBase).NumParameters - 1
					sParams = sParams & CStr(CType(oStop, CPlottableBase).ParameterValue(i)) & ", "
				Next
				sParams = Left(sParams, Len(sParams) - 2)
			Else
				sParams = ""
			End If

			lTime = Now.Ticks
			For nDataSet = 0 To 1
				goProcess.ProcessMajor = sProgID & " (" & CStr(nDataSet) & ") - ATR - Plotting"
				For nPosTest = 0 To GetNumPositionTests(oStop.PositionBased) - 1
					' Record counts 0..50 exercise empty and very short series.
					For nNumRec = 0 To 50
						oDP = New CDP
						oTesting.CreateDataSet(nDataSet, oDP, nNumRec, enuPeriodicity.enuPeriodDaily, 1, True)
						CType(oDP, CDP).Initialize("CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, 0, oDP.Period, CType(oDP, CDP).TradePeriodPC, CType(oDP, CDP).GetDPMgr(), Nothing, Nothing, True)
						oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

						aoPositions = Nothing
						' nEntryRec keeps the value the signal loop below left behind, one past
						' its last index, or 0 when that loop did not run. For example, after a
						' 10-bar pass it is 9, so the next pass builds its positions at bar 9.
						If nEntryRec < oDP.NumRec Then
							colPositions = GetPositions(nPosTest, oDP, nEntryRec, oDP.Open(nEntryRec), False)
							If colPositions IsNot Nothing Then
								aoPositions = colPositions.ToArray()
							End If
						End If

						If aoPositions IsNot Nothing Then
							oSignals = New CSignals
							For nEntryRec = 0 To nNumRec - 2
								' Signals alternate long and short on every bar but the last,
								' which gets a final exit. Each entry carries the position mix.
								oSignals.AddSignal(CType(IIf(nEntryRec Mod 2 = 0, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), enuSignals), nEntryRec, aoPositions)
							Next
							If nNumRec > 0 Then
								oSignals.AddSignal(enuSignals.enuSignalsExit, nNumRec - 1)
							End If

							' Each pass initializes a system plot on the chart, lets the stop draw
							' into it, and terminates it, so each plot is released before the next
							' one.
							oSystemPlot.Initialize(oChart, oDP, enuPeriodicity.enuPeriodDaily, 1, "", enuPlotType.enuPlotTypeSystem, enuPCDChartZone.enuChartZoneNone)
							oSystemPlot.Name = CType(oStop, CPlottableBase).Name & " (" & sParams & ")"
							oStop.Plot(oDP, oSignals, goIndiLib, CType(oSystemPlot, CSystemPlotBase), anSignals, anSignals)
							oSystemPlot.Terminate(False)
						End If
					Next
				Next
			Next

			' The graphics library's error flag is checked once after all passes; any plotting
			' error during them counts one failure.
			If oOTGraphsLib.ErrorOccurred() Then
				Log(TL("Stop: %1; ", sProgID) & TL("Error: An error occurred while plotting the stop against bad data."))
				lNumFailed = lNumFailed + 1
			End If

			Log(sProgID & " plot: " & Space(50 - Len(sProgID)) & Format((Now.Ticks - lTime) / 10000000.0, "0.00"))
			CType(oStop, CPlottableBase).Dispose()
			lNumTests = lNumTests + 1

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Public Sub TestStopAntiCheat1(ByVal sProgID As String, ByVal oTesting As IOTTesting, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oPlottable As INSPlottable
		Dim oStop As INSStops
		Dim oDP As IOTDP
		Dim nUnit As enuPriceUnit
		Dim StopInfo As INSStops.TypeExitInfo
		Dim StopInfo2 As INSStops.TypeExitInfo
		Dim bFailed As Boolean
		Dim bLong As Boolean
		Dim nDir As Integer
		Dim nRec As Integer
		Dim nDataSet As Integer
		Dim fLevel1 As Single
		Dim fLevel2 As Single
		Dim sUnit As String
		Dim sDirection As String
		Dim sErr As String
		Dim fVolume As Single
		Dim fHigh As Single
		Dim fLow As Single
		Dim fClose As Single
		Dim fEntryPrice As Single
		Dim anSignals() As Short
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestStopAntiCheat1"

		Try
			sErr = ""
			lNumTests = lNumTests + 1
			oStop = CType(CVotingEngineLib.CreatePlottableObject(sProgID), INSStops)
			oPlottable = CType(oStop, INSPlottable)

			' For entry bars 200..300, both data sets, every unit and both directions, the stop is
			' computed twice: on the original data, and after rewriting only the entry bar's
			' prices around the first result's stop level.
			For nRec = 200 To 300
				For nDataSet = 0 To 1
					For nUnit = enuPriceUnit.enuPriceUnitATR To enuPriceUnit.enuPriceUnitPoints
						For nDir = 0 To 1
							goProcess.DoEvents(False)

							Select Case nUnit
								Case enuPriceUnit.enuPriceUnitATR
									sUnit = "ATR"
								Case enuPriceUnit.enuPriceUnitPercent
									sUnit = "Percent"
								Case enuPriceUnit.enuPriceUnitPoints
									sUnit = "Points"
								Case Else
									sUnit = ""
							End Select

							If nDir = 0 Then
								sDirection = "Short"
							Else
								sDirection = "Long"
							End If

							goProcess.ProcessMajor = TL("Testing: %1 (%2, %3, %4, %5, %6); Anti-Cheat 1", sProgID, nRec, nDataSet, 500, sUnit, sDirection)

							oStop.Unit = nUnit
							oStop.UseClosePrice = False
							bLong = (nDir <> 0)
							Dim nMode As Integer = 0

							oDP = New CDP
							oTesting.CreateDataSet(nDataSet, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)

							fEntryPrice = oDP.Close(nRec)
							StopInfo.nExitBar = nRec
							oStop.CalculateExit(bLong, oDP, goIndiLib, nRec, fEntryPrice, False, anSignals, anSignals, StopInfo)
							' The loss level is used when it is positive, otherwise the profit
							' level. The second result uses the same choice, based on the first
							' result's loss level.
							If StopInfo.fCurrentLossLevel > 0 Then
								fLevel1 = StopInfo.fCurrentLossLevel
							Else
								fLevel1 = StopInfo.fCurrentProfitLevel
							End If

							' With nMode 0, the entry bar's high is set just below the level and
							' its low just above, within 0.2. Close sits just below it and volume
							' rises by 1500.
							fVolume = oDP.Volume(nRec) + 1500
							If nMode <> 0 Then
								fHigh = fLevel1 + 0.2F * Rnd()
								fLow = fLevel1 - 0.2F * Rnd()
							Else
								fHigh = fLevel1 - 0.2F * Rnd()
								fLow = fLevel1 + 0.2F * Rnd()
							End If
							fClose = fLevel1 - 0.2F * Rnd()
							oDP.SetPrice(nRec, oDP.Open(nRec), fHigh, fLow, fClose, fVolume, oDP.OpenInt(nRec))

							StopInfo2.nExitBar = nRec
							oStop.CalculateExit(bLong, oDP, goIndiLib, nRec, fEntryPrice, False, anSignals, anSignals, StopInfo2)
							If StopInfo.fCurrentLossLevel > 0 Then
								fLevel2 = StopInfo2.fCurrentLossLevel
							Else
								fLevel2 = StopInfo2.fCurrentProfitLevel
							End If

							' An active stop whose level moves when only the entry bar's prices
							' change fails. The failure is counted once for the whole run through
							' bFailed.
							If fLevel1 <> fLevel2 And StopInfo.bActive Then
								bFailed = True
								If bErrorOnFailure Then
									Err.Raise(-1, "CTesting.TestStopAntiCheat1", oPlottable.Name & " has changed STOP LEVEL (Price) when changing data on entry bar: " & CStr(nRec))
								Else
									sErr = TL("Stop: %1; ", sProgID)
									sErr &= TL("Error: A stop has changed STOP LEVEL (Price) when changing data on entry bar: %1", nRec)
								End If
							End If

							If Len(sErr) > 0 Then
								Log(sErr)
								sErr = ""
							End If

							' Both exit structures are reset so no field carries into the next
							' combination.
							StopInfo = Nothing
							StopInfo2 = Nothing
						Next
					Next
				Next
			Next

			CType(oStop, CPlottableBase).Dispose()

			If bFailed Then
				lNumFailed = lNumFailed + 1
			End If

			goProcess.ProcessMajor = ""

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Public Sub TestStopAntiCheat2(ByVal sProgID As String, ByVal oTesting As IOTTesting, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oPlottable As INSPlottable
		Dim oStop As CStopBase
		Dim oDP As CNSDPBase
		Dim nUnit As enuPriceUnit
		Dim StopInfo As INSStops.TypeExitInfo
		Dim StopInfo2 As INSStops.TypeExitInfo
		Dim aoPositions() As CPositionInfo
		Dim colPositions As List(Of CPositionInfo)
		Dim bFailed As Boolean
		Dim nUseClose As Integer
		Dim nFutureRec As Integer
		Dim nRec As Integer
		Dim nPosTest As Integer
		Dim sUnit As String
		Dim sPrice As String
		Dim sErr As String
		Dim fVolume As Single
		Dim fHigh As Single
		Dim fLow As Single
		Dim fClose As Single
		Dim anSignals() As Short
		Dim nDataSet As Integer
		Dim bAnyActive As Boolean
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestStopAntiCheat2"

		Try
			sErr = ""
			lNumTests = lNumTests + 1
			oStop = CType(CVotingEngineLib.CreatePlottableObject(sProgID), CStopBase)
			oPlottable = oStop

			For nRec = 200 To 300
				For nDataSet = 0 To 1
					For nUnit = enuPriceUnit.enuPriceUnitATR To enuPriceUnit.enuPriceUnitPoints
						For nUseClose = 0 To 1
							goProcess.DoEvents(False)

							Select Case nUnit
								Case enuPriceUnit.enuPriceUnitATR
									sUnit = "ATR"
								Case enuPriceUnit.enuPriceUnitPercent
									sUnit = "Percent"
								Case enuPriceUnit.enuPriceUnitPoints
									sUnit = "Points"
								Case Else
									sUnit = ""
							End Select

							If nUseClose = 0 Then
								sPrice = "Close"
							Else
								sPrice = "High\Low"
							End If

							goProcess.ProcessMajor = TL("Testing: %1 (%2, %3, %4, %5, %6); Anti-Cheat 2", sProgID, nRec, nDataSet, 500, sUnit, sPrice)

							oStop.Unit = nUnit
							oStop.UseClosePrice = (nUseClose <> 0)

							oDP = New CDP
							oTesting.CreateDataSet(nDataSet, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)
							CType(oDP, CDP).Initialize("CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, 0, oDP.Period, CType(oDP, CDP).TradePeriodPC, CType(oDP, CDP).GetDPMgr(), Nothing, Nothing, True)
							oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

							For nPosTest = 0 To GetNumPositionTests(oStop.PositionBased) - 1
								aoPositions = Nothing
								colPositions = GetPositions(nPosTest, oDP, nRec, oDP.Close(nRec), False)
								If colPositions IsNot Nothing Then
									aoPositions = colPositions.ToArray()
								End If

								If aoPositions IsNot Nothing Then
									' Both runs start with the exit seeded at the last bar.
									' anSignals is sized to cover every bar.
									StopInfo.nExitBar = oDP.NumRec - 1
									StopInfo2.nExitBar = oDP.NumRec - 1
									ReDim anSignals(oDP.NumRec)

									oStop.CalculateExit(True, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo)
									bAnyActive = bAnyActive Or StopInfo.bActive

									' Every bar after the first run's exit bar is perturbed by up
									' to 0.1 either way ((Rnd - 0.5) x 0.2) and given a random
									' signal. The stop is then recalculated from the same entry.
									For nFutureRec = StopInfo.nExitBar + 1 To oDP.NumRec - 1
										fVolume = oDP.Volume(nFutureRec) + 1500
										fHigh = CSng(oDP.High(nFutureRec) + 0.2 * (Rnd() - 0.5))
										fLow = CSng(oDP.Low(nFutureRec) - 0.2 * (Rnd() - 0.5))
										fClose = CSng(oDP.Close(nFutureRec) + 0.2 * (Rnd() - 0.5))
										anSignals(nFutureRec) = CShort(Rnd() * 100)
										CType(oDP, CDP).SetPrice(nFutureRec, oDP.Open(nFutureRec), fHigh, fLow, fClose, fVolume, oDP.OpenInt(nFutureRec))
									Next

									oStop.CalculateExit(True, oDP, goIndiLib, nRec, oDP.Close(nRec), False, anSignals, anSignals, aoPositions, StopInfo2)
									bAnyActive = bAnyActive Or StopInfo.bActive

									' The exit bar, loss level and profit level must all be
									' identical. Any difference means bars after the exit
									' influenced the stop.
									If StopInfo.nExitBar <> StopInfo2.nExitBar Then
										bFailed = True
										If bErrorOnFailure Then
											Err.Raise(-1, "CTesting.TestStopAntiCheat2", oPlottable.Name & " has changed EXIT RECORD (Bar) when changing future data on bar: " & CStr(nRec))
										Else
											sErr = TL("Stop: %1; ", sProgID)
											sErr &= TL("Error: A stop has changed EXIT RECORD (Bar) when changing future data on bar: %1", nRec)
										End If
									ElseIf StopInfo.fCurrentLossLevel <> StopInfo2.fCurrentLossLevel Then
										bFailed = True
										If bErrorOnFailure Then
											Err.Raise(-1, "CTesting.TestStopAntiCheat2", oPlottable.Name & " has changed EXIT LEVEL (Price) when changing future data on bar: " & CStr(nRec))
										Else
											sErr = TL("Stop: %1; ", sProgID)
											sErr &= TL("Error: A stop has changed EXIT LEVEL (Price) when changing future data on bar: %1", nRec)
										End If
									ElseIf StopInfo.fCurrentProfitLevel <> StopInfo2.fCurrentProfitLevel Then
										bFailed = True
										If bErrorOnFailure Then
											Err.Raise(-1, "CTesting.TestStopAntiCheat2", oPlottable.Name & " has changed EXIT LEVEL (Price) when changing future data on bar: " & CStr(nRec))
										Else
											sErr = TL("Stop: %1; ", sProgID)
											sErr &= TL("Error: A stop has changed EXIT LEVEL (Price) when changing future data on bar: %1", nRec)
										End If
									End If

									If Len(sErr) > 0 Then
										Log(sErr)
										sErr = ""
									End If

									StopInfo = Nothing
									StopInfo2 = Nothing
								End If
							Next
						Next
					Next
				Next
			Next

			CType(oStop, CPlottableBase).Dispose()

			' A stop that never became active across all combinations also counts as failed.
			If Not bAnyActive Then
				bFailed = True
				sErr = sErr & vbCrLf & "Stop " & oPlottable.Name & " is never active!"
			End If

			If bFailed Then
				lNumFailed = lNumFailed + 1
			End If

			goProcess.ProcessMajor = ""

		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Private Sub TestStopCalculateParams(ByVal sProgID As String, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal bShortRun As Boolean, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oPlottable As INSPlottable
		Dim oStop As CStopBase
		Dim oDP As CNSDPBase
		Dim nUnit As enuPriceUnit
		Dim StopInfo As INSStops.TypeExitInfo
		Dim aoPositions() As CPositionInfo
		Dim colPositions As List(Of CPositionInfo)
		Dim bFailed As Boolean
		Dim bCalculated As Boolean
		Dim nUseClose As Integer
		Dim nRec As Integer
		Dim nDataSet As Integer
		Dim fNewValue As Single
		Dim fOrigValue As Single
		Dim fLevel As Single
		Dim nExitRec As Integer
		Dim nEntryRec As Integer
		Dim nLong As Integer
		Dim anSignals() As Short = Nothing
		Dim nParam As Integer
		Dim nPosTest As Integer
		Dim nRepeat As Integer

		lNumTests = lNumTests + 1
		oStop = CType(CVotingEngineLib.CreatePlottableObject(sProgID), CStopBase)
		oPlottable = oStop

		For nParam = 0 To oPlottable.NumParameters - 1
			' Only parameters that the stop reports as adjustable are tested; each is restored to
			' its original value afterwards.
			If oStop.ParamAdjustable(nParam) Then
				oDP = New CDP
				fOrigValue = oPlottable.ParameterValue(nParam)

				If oDP IsNot Nothing Then
					For nDataSet = 0 To 1
						bCalculated = False
						' Walks the entry bar from 499 down to 0, rebuilding the data with nRec +
						' 1 bars so the entry is always the last bar. Only the first pass (499)
						' generates new prices; later passes reuse the existing arrays.
						For nRec = 499 To 0 Step -1
							CreateStopsData(nDataSet, oDP, oTradePeriodPC, nRec + 1, enuPeriodicity.enuPeriodDaily, 1, nRec = 499)
							goProcess.ProcessMajor = TL("Testing: %1 (%2); CalculateParams", sProgID, nRec)

							For nLong = 0 To 1
								For nUnit = enuPriceUnit.enuPriceUnitATR To enuPriceUnit.enuPriceUnitPoints
									For nUseClose = 0 To 1
										For nPosTest = 0 To GetNumPositionTests(oStop.PositionBased) - 1
											goProcess.DoEvents(False)
											oPlottable.ParameterValue(nParam) = fOrigValue

											' Each combination is repeated ten times with the
											' parameter reset first, so repeated runs start from
											' the same value.
											For nRepeat = 0 To 9
												nEntryRec = nRec
												nExitRec = nEntryRec

												aoPositions = Nothing
												colPositions = GetPositions(nPosTest, oDP, nEntryRec, oDP.Close(nEntryRec), False)
												If colPositions IsNot Nothing Then
													aoPositions = colPositions.ToArray()
												End If

												If aoPositions IsNot Nothing Then
													oStop.Unit = nUnit
													oStop.UseClosePrice = (nUseClose <> 0)

													StopInfo.nExitBar = nEntryRec
													oStop.CalculateExit(nLong <> 0, oDP, goIndiLib, nEntryRec, oDP.Close(nEntryRec), False, anSignals, anSignals, aoPositions, StopInfo)
													fNewValue = oPlottable.ParameterValue(nParam)

													If StopInfo.fCurrentLossLevel > 0 Then
														' The target level is the current level plus 0.1,
														' rounded to the tick size. CalculateParam must then
														' find a parameter value that produces that level.
														fLevel = CStopBase.RoundLevel(StopInfo.fCurrentLossLevel + 0.1F, oDP.TickSize)
													Else
														fLevel = CStopBase.RoundLevel(StopInfo.fCurrentProfitLevel + 0.1F, oDP.TickSize)
													End If

													oStop.CalculateParam(oDP.Close(nEntryRec), fLevel, oDP, goIndiLib, nEntryRec, nExitRec, nLong <> 0, aoPositions)

													StopInfo.nExitBar = nExitRec
													oStop.CalculateExit(nLong <> 0, oDP, goIndiLib, nEntryRec, oDP.Close(nEntryRec), False, anSignals, anSignals, aoPositions, StopInfo)

													' When CalculateParam changed the parameter, the
													' recomputed stop must have a level, and that level
													' must be within 0.02 of the target.
													If fLevel > 0 Then
														If StopInfo.fCurrentLossLevel = 0 And StopInfo.fCurrentProfitLevel = 0 And fNewValue <> oPlottable.ParameterValue(nParam) Then
															bFailed = True
														End If

														If ((Math.Round(Math.Abs(fLevel - StopInfo.fCurrentLossLevel), 2) > 0.02 And StopInfo.fCurrentLossLevel > 0) Or (Math.Round(Math.Abs(fLevel - StopInfo.fCurrentProfitLevel), 2) > 0.02 And StopInfo.fCurrentProfitLevel > 0)) And fNewValue <> oPlottable.ParameterValue(nParam) Then
															bFailed = True
														End If

														bCalculated = True
													End If

													' bCalculated is reset per data set. Reaching entry
													' bar 0 without any usable target level marks the
													' test failed.
													If nRec = 0 And Not bCalculated Then
														bFailed = True
													End If
												End If
											Next
										Next
									Next
								Next
							Next
						Next
						oPlottable.ParameterValue(nParam) = fOrigValue
					Next
				End If
			End If
		Next

		CType(oStop, CPlottableBase).Dispose()

		If bFailed Then
			Log(TL("Stop: %1; ", sProgID) & TL("Error: Parameter Calculation failed"))
			lNumFailed = lNumFailed + 1
		End If

		goProcess.ProcessMajor = ""
	End Sub

	Private Sub CreateStopsData(ByVal nIndex As Integer, ByVal oDP As COTDPBase, ByVal oTradePeriodPC As INSTradePeriodPC, ByVal lNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bInitial As Boolean)
		Dim i As Integer
		Dim afOpen(lNumRec - 1) As Single
		Dim afHigh(lNumRec - 1) As Single
		Dim afLow(lNumRec - 1) As Single
		Dim afClose(lNumRec - 1) As Single
		Dim afVolume(lNumRec - 1) As Single
		Dim afOpenInt(lNumRec - 1) As Single
		Dim adDates(lNumRec - 1) As Date

		' Initializes the data object as a daily stock without a data manager and loads its option
		' data. Record count is set before prices are written.
		oDP.Initialize("CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, 0, New CPeriod(nPeriodicity, nCompression), oTradePeriodPC, Nothing, Nothing, Nothing, True)
		oDP.SetNumRec(lNumRec)
		oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

		If bInitial Then
			Dim fBase As Single
			If nIndex = 0 Then
				fBase = 56.2F
			Else
				fBase = 55.8F
			End If
			Dim fVolume As Single = 25000
			Dim fSign As Single

			' Deterministic zigzag around the base price using k = (i + 1) Mod 9 and a sign
			' alternating with i. For example, i = 0 with base 56.2 gives open 56.05, high 56.4,
			' low 55.95, close 56.35 and volume 24999.
			For i = 0 To lNumRec - 1
				fSign = CSng(IIf(i Mod 2 = 0, -1, 1))
				afOpen(i) = fBase + ((i + 1) Mod 9) * fSign * 0.15F
				afHigh(i) = fBase + ((i + 1) Mod 9) * 0.2F
				afLow(i) = fBase - ((i + 1) Mod 9) * 0.25F
				afClose(i) = fBase - ((i + 1) Mod 9) * fSign * 0.15F
				afVolume(i) = fVolume + ((i + 1) Mod 9) * fSign
				' Dates come from consecutive trading bar offsets starting at the trade-period
				' manager's base offset.
				adDates(i) = oDP.TradePeriodPC.ConvertTBOToDate(goTradePeriodMgr.BASETBOOFFSET + i)
				oDP.TBO(i) = goTradePeriodMgr.BASETBOOFFSET + i
			Next
		Else
			' Later passes take the existing arrays, so the prices are the same as in the initial
			' pass and only the record count passed to SetPriceArr changes.
			afOpen = oDP.ArrOpen()
			afHigh = oDP.ArrHigh()
			afLow = oDP.ArrLow()
			afClose = oDP.ArrClose()
			afVolume = oDP.ArrVolume()
			adDates = oDP.ArrDate()
			afOpenInt = oDP.ArrOpenInt
		End If

		oDP.SetPriceArr(lNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDates, afOpenInt)
	End Sub

	''' ******************************************************************************************
	''' Description: Extend the price arrays of a data set by the given number of records
	''' ******************************************************************************************
	Private Sub ResizeDPArrays(ByVal oDP As IOTDP, ByVal nAmount As Integer)
		Dim afOpen() As Single
		Dim afClose() As Single
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim adDates() As Date
		Dim afVolume() As Single

		afOpen = oDP.ArrOpen
		' ReDim Preserve to NumRec + nAmount gives NumRec + nAmount + 1 elements. For example, 500
		' bars with 4 extra gives upper bound 504. The record count passed back stays NumRec.
		ReDim Preserve afOpen(oDP.NumRec + nAmount)

		afClose = oDP.ArrClose
		ReDim Preserve afClose(oDP.NumRec + nAmount)

		afHigh = oDP.ArrHigh
		ReDim Preserve afHigh(oDP.NumRec + nAmount)

		afLow = oDP.ArrLow
		ReDim Preserve afLow(oDP.NumRec + nAmount)

		afVolume = oDP.ArrVolume
		ReDim Preserve afVolume(oDP.NumRec + nAmount)

		adDates = oDP.ArrDate
		ReDim Preserve adDates(oDP.NumRec + nAmount)

		oDP.SetPriceArr(oDP.NumRec, afOpen, afHigh, afLow, afClose, afVolume, adDates, oDP.ArrOpenInt)
	End Sub

	''' ******************************************************************************************
	''' Testing the Calculation of Margin
	''' ******************************************************************************************
	Public Sub TestMarginCalc(ByVal oTesting As IOTTesting, ByVal bErrorOnFailure As Boolean, ByRef lNumTests As Integer, ByRef lNumFailed As Integer)
		Dim oDP As CNSDPBase
		Dim i As Integer
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.TestMarginCalc"

		Try
			oDP = New CDP
			oTesting.CreateDataSet(0, oDP, 500, enuPeriodicity.enuPeriodDaily, 1, True)

			CType(oDP, CDP).Initialize("CSCO", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, 0, oDP.Period, CType(oDP, CDP).TradePeriodPC, CType(oDP, CDP).GetDPMgr(), Nothing, Nothing, True)
			oDP.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)

			ResizeDPArrays(oDP, 4)

			' Every one of the 21 position mixes is built at the bar 100 before the end, using
			' that bar's close. Each must produce a positive margin.
			For i = 0 To GetNumPositionTests(True) - 1
				lNumTests = lNumTests + 1
				If CTradeStats.Margin(GetPositions(i, oDP, oDP.NumRec - 100, oDP.Close(oDP.NumRec - 100), False), 1) <= 0 Then
					lNumFailed = lNumFailed + 1
				End If
			Next
		Catch x As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(x, Err.Number, Err.Description, x.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try
	End Sub

	Public Sub CheckForErrors(ByVal sTest As String, ByRef lNumFailed As Integer, ByRef sResults As String)
		Dim sCurrentProcedure As String
		Dim sCallStack As String = String.Empty

		sCurrentProcedure = "CTesting.CheckForErrors"

		Try

			' Reads the VB Err state left by the caller. A pending error adds a Runtime Error
			' line, failures add a Failed line with the count, and Passed is written only when
			' both are clear.
			If Err.Number <> 0 Then
				sResults = sResults + "Runtime Error: " + sTest + " Error #: " + CStr(Err.Number) + " Description: " + Err.Description + vbNewLine
			End If

			If lNumFailed <> 0 Then
				sResults = sResults + "Failed: " + sTest + " " + CStr(lNumFailed) + vbNewLine
			End If

			If Err.Number = 0 And lNumFailed = 0 Then
				sResults = sResults + "Passed: " + sTest + vbNewLine
			End If

			' Clearing Err here stops an error from one test being reported again for the next.
			Err.Clear()

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)
		End Try

	End Sub


End Class
