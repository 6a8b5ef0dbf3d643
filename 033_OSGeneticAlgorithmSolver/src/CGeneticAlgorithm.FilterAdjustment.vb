' Reads the stored results of a genetic-algorithm run from the Jet database at msPath, using
' tables whose names start with msName. AdjustFilter loads the long rules, or the short rules if
' that fails, and bisects a threshold on one rule statistic until the rules that pass it give
' about the desired number of signals per 1000 training bars. GetFitness calls GetNoOfIterations
' to size its arrays and then GetInfo to fill them. LoadSymbolAndGroupIDs rebuilds the symbol and
' group lookups, and GetSQLFilter turns a TypeGALookup into the body of a WHERE clause. Each
' method opens and closes its own connection, and exceptions that FilterNativeException accepts
' are logged instead of being rethrown.
Option Strict Off
Option Explicit On

Imports OSUtility
Imports EldeLin
Imports OSUtility.modDBUtils
Imports OSUtility.modMiningUtils
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports OSUtility.winAPI
Imports OSVBA.modMSAccess
Imports System.Collections.ObjectModel
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#If Not OSTS_SERV Then

    ''' <summary>
    ''' Returns True and sets fAdjustedValue and mfAdjustedFilterValue once a threshold is found. It
    ''' returns False, with nothing set, when colGenes is Nothing, when no chromosomes load, or when
    ''' a logged exception ends it. nTrainBarsCount is only read, and a value of zero or less turns
    ''' off the per-1000-bars scaling of signal counts.
    ''' </summary>
    Public Function AdjustFilter(ByVal colGenes As Collection, ByVal tFilter As TypeGALookup, ByVal dDate As Date, ByVal nLookup As enuGALookupType, ByVal sDisabledLong As String, ByVal sDisabledShort As String, ByVal fDesiredSignals As Single, ByRef nTrainBarsCount As Integer, ByRef fAdjustedValue As Single) As Boolean

        Dim sInvariant As String = String.Empty

        Try

			Dim cn As CADOConnection
			Dim sLongRulesTable As String
			Dim sDisabled As String

			' This returns before the busy cursor is set, so no matching Done call is needed.
			If colGenes Is Nothing Then Exit Function
            modMain.goMouse.Busy()

			' Get the connection object
			cn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

			cn.Open()
			Dim bHasRulesLong As Boolean
			Dim aChromo() As CChromosome = Nothing

			' The connection is only used to check that the long rules table exists. aChromo is
			' expected to come back filled from LoadRules.
			sLongRulesTable = msName & CGeneticAlgorithm.LONG_RULES_TABLE
			If cn.TableExists(sLongRulesTable) Then
                bHasRulesLong = LoadRules(colGenes, True, msName, CountInputs(colGenes, True), dDate, True, tFilter, True, nLookup, Nothing, aChromo)
                sDisabled = sDisabledLong
			End If
			cn.Close()
			cn.Dispose()
			' The short rules are tried when the long table is missing or LoadRules reported no
			' long rules. The same aChromo variable receives them.
			If Not bHasRulesLong Then ' read in the short rules
				Dim sShortRulesTable As String
				sShortRulesTable = msName & CGeneticAlgorithm.SHORT_RULES_TABLE
                LoadRules(colGenes, False, msName, CountInputs(colGenes, False), dDate, True, tFilter, True, nLookup, Nothing, aChromo)
                sDisabled = sDisabledShort
			End If

			Dim fVal As Single
			Dim fMinVal As Single = Single.PositiveInfinity
			Dim fMaxVal As Single = Single.NegativeInfinity
			Dim nSignals As Integer = 0
			Dim iRule As Integer
			Dim bLookupMax As Boolean = False
			Dim nPrecision As Integer
			' nPrecision is the number of decimals that search midpoints are rounded to.
			' bLookupMax marks statistics whose filter is an upper bound, matching the <= clauses
			' in GetSQLFilter. A lookup value not listed here leaves precision 0 and treats the
			' filter as a lower bound.
			Select Case nLookup
				Case enuGALookupType.enuPPT
					nPrecision = 2
				Case enuGALookupType.enuHR
					nPrecision = 2
				Case enuGALookupType.enuAPR
					nPrecision = 2
				Case enuGALookupType.enuStDev
					bLookupMax = True
					nPrecision = 3
				Case enuGALookupType.enuHits
					nPrecision = 1
				Case enuGALookupType.enuUniqueness
					nPrecision = 2
				Case enuGALookupType.enuSNR
					nPrecision = 4
				Case enuGALookupType.enuExcursion
					nPrecision = 2
				Case enuGALookupType.enuWildersRisk
					nPrecision = 4
				Case enuGALookupType.enuMinActiveGenes
					nPrecision = 1
				Case enuGALookupType.enuMaxActiveGenes
					bLookupMax = True
					nPrecision = 1
				Case enuGALookupType.enuMaxBIT
					bLookupMax = True
					nPrecision = 2
				Case enuGALookupType.enuMinBIT
					nPrecision = 2
			End Select
			' If no rules loaded, the cursor is restored before returning False.
			If aChromo Is Nothing OrElse aChromo.Length <= 0 Then
                modMain.goMouse.Done()
                Return False
            End If

			' The first pass finds the range of the chosen statistic over all rules. It also
			' totals their hits, which is the largest signal count any threshold can give.
			For iRule = 0 To aChromo.Length - 1
				Select Case nLookup
					Case enuGALookupType.enuPPT
						fVal = aChromo(iRule).Profit
					Case enuGALookupType.enuHR
						fVal = aChromo(iRule).HitRate
					Case enuGALookupType.enuAPR
						fVal = aChromo(iRule).APR
					Case enuGALookupType.enuStDev
						fVal = aChromo(iRule).StandardDeviation
					Case enuGALookupType.enuHits
						fVal = aChromo(iRule).Hits
					Case enuGALookupType.enuUniqueness
						fVal = aChromo(iRule).Uniqueness
					Case enuGALookupType.enuSNR
						fVal = aChromo(iRule).SignalToNoiseRatio
					Case enuGALookupType.enuExcursion
						fVal = aChromo(iRule).Excursion
					Case enuGALookupType.enuWildersRisk
						fVal = aChromo(iRule).WildersRisk
					Case enuGALookupType.enuMinActiveGenes
						fVal = aChromo(iRule).NumActiveGenes
					Case enuGALookupType.enuMaxActiveGenes
						fVal = aChromo(iRule).NumActiveGenes
					Case enuGALookupType.enuMaxBIT
						fVal = aChromo(iRule).AvgBarsInTrade
					Case enuGALookupType.enuMinBIT
						fVal = aChromo(iRule).AvgBarsInTrade
				End Select
				fMinVal = Min(fMinVal, fVal)
				fMaxVal = Max(fMaxVal, fVal)
				nSignals += aChromo(iRule).Hits
			Next

            ' Hits are scaled to signals per 1000 training bars. For example, 250 hits over 5000
            ' bars gives 250 / 5000 * 1000 = 50. Assigning the result to an Integer rounds it.
            If nTrainBarsCount > 0 Then
                nSignals = (nSignals / nTrainBarsCount) * 1000
            End If

            ' If even the loosest threshold gives too few signals, the range end that admits every
            ' rule is returned without searching. That end is the maximum for upper-bound filters
            ' and the minimum for lower-bound ones.
            If nSignals < fDesiredSignals Then
                fAdjustedValue = If(bLookupMax, fMaxVal, fMinVal)
                mfAdjustedFilterValue = fAdjustedValue
                modMain.goMouse.Done()
                Return True
            End If

			' now we have to iterate to find the value.
			Dim nIteration As Integer
			Dim nUpSignals As Integer
			Dim nDnSignals As Integer
			Dim fSearchVal As Single
            ' A bisection runs for at most 50 rounds over the range [fMinVal, fMaxVal], which
            ' narrows each round. For Hits the midpoint is also forced to a whole number.
            For nIteration = 0 To 49
                Select Case nLookup
                    Case enuGALookupType.enuHits
                        fSearchVal = CInt(Round((fMaxVal + fMinVal) / 2, nPrecision))
                    Case Else
                        fSearchVal = Round((fMaxVal + fMinVal) / 2, nPrecision)
                End Select
				nSignals = 0
                For iRule = 0 To aChromo.Length - 1
                    Select Case nLookup
                        Case enuGALookupType.enuPPT
                            fVal = aChromo(iRule).Profit
                        Case enuGALookupType.enuHR
                            fVal = aChromo(iRule).HitRate
                        Case enuGALookupType.enuAPR
                            fVal = aChromo(iRule).APR
                        Case enuGALookupType.enuStDev
                            fVal = aChromo(iRule).StandardDeviation
                        Case enuGALookupType.enuHits
                            fVal = aChromo(iRule).Hits
                        Case enuGALookupType.enuUniqueness
                            fVal = aChromo(iRule).Uniqueness
                        Case enuGALookupType.enuSNR
                            fVal = aChromo(iRule).SignalToNoiseRatio
                        Case enuGALookupType.enuExcursion
                            fVal = aChromo(iRule).Excursion
                        Case enuGALookupType.enuWildersRisk
                            fVal = aChromo(iRule).WildersRisk
                        Case enuGALookupType.enuMinActiveGenes
                            fVal = aChromo(iRule).NumActiveGenes
                        Case enuGALookupType.enuMaxActiveGenes
                            fVal = aChromo(iRule).NumActiveGenes
                        Case enuGALookupType.enuMaxBIT
                            fVal = aChromo(iRule).AvgBarsInTrade
                        Case enuGALookupType.enuMinBIT
                            fVal = aChromo(iRule).AvgBarsInTrade
                    End Select
                    ' An upper-bound filter counts the hits of rules at or below the threshold. A
                    ' lower-bound filter counts the hits of rules at or above it.
                    If bLookupMax Then
                        If fVal <= fSearchVal Then
                            nSignals += aChromo(iRule).Hits
                        End If
                    Else
                        If fVal >= fSearchVal Then
                            nSignals += aChromo(iRule).Hits
                        End If
                    End If
                Next
                If nTrainBarsCount > 0 Then
                    nSignals = (nSignals / nTrainBarsCount) * 1000
                End If
				' An exact match with the rounded desired count ends the search early.
				If CInt(fDesiredSignals) = nSignals Then
					Exit For
				ElseIf bLookupMax Xor fDesiredSignals > nSignals Then
					fMaxVal = fSearchVal
					nDnSignals = nSignals
				Else
					fMinVal = fSearchVal
					nUpSignals = nSignals
				End If
                ' The search stops once the interval is no wider than one unit of the last
                ' decimal. For example, with nPrecision 2 the range 1.23 to 1.24 stops it.
                If Round(Abs(fMaxVal - fMinVal), nPrecision) <= 10 ^ -nPrecision Then Exit For
			Next
			' Without an exact match, the result is the range end whose last count was closer to
			' the desired count. A tie goes to fMinVal.
			If CInt(fDesiredSignals) = nSignals Then
				fAdjustedValue = fSearchVal
			Else
                If fMinVal = fMaxVal Then
                    fAdjustedValue = fMinVal
                ElseIf Abs(nDnSignals - fDesiredSignals) < Abs(nUpSignals - fDesiredSignals) Then
                    fAdjustedValue = fMaxVal
                Else
                    fAdjustedValue = fMinVal
                End If
            End If
			' Counts of hits and of active genes are whole numbers, so the result is rounded to an
			' integer.
			If nLookup = enuGALookupType.enuHits OrElse nLookup = enuGALookupType.enuMinActiveGenes OrElse nLookup = enuGALookupType.enuMaxActiveGenes Then
                fAdjustedValue = CInt(fAdjustedValue)
            End If
			' The value is also kept in mfAdjustedFilterValue for later use by the class.
			mfAdjustedFilterValue = fAdjustedValue
            modMain.goMouse.Done()
            Return True

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

    End Function


    ''' <summary>
    ''' Returns the Average and Maximum Fitness found for all Generations
    ''' </summary>
    ''' <param name="bLong"></param>
    ''' <param name="afAvgFitness"></param>
    ''' <remarks></remarks>
    Public Sub GetInfo(ByVal bLong As Boolean, ByVal dEndDate As Date, ByRef afAvgFitness() As Single, ByRef afMaxFitness() As Single, ByRef anNumRules() As Integer)

        ' Each array is indexed by the Iteration column value, so every array must already be long
        ' enough for the highest iteration. GetFitness sizes them from GetNoOfIterations. The
        ' table's existence is not checked here.
        Dim sInvariant As String = String.Empty

        Try

            Dim nII As Integer
			Dim cn As CADOConnection
			Dim sWhere As String
			Dim sSQL As String
			Dim sInfoTable As String
			Dim r As Data.DataTable
			Dim nIteration As Integer
            Dim bHasMaxFitnessField As Boolean

			cn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			' Unlike the other methods, this one passes msName through SQLFixup when it builds the
			' table name.
			sInfoTable = SQLFixup(msName) & If(bLong, CGeneticAlgorithm.LONG_INFO_TABLE, CGeneticAlgorithm.SHORT_INFO_TABLE)

			sSQL = "SELECT * FROM [" & sInfoTable & "]"
			' Rows are limited by AddWhereStatement, from Date.MinValue up to dEndDate, for the
			' chosen side.
			sWhere = AddWhereStatement(Date.MinValue, dEndDate, False, bLong)
			sSQL = sSQL & sWhere

			cn.Open()

            ' Older info tables may lack MaxFitness. In that case afMaxFitness is left exactly as
            ' the caller passed it.
            bHasMaxFitnessField = cn.FieldExists(sInfoTable, "MaxFitness")

			r = cn.GetDataTable(sSQL, sInfoTable)
			If r IsNot Nothing Then
				For nII = 0 To r.Rows.Count - 1
					nIteration = CInt(r.Rows(nII)("Iteration"))
					' Option Strict Off lets the column Objects convert implicitly to Single and
					' Integer.
					afAvgFitness(nIteration) = r.Rows(nII)("AvgFitness")
                    If bHasMaxFitnessField Then
                        afMaxFitness(nIteration) = r.Rows(nII)("MaxFitness")
                    End If
					anNumRules(nIteration) = r.Rows(nII)("RulesFound")
				Next nII
			End If
			If r IsNot Nothing Then r.Dispose()
			r = Nothing
			cn.Close()
			cn.Dispose()
			cn = Nothing

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

    End Sub
