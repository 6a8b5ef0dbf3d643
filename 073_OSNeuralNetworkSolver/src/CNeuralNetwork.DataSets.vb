' Loads, filters and rescales the network's training data from a Jet database file at msPath, and
' exposes the network's settings as properties. AddWhereStatement builds the WHERE clause that
' GetDataSetSize, GetDataSet and GetSortedData append to a SELECT on the table named by the unique
' ID plus the long or short suffix. On its first pass, RescaleDataSet builds a per-column grid of
' sorted sample values and, for z-score rescaling, the per-column mean and standard deviation. It
' then maps the training, validation and generalization sets through Rescale column by column.
' CalculatePlotOutput feeds rows back through RunNetwork for each matching signal. Every public
' method and property getter routes exceptions through the FilterNativeException filter to
' LogError; GetSortedData has no such handler.
Imports System.Math
Imports OSUtility.CFileUtils
Imports OSUtility.CGenUtils
Imports OSUtility.CStringUtils
Imports OSUtility.CStringBuilder
Imports OSUtility.CMathUtils
Imports OSUtility.modConstants
Imports OSUtility.modDeclares
Imports OSUtility.modFunctions
Imports System.Runtime.CompilerServices
Imports OSUtility.modMiningUtils
Imports EldeLin.modXMLUtils
Imports EldeLin.modOTMath
Imports EldeLin.modVariables
Imports EldeLin.modLocalize
Imports EldeLin.modInet
Imports EldeLin.modOTSystem
Imports EldeLin.ScheduleExec
Imports EldeLin.modOTError
Imports OSUtility.modConnectionLibrary
Imports OSUtility.modDBUtils
Imports EldeLin.modOTFile
Imports EldeLin.modRegistry
Imports EldeLin.modRegistryReg
Imports System.IO
Imports EldeLin.modApplication
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports OSUtility
Imports EldeLin

Partial Public Class CNeuralNetwork
    Implements System.Runtime.Serialization.ISerializable









    ''' <summary>
    ''' With bPostTraining False, builds mafGrid and mabPerf from sorted copies of the first lSize
    ''' rows and, for z-score, fills matVariableStats; with True it reuses whatever those fields
    ''' hold from an earlier call. In both cases it then rescales afDataSet, afTarget and, when
    ''' enabled, the validation and generalization sets in place through Rescale, using column index
    ''' nNumInputs for the target. lSize must not exceed the row count of afDataSet or the length of
    ''' afTarget.
    ''' </summary>
    Public Sub RescaleDataSet(ByVal nNumInputs As Integer, ByRef afDataSet(,) As Single, ByRef afTarget() As Single, _
                              ByRef afDataValidation(,) As Single, ByRef afTargetValidation() As Single, _
                              ByRef afDataGeneralization(,) As Single, ByRef afTargetGeneralization() As Single, _
                              ByVal lSize As Long, ByVal anInputTypes() As Integer, ByVal bPostTraining As Boolean)

        Dim sStack As String = String.Empty

        Try

            Dim i As Integer
            Dim j As Integer

100:            If bPostTraining = False Then

                    ' Columns 0 to GRID_POINTS. Row mnNumInputs holds the target grid, so nNumInputs
                    ' must not exceed mnNumInputs.
                    ReDim mafGrid(mnNumInputs, GRID_POINTS)
                    ReDim mabPerf(mnNumInputs)


                    ' Array.Clone gives independent copies of these Single arrays, so the sorting
                    ' below reorders only the copies. The caller's rows keep their order, and the
                    ' z-score statistics and the final rescale read the unsorted originals.
                    Dim afTempDataSet(,) As Single = afDataSet.Clone
                    Dim afTempTarget() As Single = afTarget.Clone

                    Dim nInputIndex As Integer
                    Dim k As Integer
                    Dim dTemp As Double
                    Dim dAverage As Double
                    Dim dVariance As Double
                    Dim dStandardDeviation As Double

101:                For nInputIndex = 0 To nNumInputs - 1

                        RaiseEvent Message("Rescaling Data Samples for " & IIf(True, "Long", "Short") & " Network (Input " & (nInputIndex + 1) & " of " & mnNumInputs & ").", " ")

