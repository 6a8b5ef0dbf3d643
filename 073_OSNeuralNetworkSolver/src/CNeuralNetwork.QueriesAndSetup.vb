' Reads trained-network records from a Jet database file and prepares settings and weights for the
' neural network. GetTrainedNets calls CheckNetworkExistance, then GetNetArrays once for the long
' side and once for the short side, and merges the distinct dates, symbols or individuals it
' finds. GetCertainty gets an epoch count from GetNoOfIterations, sizes per-epoch arrays to it and
' fills them through GetInfo; each of these opens its own connection to the same file.
' InitializeSettings applies defaults and ends with SetAutomaticSettings, whose layer sizes
' InitializeNetwork uses to allocate and randomize weights. CheckConvergence scans those weights
' for NaN, and PerformOnlineTrain calls it before every online training step.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO
Imports OSUtility.CADOConnection
Imports EldeLin
Imports OSUtility

Partial Public Class CNeuralNetwork
    Implements Runtime.Serialization.ISerializable

#Region " Membership Data "

    'Input data
    'Preprocessing data

    'Online Train Message

#End Region

    ''' <summary>
    ''' Fills only the output array that matches nNetworkType, with the distinct values from the
    ''' long-side and short-side tables, and returns True. It returns False when
    ''' CheckNetworkExistance reports no long, short or validation table, or when both sides give
    ''' nothing for the requested type. If the When filter accepts an exception, the exception is
    ''' logged and the function returns False, the Boolean default.
    ''' </summary>
    Public Function GetTrainedNets(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal nNetworkType As enuNetworkType, ByRef asSymbols() As String, ByRef adDates() As Date, ByRef anIndividuals() As Integer) As Boolean

        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim bLongVal As Boolean
        Dim bShortVal As Boolean
        Dim bLongCert As Boolean
        Dim bShortCert As Boolean
        Dim sTrainedSymbols() As String, sValidationSymbols() As String
        Dim adTrainedDates() As Date, adValidationDates() As Date, dDate As Date
        Dim sSymbol As String, nNo As Integer
        Dim anTrainedIndividuals() As Integer, anValidationIndividuals() As Integer
        Dim nIndividual As Integer
        Dim sCurrentErrorName As String = String.Empty
        Try

            ' Holds the current upper bound of the merged array. It is read again on every pass
            ' because each append makes the array one longer.
            Dim nNetWorkCount As Integer

            'Reset our list
            asSymbols = Nothing

            'Get our CADO information for long
            Call CheckNetworkExistance(oConn, sUniqueID, bLong, bShort, bLongVal, bShortVal, bLongCert, bShortCert)

            'Get details
            If bLong Or bShort Or bLongVal Or bShortVal Then
                ' The long side is read when either its training or its validation table exists,
                ' and its list becomes the base that the short side is merged into. The caller's
                ' oConn only serves CheckNetworkExistance; GetNetArrays opens its own connection
                ' on msPath.
                If bLong Or bLongVal Then GetNetArrays(msPath, sUniqueID, True, nNetworkType, sTrainedSymbols, adTrainedDates, anTrainedIndividuals)
                ' The short-side arrays stay Nothing when neither short table exists, or when
                ' mnTrainFor makes GetNetArrays return at once.
                If bShort Or bShortVal Then GetNetArrays(msPath, sUniqueID, False, nNetworkType, sValidationSymbols, adValidationDates, anValidationIndividuals)

                Select Case nNetworkType
                    Case enuNetworkType.enuDate
                        ' Nothing from either side for the requested type counts as no trained
                        ' nets.
                        If adTrainedDates Is Nothing And adValidationDates Is Nothing Then Return False
                        If adValidationDates Is Nothing Then
                            adDates = adTrainedDates
                        ElseIf adTrainedDates Is Nothing Then
                            adDates = adValidationDates
                        Else
                            ' Starts from the long-side list and appends each short-side date it
                            ' does not already hold. ReDim Preserve makes a larger array on every
                            ' append, so the result lists long-side entries first, then new
                            ' short-side entries in the order they were read.
                            adDates = adTrainedDates
                            For Each dDate In adValidationDates
                                nNetWorkCount = UBound(adDates)
                                If Array.IndexOf(adDates, dDate) < 0 Then
                                    ReDim Preserve adDates(nNetWorkCount + 1)
                                    adDates(nNetWorkCount + 1) = dDate
                                End If
                            Next dDate
                        End If

                    Case enuNetworkType.enuSymbol
                        If sTrainedSymbols Is Nothing And sValidationSymbols Is Nothing Then Return False
                        If sValidationSymbols Is Nothing Then
                            asSymbols = sTrainedSymbols
                        ElseIf sTrainedSymbols Is Nothing Then
                            asSymbols = sValidationSymbols
                        Else
                            ' Merge example: long side {A, B} and short side {B, C}. B is skipped
                            ' because IndexOf finds it, and C is appended at UBound + 1, giving
                            ' {A, B, C}. Appended values are also searched on later passes, so
                            ' repeats within the short side are dropped too.
                            asSymbols = sTrainedSymbols
                            For Each sSymbol In sValidationSymbols
                                nNetWorkCount = UBound(asSymbols)
                                If Array.IndexOf(asSymbols, sSymbol) < 0 Then
                                    ReDim Preserve asSymbols(nNetWorkCount + 1)
                                    asSymbols(nNetWorkCount + 1) = sSymbol
                                End If
                            Next sSymbol
                        End If

                    Case enuNetworkType.enuIndividual
                        ' Same rule for individuals. Long side {3, 7} and short side {7, 9} merge
                        ' to {3, 7, 9}.
                        If anTrainedIndividuals Is Nothing And anValidationIndividuals Is Nothing Then Return False
                        If anValidationIndividuals Is Nothing Then
                            anIndividuals = anTrainedIndividuals
                        ElseIf anTrainedIndividuals Is Nothing Then
                            anIndividuals = anValidationIndividuals
                        Else
                            anIndividuals = anTrainedIndividuals
                            For Each nIndividual In anValidationIndividuals
                                nNetWorkCount = UBound(anIndividuals)
                                If Array.IndexOf(anIndividuals, nIndividual) < 0 Then
                                    ReDim Preserve anIndividuals(nNetWorkCount + 1)
                                    anIndividuals(nNetWorkCount + 1) = nIndividual
                                End If
                            Next nIndividual
                        End If

                End Select

            Else
                ' None of the long, short, long-validation or short-validation tables exist.
                Return False
            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            ' The When filter runs before the stack unwinds, so it can receive the native
            ' exception pointers. sCurrentErrorName is passed to the filter and then appended to
            ' the logged stack text. Exceptions the filter rejects propagate to the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads one side's table and appends each distinct Date, Symbol or Individual value (chosen by
    ''' nNetworkType) to the matching ByRef array, starting at index 0. There is no Catch here, so a
    ''' failure reaches GetTrainedNets after the Finally closes the connection. The caller here
    ''' passes arrays that are still unassigned.
    ''' </summary>
    Private Sub GetNetArrays(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal nNetworkType As enuNetworkType, ByRef asSymbols() As String, ByRef adDates() As Date, ByRef anIndividuals() As Integer)

        Dim nCount As Integer
        ' The next free slot, which is also the count of distinct values stored so far. It only
        ' advances when a new value is written.
        Dim nIndex As Integer
        Dim sTableName As String
        Dim dDate As Date
        Dim sSymbol As String
        Dim sSelectSQL As String
        Dim oInfoData As DataTable
        ' The connection object is built here but opened only after the mnTrainFor test. When
        ' bLong is True and training is short-only, or bLong is False and training is long-only,
        ' the sub returns with the ByRef arrays untouched.
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        Dim nIndividual As Integer
        'Do we want training data
        If IIf(bLong, mnTrainFor = enuTrainFor.enuShort, mnTrainFor = enuTrainFor.enuLong) Then Exit Sub

        'Open our connection
        oConn.Open()
        Try

            'Get our unique table name
            If mbDataMining Then
                ' Data-mining runs read the per-side Stats1 table filtered on Bin = 1. Other runs
                ' read the info table filtered on Epoch = 1.
                sTableName = sUniqueID & CStr(IIf(bLong, "_Stats1-L", "_Stats1-S"))
                sSelectSQL = "SELECT * FROM [" & sTableName & "] WHERE Bin = 1"
            Else
                sTableName = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
                sSelectSQL = "SELECT * FROM [" & sTableName & "] WHERE Epoch = 1"
            End If
            ' The first sort key added opens ORDER BY and later keys follow after a comma. Not
            ' global, dynamic and cluster gives " ORDER BY Symbol ASC, Date ASC, Individual ASC".
            ' Global and dynamic gives " ORDER BY Date ASC". Global, not dynamic and cluster gives
            ' " ORDER BY Individual ASC". Global alone adds no ORDER BY. The row order decides the
            ' order in which distinct values land in the arrays.
            If Not mbGlobal Then sSelectSQL = sSelectSQL & " ORDER BY Symbol ASC"
            If mbDynamic Then sSelectSQL = sSelectSQL & CStr(IIf(mbGlobal, " ORDER BY ", ", ")) & "Date ASC"
            If mbCluster Then sSelectSQL = sSelectSQL & CStr(IIf(mbGlobal And Not mbDynamic, " ORDER BY ", ", ")) & "Individual ASC"

            'Insert the SQL into our table
            oInfoData = oConn.GetDataTable(sSelectSQL, sTableName)
            ' The Finally still closes the connection on this early exit.
            If oInfoData Is Nothing Then Exit Sub

            'Loop through each row
            For nCount = 0 To oInfoData.Rows.Count - 1
                'define key variables
                Select Case nNetworkType
                    Case enuNetworkType.enuDate
                        ' Array.IndexOf on the growing array keeps each date once, in first-seen
                        ' order. OrElse skips the search while the array is still Nothing.
                        dDate = CDate(oInfoData.Rows(nCount)("Date"))
                        'Do not duplicate entries.
                        If adDates Is Nothing OrElse Array.IndexOf(adDates, dDate) < 0 Then
                            ' The array grows by one slot per new value, so n distinct values
                            ' cause n reallocations.
                            ReDim Preserve adDates(nIndex)
                            adDates(nIndex) = dDate
                            nIndex += 1
                        End If

                    Case enuNetworkType.enuSymbol
                        ' Same distinct-append rule for the Symbol column.
                        sSymbol = CStr(oInfoData.Rows(nCount)("Symbol"))
                        If asSymbols Is Nothing OrElse Array.IndexOf(asSymbols, sSymbol) < 0 Then
                            ReDim Preserve asSymbols(nIndex)
                            asSymbols(nIndex) = sSymbol
                            nIndex += 1
                        End If

                    Case enuNetworkType.enuIndividual
                        ' Same distinct-append rule for the Individual column.
                        nIndividual = CInt(oInfoData.Rows(nCount)("Individual"))
                        If anIndividuals Is Nothing OrElse Array.IndexOf(anIndividuals, nIndividual) < 0 Then
                            ReDim Preserve anIndividuals(nIndex)
                            anIndividuals(nIndex) = nIndividual
                            nIndex += 1
                        End If

                End Select
            Next nCount

            'Dispose
            oInfoData.Dispose()
            oInfoData = Nothing
            oConn.Close()
            oConn.Dispose()
            ' Clearing oConn after closing it lets the Finally skip a second Close and Dispose. If
            ' an exception leaves oConn set, the Finally does the cleanup.
            oConn = Nothing

        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
                oConn.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills the long-side and short-side certainty arrays for one symbol, date and individual.
    ''' Each filled array runs from index 0 to the iteration count, with index 0 unused. Arrays are
    ''' resized and filled only when their count is above 1; otherwise they are left as passed, but
    ''' the count is still returned.
    ''' </summary>
    Public Sub GetCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bGlobal As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef nLongIterations As Integer, ByRef afCertaintyLong() As Single, ByRef afCertValLong() As Single, ByRef nShortIterations As Integer, ByRef afCertaintyShort() As Single, ByRef afCertValShort() As Single)

        Dim bLongExist As Boolean
        Dim bShortExist As Boolean
        Dim sCurrentErrorName As String = String.Empty
        Try
            ' This connection only serves the two TableExists checks. GetNoOfIterations and
            ' GetInfo each open their own connection to the same file.
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            'Open our connection
            oConn.Open()

            'Check to see if our long term tables exist
            bLongExist = (oConn.TableExists(sUniqueID & LONG_INFO_TABLE))
            bShortExist = (oConn.TableExists(sUniqueID & SHORT_INFO_TABLE))

            ' Both sides are queried once either table exists. For a side whose table is missing,
            ' GetNoOfIterations checks the table itself and returns 0.
            If (bLongExist Or bShortExist) Then


                'Get order
                nLongIterations = GetNoOfIterations(sPath, sUniqueID, True, sSymbol, dDate, nIndividual)
                ' Example: rows with epochs 1 to 5 give nLongIterations = 5, so the array is sized
                ' with bounds 0..5 and GetInfo writes 1..5. A network with a single epoch gets a
                ' count of 1 and no array.
                If nLongIterations > 1 Then
                    ReDim afCertaintyLong(nLongIterations)
                    ' The validation array is sized only when mbValidation, the same condition
                    ' under which GetInfo writes it.
                    If mbValidation Then ReDim afCertValLong(nLongIterations)
                    GetInfo(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, afCertaintyLong, afCertValLong)
                End If

                'Get order
                nShortIterations = GetNoOfIterations(sPath, sUniqueID, False, sSymbol, dDate, nIndividual)
                If nShortIterations > 1 Then
                    ReDim afCertaintyShort(nShortIterations)
                    If mbValidation Then ReDim afCertValShort(nShortIterations)
                    GetInfo(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, afCertaintyShort, afCertValShort)
                End If


            Else
                ' With neither table present, both counts are reported as 0 and the arrays are
                ' left as passed.
                nLongIterations = 0
                nShortIterations = 0
            End If

            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the Epoch of the last row after sorting Epoch ascending, which is the largest epoch
    ''' among the rows that pass the AddWhereStatement filter. It returns 0 when the table is
    ''' missing, when GetDataTable gives Nothing, when there are no rows, or, as the Integer
    ''' default, after a logged exception.
    ''' </summary>
    Public Function GetNoOfIterations(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer) As Integer

        Dim nEpoch As Integer = 0
        Dim sCurrentErrorName As String = String.Empty
        Try

            Dim sSelectSQL As String
            Dim oInfoTableExists As Boolean
            Dim dEqualDate As Date
            Dim nCount As Integer
            Dim sTableName As String
            Dim oInfoData As DataTable
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            'Open our connection
            oConn.Open()

            'Get our unique table name
            sTableName = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))

            'See if our table exist
            oInfoTableExists = (oConn.TableExists(sTableName))

            'Create a dummy date
            dEqualDate = #1/1/1970#

            If oInfoTableExists Then

                ' The WHERE clause comes from AddWhereStatement, which receives the symbol, the
                ' fixed dummy date, dDate and nIndividual.
                sSelectSQL = "SELECT * FROM [" & sTableName & "]"
                'Add where statement
                sSelectSQL = sSelectSQL & AddWhereStatement(sSymbol, dEqualDate, dDate, nIndividual, False)
                sSelectSQL = sSelectSQL & " ORDER BY Epoch ASC"

                'Insert the SQL into our table
                oInfoData = oConn.GetDataTable(sSelectSQL, sTableName)
                ' Closes the connection here because this return skips the shared cleanup below.
                If oInfoData Is Nothing Then
                    oConn.Close()
                    oConn.Dispose()
                    Return 0
                End If
                'Loop through each row
                For nCount = 0 To oInfoData.Rows.Count - 1
                    ' Each row overwrites nEpoch, so only the last row's value is kept. Rows with
                    ' epochs 1, 2 and 3 give 3.
                    nEpoch = CInt(oInfoData.Rows(nCount)("Epoch"))
                Next nCount

                oInfoData.Dispose()
                oInfoData = Nothing
            Else
                nEpoch = 0
            End If

            oConn.Close()
            oConn.Dispose()
            oConn = Nothing

            Return nEpoch

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Function

    ''' <summary>
    ''' Copies Certainty, and ValidationCertainty when mbValidation, from the rows sorted by Epoch
    ''' into the arrays at index row + 1. The arrays must already have an upper bound at least equal
    ''' to the row count. GetCertainty ensures this by sizing them from GetNoOfIterations, which
    ''' queries the same table with the same filter.
    ''' </summary>
    Public Sub GetInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef afCertainty() As Single, ByRef afCertaintyValidation() As Single)

        Dim sSelectSQL As String
        Dim nCount As Integer
        Dim sTableName As String
        Dim dEqualDate As Date
        Dim oInfoData As DataTable
        Dim sCurrentErrorName As String = String.Empty
        Try
            Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

            'Create a dummy date
            dEqualDate = #1/1/1970#

            'Open our connection
            oConn.Open()

            'Get our unique table name
            sTableName = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))

            'define our SQL
            sSelectSQL = "SELECT * FROM [" & sTableName & "]"
            'Add where statement
            sSelectSQL = sSelectSQL & AddWhereStatement(sSymbol, dEqualDate, dDate, nIndividual, False)
            'Add the order by
            sSelectSQL = sSelectSQL & " ORDER BY Epoch ASC"

            'Insert the SQL into our table
            oInfoData = oConn.GetDataTable(sSelectSQL, sTableName)
            ' Closes the connection itself because the cleanup below is skipped.
            If oInfoData Is Nothing Then
                oConn.Close()
                oConn.Dispose()
                Exit Sub
            End If
            'Loop through each row
            For nCount = 0 To oInfoData.Rows.Count - 1
                ' The index follows row position, not the Epoch value: rows 0, 1 and 2 fill
                ' indices 1, 2 and 3, and index 0 stays unset.
                afCertainty(nCount + 1) = CSng(oInfoData.Rows(nCount)("Certainty"))
                If mbValidation Then
                    ' Only written when mbValidation, because the validation array is only sized
                    ' in that case.
                    afCertaintyValidation(nCount + 1) = CSng(oInfoData.Rows(nCount)("ValidationCertainty"))
                End If
            Next nCount

            'Cleanup
            oInfoData.Dispose()
            oInfoData = Nothing
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub

    'Set the bin array
    Public Sub SetBinArray(ByVal anInputTypes() As Integer)

        ' Sizes manBins to mnNumInputs and gives each input a bin count from its type.
        ' anInputTypes needs at least mnNumInputs entries. mnGridPoints and mnMaxBins are only
        ' ever raised with Math.Max, so they keep any larger value held before the call.
        Dim nCount As Integer
        Dim sCurrentErrorName As String = String.Empty
        Try

            'Size the array
            ReDim manBins(mnNumInputs - 1)

            'Fill with user specified values
            For nCount = 0 To mnNumInputs - 1
                ' Example with mnNumBins = 10, input types {1, 2, 0}, and mnGridPoints and
                ' mnMaxBins starting at 0. manBins becomes {2, 3, 10}, mnGridPoints becomes max(2,
                ' 3, 9) = 9, and mnMaxBins becomes 10. A type 1 input adds 2 grid points, equal to
                ' its bins, while the default case adds mnNumBins - 1.
                Select Case anInputTypes(nCount)
                    Case 1
                        manBins(nCount) = 2
                        mnGridPoints = CShort(Math.Max(CInt(mnGridPoints), 2))

                    Case 2
                        manBins(nCount) = 3
                        mnGridPoints = CShort(Math.Max(CInt(mnGridPoints), 3))

                    Case Else
                        manBins(nCount) = mnNumBins
                        mnGridPoints = CShort(Math.Max(CInt(mnGridPoints), mnNumBins - 1))
                End Select
                ' Tracks the largest bin count across all inputs.
                mnMaxBins = CShort(Math.Max(mnMaxBins, manBins(nCount)))
            Next nCount

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub


    ''' <summary>
    ''' Sets defaults for mode, rescaling, long/short training, back testing and history length.
    ''' SetAutomaticSettings must come last because its sizes are computed from mnNumInputs.
    ''' mnNumInputs should therefore already hold the input count; with zero inputs the hidden layer
    ''' size becomes 0 and mnMaxSamples is raised to 500.
    ''' </summary>
    Public Sub InitializeSettings()

        Dim sCurrentErrorName As String = String.Empty
        Try

            'Initialize automatic
            mbAutomatic = True

            'Initialize global
            mbGlobal = False

            'Initialize dynamic
            mbDynamic = False

            'Initialize step
            mnDynamicStep = enuDynamicStepType.enuQuarterly

            'Initialize rescale
            mnRescaleMethod = enuRescaleMethod.enuLinear

            'Initialize WL/SL
            mnTrainFor = enuTrainFor.enuBoth

            'Back testing
            mbBackTest = True

            'Initialize our most recent information date
            mdLastDate = Today

            'Bars prior to
            mnBarsPriorTo = 1000

            ' Runs after the flags above so the derived network sizes are recomputed from the
            ' current input count.
            SetAutomaticSettings()
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Derives layer sizes and training parameters from mnNumInputs and turns off the second hidden
    ''' layer. The hidden neuron count uses CShort, which rounds halves to the even number: 5 inputs
    ''' give 7.5, which becomes 8, and 3 inputs give 4.5, which becomes 4.
    ''' </summary>
    Public Sub SetAutomaticSettings()

        Dim sCurrentErrorName As String = String.Empty
        Try

            'Assign hidden neurons
            mnNumHiddenNeurons = CShort(1.5 * mnNumInputs)

            'Assign size of second hidden layer.
            mnNumHiddenNeuronsTwo = 0

            'Initialize hidden layer
            mbExtraLayer = False

            'Max sample size.
            mnMaxSamples = 5 * mnNumHiddenNeurons * (mnNumInputs + 1)
            ' The sample cap is 5 × hidden × (inputs + 1), with a minimum of 500. 10 inputs give 5
            ' × 15 × 11 = 825. 4 inputs give 5 × 6 × 5 = 150, which is raised to 500.
            If mnMaxSamples < 500 Then mnMaxSamples = 500

            'Initialize back prop learning rate
            mfLearningRate = 0.05!

            'Initialize adaptive learning rate
            mbAdaptive = True

            'Initialize back prop momentum
            mfMomentum = 0.75!

            'Initialize back prop max error. 'v10 numbers. Previous 10 == 10%??
            mfMaxError = 5!

            'Initialize maximum number of StDevs from the mean to allow a sample to be included
            mfOutlierStDev = 5!

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub

    'Initialize the network

    Public Sub InitializeNetwork()

        Dim nCount1 As Integer
        Dim nCount2 As Integer
        Dim sCurrentErrorName As String = String.Empty
        ' Allocates the weight arrays from the current neuron counts, so SetAutomaticSettings or
        ' equivalent sizing must run first. Each layer's weights carry one extra row or entry for
        ' the bias term.
        Try

            'Redimension the arrays to add bias term
            ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
            ' These two have the same shape as mafWih but are left at zero here; only mafWih is
            ' randomized.
            ReDim mafWih_1(mnNumInputs, mnNumHiddenNeurons - 1)
            ReDim mafWih_2(mnNumInputs, mnNumHiddenNeurons - 1)
            ReDim mafNet(mnNumHiddenNeurons - 1)

            'Seed the random number generator.
            Randomize()

            'Initialize the weights randomly
            With Me
                ' The upper bound mnNumInputs includes the bias row. Rnd returns a value in [0,
                ' 1), so each weight falls in [-1, 1). Randomize reseeds from the system timer, so
                ' each call starts from different weights.
                For nCount1 = 0 To mnNumInputs
                    For nCount2 = 0 To mnNumHiddenNeurons - 1
                        mafWih(nCount1, nCount2) = (Rnd() * 2) - 1
                    Next nCount2
                Next nCount1

                If mbExtraLayer Then
                    ' mafWhh has mnNumHiddenNeurons + 1 rows, the extra one for the first layer's
                    ' bias, and mafWho has mnNumHiddenNeuronsTwo + 1 entries for the same reason.
                    ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                    ReDim mafWho(mnNumHiddenNeuronsTwo)
                    ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)

                    For nCount1 = 0 To mnNumHiddenNeurons
                        For nCount2 = 0 To mnNumHiddenNeuronsTwo - 1
                            mafWhh(nCount1, nCount2) = (Rnd() * 2) - 1
                        Next nCount2
                    Next nCount1

                    For nCount2 = 0 To mnNumHiddenNeuronsTwo
                        mafWho(nCount2) = (Rnd() * 2) - 1
                    Next nCount2
                Else
                    ' Without the extra layer, the output weights hold one entry per hidden neuron
                    ' plus the bias.
                    ReDim mafWho(mnNumHiddenNeurons)
                    For nCount2 = 0 To mnNumHiddenNeurons
                        mafWho(nCount2) = (Rnd() * 2) - 1
                    Next nCount2
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False when mafWih or mafWho is unallocated or any weight is NaN, and True otherwise.
    ''' It loops over the current neuron counts, so the arrays must still have the shapes
    ''' InitializeNetwork gave them. A logged exception returns the Boolean default, False.
    ''' </summary>
    Public Function CheckConvergence() As Boolean

        Dim nCount1 As Integer
        Dim nCount2 As Integer
        Dim sCurrentErrorName As String = String.Empty
        Try
            'First make sure there are values in the weights
            If mafWih Is Nothing Or mafWho Is Nothing Then Return False

            'Check to see if we have null values in our weights
            With Me
                For nCount1 = 0 To mnNumInputs
                    For nCount2 = 0 To mnNumHiddenNeurons - 1
                        ' Single weights widen to Double for the test; NaN stays NaN under
                        ' widening.
                        If Double.IsNaN(mafWih(nCount1, nCount2)) Then
                            Return False
                        End If
                    Next nCount2

                Next nCount1

                ' Checks the same layout that InitializeNetwork builds for the two-hidden-layer
                ' case.
                If mbExtraLayer Then
                    For nCount1 = 0 To mnNumHiddenNeurons
                        For nCount2 = 0 To mnNumHiddenNeuronsTwo - 1
                            If Double.IsNaN(mafWhh(nCount1, nCount2)) Then
                                Return False
                            End If
                        Next nCount2
                    Next nCount1
                    For nCount2 = 0 To mnNumHiddenNeuronsTwo
                        If Double.IsNaN(mafWho(nCount2)) Then
                            Return False
                        End If
                    Next nCount2
                Else
                    For nCount2 = 0 To mnNumHiddenNeurons
                        If Double.IsNaN(mafWho(nCount2)) Then
                            Return False
                        End If
                    Next nCount2
                End If
            End With

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try

    End Function

    'Now perform the online training
    Public Function PerformOnlineTrain(ByVal afDataSet(,) As Single, ByVal afTarget() As Single) As Boolean

        ' Trains on each row of afDataSet paired by index with afTarget. For every row it runs
        ' ONLINE_TRAINING_ITERS OnlineTrain steps, checking for NaN weights before each step and
        ' raising OTRun with the row index after each. Returns True only when mbQuit is set at the
        ' end of a row's steps. Finishing every row, or a logged exception, returns False.
        Dim nEpochs As Integer
        Dim nCounter As Integer
        Dim nCounter2 As Integer
        Dim fTarget As Single
        Dim afDataItem() As Single
        Dim sCurrentErrorName As String = String.Empty
        Try
            ' Allocated once and refilled for every row.
            ReDim afDataItem(mnNumInputs - 1)
            goProcess.PauseQueue(True)
            'Now go thru the dataset and train the network
            For nCounter = 0 To afTarget.Length - 1
                'Get data item.
                For nEpochs = 0 To mnNumInputs - 1
                    ' afDataSet needs at least afTarget.Length rows and mnNumInputs columns.
                    afDataItem(nEpochs) = afDataSet(nCounter, nEpochs)
                Next nEpochs
                fTarget = afTarget(nCounter)
                'Run online training.
                For nCounter2 = 1 To ONLINE_TRAINING_ITERS
                    ' A NaN weight sets mbQuit and leaves the step loop without training on it.
                    If CheckConvergence() Then
                        OnlineTrain(afDataItem, fTarget)
                        RaiseEvent OTRun(nCounter)
                    Else
                        mbQuit = True
                        Exit For
                    End If
                Next nCounter2

                ' A True mbQuit here stops the remaining rows and makes the function return True.
                If mbQuit Then
                    PerformOnlineTrain = True
                    Exit For
                End If
                ' Lets the process handle pending work between rows, not between individual
                ' training steps.
                goProcess.DoEvents(True)
            Next nCounter
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sCurrentErrorName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCurrentErrorName, False)
        End Try
    End Function

End Class