#End If
	''' <summary>
	''' Returns # of Iterations for specified Subtype 
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
    Public Sub GetNoOfIterations(ByVal bLong As Boolean, ByVal dEndDate As Date, ByRef lNumRecs As Integer)

        ' lNumRecs ends as the highest Iteration value in the filtered rows, not as a row count.
        ' It is 0 when the table is missing, when no rows match, or when a logged exception occurs
        ' after it was cleared.
        Dim sInvariant As String = String.Empty


        Try

            Dim sSQL As String
			Dim bInfoTableExists As Boolean
			Dim rs As Data.DataTable
			Dim cn As CADOConnection
			Dim sInfoTable As String

			cn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			lNumRecs = 0

			sInfoTable = msName & If(bLong, CGeneticAlgorithm.LONG_INFO_TABLE, CGeneticAlgorithm.SHORT_INFO_TABLE)

			cn.Open()
			bInfoTableExists = cn.TableExists(sInfoTable)
			lNumRecs = 0

			If bInfoTableExists Then

                sSQL = "SELECT * FROM [" & sInfoTable & "] "
                sSQL = sSQL & AddWhereStatement(Date.MinValue, dEndDate, False, bLong)
                ' Sorting by Iteration ascending makes the last row hold the largest iteration
                ' number.
                sSQL = sSQL & " Order By Iteration ASC"

                rs = cn.GetDataTable(sSQL, sInfoTable)
                If rs IsNot Nothing Then
                    If rs.Rows.Count > 0 Then
                        lNumRecs = rs.Rows(rs.Rows.Count - 1)("Iteration")
                    End If
                    rs.Dispose()
                    rs = Nothing
                End If

            End If
			cn.Close()
			cn.Dispose()
			cn = Nothing

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

	End Sub

    ''' <summary>
    ''' mlistSymbols and mlistGroups are always replaced with new lists, so stale entries never
    ''' survive. A missing table leaves its list empty. A repeated Symbol or Group value makes
    ''' SortedList.Add throw, which ends the load.
    ''' </summary>
    Public Sub LoadSymbolAndGroupIDs()

        Dim sInvariant As String = String.Empty


        Try

            Dim sSQL As String
			Dim bInfoTableExists As Boolean
			Dim r As Data.DataTable
			Dim cn As CADOConnection
			Dim sSymbol As String
			Dim sGroup As String
			Dim nID As Integer, i As Integer

			cn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			' open the symbols table and create a collection of symbol/id lookups
			cn.Open()
			Dim sTable As String = msName & CGeneticAlgorithm.SYMBOLS_TABLE
			bInfoTableExists = cn.TableExists(sTable)
			' The lookup maps each symbol name to its ID. SortedList keeps the keys ordered and
			' compares them with the default string comparer.
			mlistSymbols = New SortedList(Of String, Integer)
			If bInfoTableExists Then
                sSQL = "SELECT * FROM [" & sTable & "] "
                r = cn.GetDataTable(sSQL, sTable)
                If r IsNot Nothing Then
                    For i = 0 To r.Rows.Count - 1
                        nID = CInt(r.Rows(i)("ID"))
                        sSymbol = CStr(r.Rows(i)("Symbol"))
                        mlistSymbols.Add(sSymbol, nID)
                    Next i
                End If
                If r IsNot Nothing Then r.Dispose()
                r = Nothing
            End If

			' open the groups table and create a collection of group/id lookups
			sTable = msName & CGeneticAlgorithm.GROUPS_TABLE
			bInfoTableExists = cn.TableExists(sTable)
			' The groups table gets the same treatment as the symbols table, keyed by its Group
			' column.
			mlistGroups = New SortedList(Of String, Integer)
			If bInfoTableExists Then
                sSQL = "SELECT * FROM [" & sTable & "] "
                r = cn.GetDataTable(sSQL, sTable)
                If r IsNot Nothing Then
                    For i = 0 To r.Rows.Count - 1
                        nID = CInt(r.Rows(i)("ID"))
                        sGroup = CStr(r.Rows(i)("Group"))
                        mlistGroups.Add(sGroup, nID)
                    Next i
                End If
                If r IsNot Nothing Then r.Dispose()
                r = Nothing
            End If

			cn.Close()
			cn.Dispose()
            cn = Nothing

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the long-side and short-side fitness history in that order, each with the same steps.
    ''' The iteration counts come back through nNumIterLong and nNumIterShort.
    ''' </summary>
    Public Sub GetFitness(ByVal dEndDate As Date, _
    ByRef nNumIterLong As Integer, ByRef anNumRulesLong() As Integer, ByRef afAvgFitnessLong() As Single, ByRef afMaxFitnessLong() As Single, _
    ByRef nNumIterShort As Integer, ByRef anNumRulesShort() As Integer, ByRef afAvgFitnessShort() As Single, ByRef afMaxFitnessShort() As Single)

        Dim sInvariant As String = String.Empty

        Try

            GetNoOfIterations(True, dEndDate, nNumIterLong)
            If nNumIterLong > 0 Then
                ' ReDim to n gives indices 0 to n. For example, a highest iteration of 30 gives 31
                ' elements, so GetInfo can store iteration 30 without overflow.
                ReDim afAvgFitnessLong(nNumIterLong)
                ReDim afMaxFitnessLong(nNumIterLong)
                ReDim anNumRulesLong(nNumIterLong)
                GetInfo(True, dEndDate, afAvgFitnessLong, afMaxFitnessLong, anNumRulesLong)
            Else
                ' When there are no iterations, empty arrays are returned rather than Nothing, so
                ' callers can safely read Length.
                afAvgFitnessLong = New Single() {}
                afMaxFitnessLong = New Single() {}
                anNumRulesLong = New Integer() {}
            End If

            GetNoOfIterations(False, dEndDate, nNumIterShort)
            If nNumIterShort > 0 Then
                ReDim afAvgFitnessShort(nNumIterShort)
                ReDim afMaxFitnessShort(nNumIterShort)
                ReDim anNumRulesShort(nNumIterShort)
                GetInfo(False, dEndDate, afAvgFitnessShort, afMaxFitnessShort, anNumRulesShort)
            Else
                afAvgFitnessShort = New Single() {}
                afMaxFitnessShort = New Single() {}
                anNumRulesShort = New Integer() {}
            End If

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the conditions joined by " And ", with no leading WHERE. For example, MinPPT 1.5 and
    ''' MinHits 10 enabled give "([Profit]&gt;=1.5) And ([Hits]&gt;=10)". The result is an empty
    ''' string when nothing is enabled, and Nothing if a logged exception occurs.
    ''' </summary>
    Public Function GetSQLFilter(ByVal tFilter As TypeGALookup, ByVal dDate As Date, ByVal bExcludeStats As Boolean, ByVal nLookup As enuGALookupType) As String

        Dim sInvariant As String = String.Empty

        Try

            Dim sSQL As String

            sSQL = ""

            sSQL = sSQL & ""
            ' The date condition is added only for dynamic runs with a set date. It uses Jet's
            ' #...# date literal in US format.
            If mbDynamic Then
                If dDate <> Date.MinValue Then
                    sSQL = sSQL & "Date = #" & DateFormatToUS(dDate) & "# And "
                End If
            End If
            ' With bExcludeStats True, the clause for the statistic named by nLookup is left out
            ' while every other enabled clause stays. With it False, every enabled clause is
            ' added.
            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuPPT Then
                ' NumericToUS keeps the decimal point in US form, whatever the machine's culture
                ' is.
                If tFilter.EnableMinPPT Then sSQL = sSQL & "([Profit]>=" & NumericToUS(tFilter.MinPPT) & ") And "

            End If
            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHR Then
                If tFilter.EnableMinHitRate Then sSQL = sSQL & "([HitRate]>=" & NumericToUS(tFilter.MinHitRate) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuAPR Then
                If tFilter.EnableMinAPR Then sSQL = sSQL & "([APR]>=" & NumericToUS(tFilter.MinAPR) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHits Then
                If tFilter.EnableMinHits Then sSQL = sSQL & "([Hits]>=" & NumericToUS(tFilter.MinHits) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuStDev Then
                If tFilter.EnableMaxDeviation Then sSQL = sSQL & "([StDeviation]<=" & NumericToUS(tFilter.MaxDeviation) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinActiveGenes Then
                ' Both the minimum and the maximum active-gene clauses test the same
                ' NumActiveGenes column, so together they form a range.
                If tFilter.EnableMinNumActiveGenes Then sSQL = sSQL & "([NumActiveGenes]>=" & NumericToUS(tFilter.MinNumActiveGenes) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxActiveGenes Then
                If tFilter.EnableMaxNumActiveGenes Then sSQL = sSQL & "([NumActiveGenes]<=" & NumericToUS(tFilter.MaxNumActiveGenes) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuSNR Then
                If tFilter.EnableMinSNR Then sSQL = sSQL & "([SNR]>=" & NumericToUS(tFilter.MinSNR) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuWildersRisk Then
                If tFilter.EnableMinWildersRisk Then sSQL = sSQL & "([WildersRisk]>=" & NumericToUS(tFilter.MinWildersRisk) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuExcursion Then
                If tFilter.EnableMinExcursion Then sSQL = sSQL & "([Excursion]>=" & NumericToUS(tFilter.MinExcursion) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinBIT Then
                If tFilter.EnableMinBarsInTrade Then sSQL = sSQL & "([AvgBarsInTrade]>=" & NumericToUS(tFilter.MinBarsInTrade) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxBIT Then
                If tFilter.EnableMaxBarsInTrade Then sSQL = sSQL & "([AvgBarsInTrade]<=" & NumericToUS(tFilter.MaxBarsInTrade) & ") And "
            End If

            If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuUniqueness Then
                If tFilter.EnableMinUniqueness Then sSQL = sSQL & "([Uniqueness]>=" & NumericToUS(tFilter.MinUniqueness) & ") And "
            End If

            ' Each clause ends with " And ", so the five characters of the last separator are cut
            ' off.
            If sSQL.EndsWith(" And ") Then sSQL = sSQL.Substring(0, sSQL.Length - 5)

            Return sSQL

        Catch ex1 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sInvariant)

            LogError(ex1, Err.Number, Err.Description, ex1.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sInvariant, False)

        End Try

    End Function


End Class