102:                    For j = 0 To lSize - 1
103:                        For k = 0 To lSize - 1
104:                            If k > j Then
105:                                If afTempDataSet(j, nInputIndex) > afTempDataSet(k, nInputIndex) Then
                                        ' Exchange sort of column nInputIndex into ascending
                                        ' order: each pair with k after j is swapped when out of
                                        ' order. That makes lSize squared comparisons per column,
                                        ' so the time grows quadratically with the number of
                                        ' samples.
                                        dTemp = afTempDataSet(k, nInputIndex)
                                        afTempDataSet(k, nInputIndex) = afTempDataSet(j, nInputIndex)
                                        afTempDataSet(j, nInputIndex) = dTemp
                                    End If
                                End If
                            Next k
                        Next j

106:                    For j = 0 To GRID_POINTS
                            ' Samples the sorted column at evenly spaced positions: VB's / yields
                            ' a Double, Min caps the last point at lSize - 1, and the index is
                            ' converted to Integer with half-to-even rounding. With GRID_POINTS of
                            ' 4 and lSize 10, positions 0, 2.5, 5, 7.5 and 10 become rows 0, 2, 5,
                            ' 8 and 9, so the grid runs from the column minimum to its maximum.
                            mafGrid(nInputIndex, j) = afTempDataSet(Min(j / GRID_POINTS * lSize, lSize - 1), nInputIndex)
                        Next j

107:                    mabPerf(nInputIndex) = Not (anInputTypes(nInputIndex) = enuAIMeasurementType.enuFilter) And Not (anInputTypes(nInputIndex) = enuAIMeasurementType.enuSystem)

                    Next nInputIndex

                    'For the Target
                    RaiseEvent Message("Rescaling Data Samples for " & IIf(True, "Long", "Short") & " Network (Target).", " ")

161:                For j = 0 To lSize - 1
162:                    For k = 0 To lSize - 1
163:                        If k > j Then
164:                            If afTempTarget(j) > afTempTarget(k) Then
                                    ' The same exchange sort on the target copy, so the target
                                    ' grid follows the target's own sorted order, independent of
                                    ' any input column.
                                    dTemp = afTempTarget(k)
                                    afTempTarget(k) = afTempTarget(j)
                                    afTempTarget(j) = dTemp
                                End If
                            End If
                        Next k
                    Next j

165:                For j = 0 To GRID_POINTS
                        ' The target grid goes in row nNumInputs, right after the input rows,
                        ' sampled the same way as the inputs.
                        mafGrid(nNumInputs, j) = afTempTarget(Min(j / GRID_POINTS * lSize, lSize - 1))
                    Next j

                    ' The target slot is always flagged True, while each input slot was flagged
                    ' True only when its measurement type is neither filter nor system.
                    mabPerf(nNumInputs) = True


166:                If mnRescaleMethod = enuRescaleMethod.enuZScore Then
                        'Calculate statistics
167:                    For nInputIndex = 0 To nNumInputs - 1

168:                        dAverage = 0
169:                        dVariance = 0
170:                        dStandardDeviation = 0

171:                        For i = 0 To lSize - 1
172:                            dAverage += afDataSet(i, nInputIndex)
                            Next i

173:                        If lSize > 0 Then
                                ' Mean over the original, not yet rescaled values; the guard
                                ' leaves the average at 0 when lSize is 0 rather than dividing by
                                ' zero.
                                dAverage /= lSize
                            End If

174:                        For i = 0 To lSize - 1
175:                            dVariance += (afDataSet(i, nInputIndex) - dAverage) ^ 2
                            Next i

176:                        If lSize > 1 Then
                                ' Sample standard deviation with divisor lSize - 1, left at 0 for
                                ' a single row. For values 2, 4 and 6 the mean is 4, the squared
                                ' deviations sum to 8, and the result is Sqrt(8 / 2) = 2.
                                dStandardDeviation = Sqrt(dVariance / (lSize - 1))
                            End If

177:                        matVariableStats(nInputIndex).dAverage = dAverage
178:                        matVariableStats(nInputIndex).dStandardDeviation = dStandardDeviation
                        Next nInputIndex

                        'For the target


179:                    dAverage = 0
180:                    dVariance = 0
181:                    dStandardDeviation = 0

182:                    For i = 0 To lSize - 1
183:                        dAverage += afTarget(i)
                        Next i

184:                    If lSize > 0 Then
                            ' The target mean is computed as for the inputs and stored at index
                            ' nNumInputs, the same index as the target's grid row.
                            dAverage /= lSize
                        End If

185:                    For i = 0 To lSize - 1
186:                        dVariance += (afTarget(i) - dAverage) ^ 2
                        Next i

187:                    If lSize > 1 Then
                            ' Sample standard deviation of the target; stays 0 when lSize is below
                            ' 2.
                            dStandardDeviation = Sqrt(dVariance / (lSize - 1))
                        End If

188:                    matVariableStats(nNumInputs).dAverage = dAverage
189:                    matVariableStats(nNumInputs).dStandardDeviation = dStandardDeviation

                    End If


                End If

            'Rescale
            For i = 0 To lSize - 1
                ' This loop runs on both passes, so post-training calls depend on the grid, flags
                ' and statistics left by an earlier training call. Values are overwritten in
                ' place, so calling the method twice on the same arrays rescales them twice.
                For j = 0 To nNumInputs - 1
                    ' Each value passes its column index j, the same index under which that
                    ' column's grid row and statistics were stored above.
                    afDataSet(i, j) = Rescale(afDataSet(i, j), j)
                Next j
                'For the target
                afTarget(i) = Rescale(afTarget(i), nNumInputs)
            Next i

            'Rescale the validation sets
            If mbValidation Then
                ' Runs only when mbValidation is set and the array exists. The UBound(…, 1) > 0
                ' test leaves a set with a single row (upper bound 0) unscaled. afTargetValidation
                ' needs at least as many entries as afDataValidation has rows.
                If afDataValidation IsNot Nothing Then
                    If UBound(afDataValidation, 1) > 0 Then
                        For i = 0 To UBound(afDataValidation, 1)
                            For j = 0 To nNumInputs - 1
                                afDataValidation(i, j) = Rescale(afDataValidation(i, j), j)
                            Next j
                            'For the target
                            afTargetValidation(i) = Rescale(afTargetValidation(i), nNumInputs)
                        Next i
                    End If
                End If
            End If

            'Rescale the generalization sets
            If mbGeneralization Then
                ' Same rules as the validation block: it needs mbGeneralization, a non-Nothing
                ' array whose first upper bound is above 0, and a target array at least as long as
                ' the row count.
                If afDataGeneralization IsNot Nothing Then
                    If UBound(afDataGeneralization, 1) > 0 Then
                        For i = 0 To UBound(afDataGeneralization, 1)
                            For j = 0 To nNumInputs - 1
                                afDataGeneralization(i, j) = Rescale(afDataGeneralization(i, j), j)
                            Next j
                            'For the target
                            afTargetGeneralization(i) = Rescale(afTargetGeneralization(i), nNumInputs)
                        Next i
                    End If
                End If
            End If


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)

            ' Logs the managed stack together with the native stack text that
            ' FilterNativeException wrote into sStack. The arrays may be left partly rescaled, up
            ' to the failing element.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try


    End Sub

    ''' <summary>
    ''' Counts the rows of table sUniqueID plus the long or short suffix that pass
    ''' AddWhereStatement's data-table filter, by loading them into a DataTable and reading
    ''' Rows.Count. Returns 0 when the table is absent or GetDataTable gives Nothing. bLong is
    ''' passed ByRef but only read.
    ''' </summary>
    Public Function GetDataSetSize(ByVal sUniqueID As String, ByRef bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer

        Dim sStack As String = String.Empty

        Try

            Dim sSQL As String
            Dim bExists As Boolean
            Dim sTable As String
            Dim aoFields As Data.DataTable
            Dim lSize As Integer

            ' Each call opens its own Jet OLEDB connection to the file in msPath; the inner
            ' Try/Finally closes and disposes it on every path after Open succeeds.
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()
            Try

99:             sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
100:            bExists = oConn.TableExists(sTable)

101:            If bExists = True Then
102:                sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)
                    aoFields = oConn.GetDataTable(sSQL, sTable)

                    If aoFields Is Nothing Then
                        lSize = 0
                    Else
                        lSize = aoFields.Rows.Count
                        ' Only the number of rows is needed, so the DataTable is released as soon
                        ' as its count is read.
                        aoFields.Dispose()
                        aoFields = Nothing
                    End If
                End If
            Finally
                oConn.Close()
                oConn.Dispose()
            End Try

            ' If the Catch below runs instead, the function ends without a Return and yields 0,
            ' the Integer default.
            Return lSize


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds the WHERE clause from class flags: a symbol filter unless mbGlobal, a date filter
    ''' when mbDynamic, and an Individual filter when mbCluster is set and bDataTable is False. The
    ''' first clause opens with WHERE and later ones with AND. For example, mbGlobal False,
    ''' mbDynamic True, bDataTable True and symbol ABC give a symbol test followed by AND and the
    ''' two date tests. With mbGlobal True and the other two flags off it returns an empty string.
    ''' </summary>
    Public Function AddWhereStatement(ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bDataTable As Boolean) As String

        Dim sStack As String = String.Empty

        Try
            Dim sSQL As String = ""
            If mbGlobal = False Then
                ' The symbol passes through SQLFixup before it is placed inside the quotes.
                sSQL &= " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"
            End If


            If mbDynamic Then
                ' mbGlobal True means no symbol clause was written, so the date clause has to open
                ' the WHERE.
                sSQL &= IIf(mbGlobal, " WHERE ", " AND ")
                If bDataTable Then
                    ' Data-table mode keeps rows dated on or after dStartDate whose TargetDate is
                    ' before dEndDate; both dates go through DateFormatToUS inside Jet # date
                    ' literals.
                    sSQL &= "Date >= #" & DateFormatToUS(dStartDate) & "# AND TargetDate < #" & DateFormatToUS(dEndDate) & "#"
                Else
                    ' Other callers get only rows dated exactly dEndDate; dStartDate is not used
                    ' on this path.
                    sSQL &= "Date = #" & DateFormatToUS(dEndDate) & "#"
                End If
            End If

            If mbCluster And Not bDataTable Then
                ' Opens the WHERE only when neither the symbol clause nor the date clause was
                ' written.
                sSQL &= IIf(mbDynamic = False And mbGlobal = True, " WHERE ", " AND ")
                ' nIndividual is appended as a number; with bDataTable True this clause is
                ' skipped, so nIndividual has no effect.
                sSQL &= "Individual = " & nIndividual
            End If

            Return sSQL


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Loads matching rows into the ByRef arrays: Rec into anRec, Symbol into asSymbol, Date into
    ''' adDates, Target into afTarget, and Input1 to InputN into afData columns 0 to N-1. Returns
    ''' the row count. When the table is absent, the arrays are left as passed and 0 is returned; a
    ''' query with zero rows ReDims each array to upper bound -1, giving empty arrays.
    ''' </summary>
    Public Function GetDataSet(ByVal sUniqueID As String, ByVal nNumInputs As Int16, ByRef afData(,) As Single, ByRef afTarget() As Single, ByRef anRec() As Integer, ByRef adDates() As Date, ByRef asSymbol() As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer


        Dim sStack As String = String.Empty

        Try

            Dim i As Integer
            Dim sSQL As String
            Dim nRecord As Integer
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim bExists As Boolean
            Dim sTable As String
            Dim aoFields As Data.DataTable
            Dim lSize As Integer

99:         sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)

100:        oConn.Open()
            Try

101:            bExists = oConn.TableExists(sTable)

102:            If bExists = False Then
103:                lSize = 0
                Else

105:                sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)
                    ' Uses the same table and data-table filter as GetDataSetSize, so for equal
                    ' arguments both see the same row set.
                    aoFields = oConn.GetDataTable(sSQL, sTable)

107:                If aoFields IsNot Nothing Then

110:                    lSize = aoFields.Rows.Count
111:                    ReDim afData(lSize - 1, nNumInputs - 1)
112:                    ReDim afTarget(lSize - 1)
113:                    ReDim anRec(lSize - 1)
114:                    ReDim adDates(lSize - 1)
115:                    ReDim asSymbol(lSize - 1)

116:                    For nRecord = 0 To lSize - 1
                            ' Field values are converted implicitly to each array's element type;
                            ' a missing column or an unconvertible value raises an exception that
                            ' ends the load.
                            anRec(nRecord) = aoFields.Rows(nRecord)("Rec")
                            asSymbol(nRecord) = aoFields.Rows(nRecord)("Symbol")
                            adDates(nRecord) = aoFields.Rows(nRecord)("Date")
117:                        afTarget(nRecord) = aoFields.Rows(nRecord)("Target")
118:                        For i = 1 To nNumInputs
                                ' Input columns are numbered from 1 in the table but stored from
                                ' column 0, so Input3 lands in afData(nRecord, 2).
                                afData(nRecord, i - 1) = aoFields.Rows(nRecord)("Input" & i)
                            Next i
                        Next

                        aoFields.Dispose()
                        aoFields = Nothing
                    End If


                End If

            Finally
                oConn.Close()
                oConn.Dispose()
            End Try

            ' Also returns 0 when GetDataTable gives Nothing, since lSize is never set on that
            ' path.
            Return lSize


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Reads the Input&lt;nVariable&gt; and Target columns of rows that pass the data-table filter
    ''' and have USE = 1, ordered by that input ascending, into afData and afTarget. The function
    ''' name doubles as the loop counter, so after a full loop it holds lSize, and that is the value
    ''' returned; with no DataTable it returns 0. It has no Catch, so exceptions reach the caller
    ''' once the Finally has closed the connection.
    ''' </summary>
    Private Function GetSortedData(ByVal sUniqueID As String, ByRef afData() As Single, ByRef afTarget() As Single, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal nVariable As Integer) As Integer

        ' Open is called before the Try, so if opening fails the Finally does not run and there is
        ' nothing to close.
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        Dim sSQL As String
        Dim sTable As String
        Dim aoFields As Data.DataTable
        Dim lSize As Integer
        Dim sProgress As String = TL("Creating Grid for " & IIf(bLong, "Long", "Short") & " Network (Input " & nVariable & " of " & mnNumInputs & ").")
        Dim sInput As String = "Input" & nVariable
        Dim sTarget As String = "Target"

105:    oConn.Open()
        Try

            sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
            Dim sWhere As String = AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, True)
            ' Only the chosen input and the target are selected, which keeps the DataTable to two
            ' columns.
            sSQL = "SELECT " & sInput & ", " & sTarget & " FROM [" & sTable & "]" & sWhere


            ' Attaches USE = 1 with WHERE when AddWhereStatement returned an empty string,
            ' otherwise with AND.
            sSQL &= IIf(sWhere.Length = 0, " WHERE ", " AND ") & "USE = 1"

            ' The database returns the rows already ordered by the input value, so no sorting is
            ' needed here.
            sSQL &= " ORDER BY " & sInput & " ASC"

            aoFields = oConn.GetDataTable(sSQL, sTable)

            If aoFields IsNot Nothing Then

                lSize = aoFields.Rows.Count
                ' Arrays are sized to the row count; zero rows give empty arrays.
                ReDim afData(lSize - 1)
                ReDim afTarget(lSize - 1)

                For GetSortedData = 0 To lSize - 1
106:                afTarget(GetSortedData) = aoFields.Rows(GetSortedData)(sTarget)
                    afData(GetSortedData) = aoFields.Rows(GetSortedData)(sInput)
                    ' A progress message goes out every 250 rows. At row 500 of 1000 the text is
                    ' 50.00; row 0 shows .00 because the # digit in the format is optional.
                    If GetSortedData Mod 250 = 0 Then
108:                    RaiseEvent Message(sProgress, TL("%1%", Format$(GetSortedData / lSize * 100, "#.00")))
                    End If
                Next GetSortedData

                RaiseEvent Message(sProgress, TL("%1%", Format$(GRID_POINTS, "#.00")))

                aoFields.Dispose()
                aoFields = Nothing

            End If

        Finally
            oConn.Close()
            oConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Walks records 0 to lEndRec. Each record whose signal is a long buy (bLong) or a short sell
    ''' (not bLong) takes the next data-set row, counted by lSample. So the data-set rows must be in
    ''' the same order as those signals, one row per signal. Every other record gets 0, and only the
    ''' chosen side's output array is written. Only the chosen side's data set is read, so only
    ''' that set needs row lSample.
    ''' </summary>
    Public Sub CalculatePlotOutput(ByVal bLong As Boolean, ByVal lEndRec As Integer, ByRef anSignals() As Short, ByRef afInputs() As Single, ByRef afDataSetLong(,) As Single, ByRef afDataSetShort(,) As Single, ByRef afOutputIndiLong() As Single, ByRef afOutputIndiShort() As Single)

        Dim sStack As String = String.Empty

        Try

            ' lSample counts the matching signals already handled, so it indexes the next data-set
            ' row; it starts at 0 on each call. afInputs is overwritten and reused for every
            ' RunNetwork call and must hold mnNumInputs entries. anSignals and the chosen output
            ' array need at least lEndRec + 1 entries.
            Dim lSample As Integer
            Dim i As Integer
            Dim j As Integer


100:        For i = 0 To lEndRec

101:            If anSignals(i) = IIf(bLong, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort) Then

111:                For j = 0 To mnNumInputs - 1
122:                    afInputs(j) = If(bLong, afDataSetLong(lSample, j), afDataSetShort(lSample, j))
                    Next j

123:                If bLong Then
124:                    afOutputIndiLong(i) = RunNetwork(afInputs)
                    Else
126:                    afOutputIndiShort(i) = RunNetwork(afInputs)
                    End If

113:                lSample += 1

                Else

114:                If bLong Then
115:                    afOutputIndiLong(i) = 0
                    End If
116:                If Not bLong Then
117:                    afOutputIndiShort(i) = 0
                    End If

                End If

            Next i

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' After an exception, the output array is filled only up to the failing record.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try


    End Sub

    ''' <summary>
    ''' Backs mnNumInputs, which sizes mafGrid and mabPerf in RescaleDataSet and sets how many
    ''' values CalculatePlotOutput copies into afInputs. The setter accepts any Int16 without
    ''' checks.
    ''' </summary>
    Public Property Inputs() As Int16
        Get
            Dim sStack As String = String.Empty

            ' As in every getter here, the read is wrapped so an exception accepted by
            ' FilterNativeException is logged rather than thrown; the setters have no such
            ' wrapper.
            Try
                Inputs = mnNumInputs
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Int16)
            mnNumInputs = Value
        End Set
    End Property


    Public Property Longs() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                Longs = mlNumLongs
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mlNumLongs = Value
        End Set
    End Property


    Public Property Shorts() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                Shorts = mlNumShorts
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mlNumShorts = Value
        End Set
    End Property


    ''' <summary>
    ''' Exposes mnSamplesOutOfRange; the setter lets callers overwrite or reset the stored count
    ''' directly.
    ''' </summary>
    Public Property SamplesOutOfRange() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                SamplesOutOfRange = mnSamplesOutOfRange
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnSamplesOutOfRange = Value
        End Set
    End Property


    Public Property HiddenNeurons() As Int16
        Get
            Dim sStack As String = String.Empty

            Try
                HiddenNeurons = mnNumHiddenNeurons
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Int16)
            mnNumHiddenNeurons = Value
        End Set
    End Property

    Public Property HiddenNeuronsTwo() As Int16
        Get
            Dim sStack As String = String.Empty

            Try
                HiddenNeuronsTwo = mnNumHiddenNeuronsTwo
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Int16)
            mnNumHiddenNeuronsTwo = Value
        End Set
    End Property

    Public Property Epochs() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                Epochs = mnNumEpochs
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumEpochs = Value
        End Set
    End Property


    Public Property ExtraLayer() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                ExtraLayer = mbExtraLayer
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExtraLayer = Value
        End Set
    End Property


    Public Property TransferFunction() As enuTransferFunction
        Get
            Dim sStack As String = String.Empty

            Try
                TransferFunction = mnTransferFunction
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As enuTransferFunction)
            mnTransferFunction = Value
        End Set
    End Property


    Public Property MaxSamples() As Integer
        Get
            Dim sStack As String = String.Empty

            Try
                MaxSamples = mnMaxSamples
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnMaxSamples = Value
        End Set
    End Property

    Public Property LearningRate() As Single
        Get
            Dim sStack As String = String.Empty

            Try
                LearningRate = mfLearningRate
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfLearningRate = Value
        End Set
    End Property

End Class
