' Holds the settings and weights of a neural network whose weights run from the inputs to a hidden
' layer, optionally to a second hidden layer, and then to a single output, and rebuilds that
' network from database tables or from a serialized copy. LoadDataTables is called first. It reads
' one side's weight, grid, certainty and statistics tables, named by a unique ID plus a long or
' short suffix. LoadNetwork then filters those rows by symbol, date and individual and packs the
' matches into the weight, grid and statistics arrays. Both steps depend on the sizes and flags
' already being set on the instance: the input and hidden counts, and the global, dynamic,
' cluster, data-mining and discretize flags. ISerializable support saves and restores the weights
' with those settings, and ResetNetwork drops the weight and grid arrays.
Imports OSUtility
Imports OSUtility.modDBUtils
Imports OSUtility.modUtilities
Imports OSUtility.modMiningUtils
Imports EldeLin.modOTError
Imports System.Runtime.Serialization
Imports System.Math

<Serializable()> _
Partial Public Class CNeuralNetwork
    Implements ISerializable

    ''' <summary>
    ''' Table names are built by appending one of these suffixes to the caller's unique ID. The -L
    ''' forms are chosen when bLong is True and the -S forms otherwise; for example, ID "N1" with
    ''' bLong True gives "N1_Winputhidden-L".
    ''' </summary>
    Public Const LONG_DATA_TABLE As String = "_Data-L"
    Public Const SHORT_DATA_TABLE As String = "_Data-S"
    Public Const LONG_INPUTLAYER_TABLE As String = "_Winputhidden-L"
    Public Const SHORT_INPUTLAYER_TABLE As String = "_Winputhidden-S"
    Public Const LONG_HIDDENLAYER_TABLE As String = "_Whiddenhidden-L"
    Public Const SHORT_HIDDENLAYER_TABLE As String = "_Whiddenhidden-S"
    Public Const LONG_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-L"
    Public Const SHORT_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-S"
    Public Const LONG_GRID_TABLE As String = "_Grid-L"
    Public Const SHORT_GRID_TABLE As String = "_Grid-S"
    Public Const LONG_INFO_TABLE As String = "_Certainty-L"
    Public Const SHORT_INFO_TABLE As String = "_Certainty-S"
    Public Const ONLINE_TRAINING_ITERS As Integer = 10
    ''' <summary>
    ''' Each grid row holds GRID_POINTS + 1 bounds, which LoadNetwork reads from columns Bound0
    ''' through Bound100.
    ''' </summary>
    Public Const GRID_POINTS As Integer = 100

    Public Event OTRun As OTRunEventHandler
    Public Event BTRun As BTRunEventHandler
    Public Event Message As MessageEventHandler

    ''' <summary>
    ''' When set, the network has a second hidden layer: mafWhh and mafNet2 are used, and mafWho is
    ''' sized from mnNumHiddenNeuronsTwo instead of mnNumHiddenNeurons.
    ''' </summary>
    Private mbExtraLayer As Boolean
    Private mnTransferFunction As enuTransferFunction
    ''' <summary>
    ''' mafWih, mafGrid, mabPerf and matVariableStats all get mnNumInputs + 1 entries in their first
    ''' dimension, because ReDim takes an upper bound rather than a count.
    ''' </summary>
    Private mnNumInputs As Short
    Private mlNumShorts As Integer
    Private mlNumLongs As Integer
    Private mnSamplesOutOfRange As Integer
    Private mnNumHiddenNeurons As Short
    Private mnNumHiddenNeuronsTwo As Short
    Private mnNumEpochs As Integer
    Private mnMaxSamples As Integer
    Private mnWarmUp As Integer
    Private mbDiscretize As Boolean
    Private mnNumBins As Short
    ''' <summary>
    ''' When set, LoadDataTables and LoadNetwork skip every weight and grid table, so only the
    ''' statistics tables and matVariableStats are handled.
    ''' </summary>
    Private mbDataMining As Boolean
    Private mfLearningRate As Single
    Private mbAdaptive As Boolean
    Private mfMomentum As Single
    Private mfMaxError As Single
    Private mfOutlierStDev As Single
    Private mafWih(,) As Double    'Weights between Input and Hidden layers
    Private mafWhh(,) As Double    'Weights between Hidden and Hidden (optional) layer
    Private mafWho() As Double     'Weights between Hidden and Output layers
    ''' <summary>
    ''' ResetNetwork clears the _1 and _2 weight arrays together with the main weights, and
    ''' GetObjectData does not write them.
    ''' </summary>
    Private mafWih_1(,) As Double
    Private mafAvgGradWih(,) As Double  'Used for adapting learning rate
    Private mafLRateih(,) As Single
    Private mafWhh_1(,) As Double
    Private mafAvgGradWhh(,) As Double  'Used for adapting learning rate
    Private mafLRatehh(,) As Single
    Private mafWho_1() As Double
    Private mafAvgGradWho() As Double  'Used for adapting learning rate
    Private mafLRateho() As Single
    Private mafWih_2(,) As Double
    Private mafWhh_2(,) As Double
    Private mafWho_2() As Double
    Private mafNet() As Double     'Net values of hidden neurons
    Private mafNet2() As Double
    ''' <summary>
    ''' Holds one row per input, filled from the Bound columns of the grid table.
    ''' </summary>
    Private mafGrid(,) As Double
    ''' <summary>
    ''' Holds one flag per input, True where the grid row's Perf column is nonzero.
    ''' </summary>
    Private mabPerf() As Boolean
    Private mafCertainty() As Single
    Private mafCertaintyValidation() As Single
    Private mafCertaintyGeneralization() As Single
    Private mnLastEpoch As Integer
    Private msPath As String
    Private mbQuit As Boolean
    Private mnTrainFor As enuTrainFor
    Private mnPrecision As Integer
    Private mbValidation As Boolean
    Private mfValidationSamples As Single
    Private mbGeneralization As Boolean
    Private mfGeneralizationSamples As Single
    Private mbAutomatic As Boolean
    Private mbBackTest As Boolean
    Private mnBarsPriorTo As Integer
    Private mdLastDate As Date
    ''' <summary>
    ''' mbGlobal, mbDynamic and mbCluster decide which stored rows belong to this network: unless
    ''' global, a row must match the symbol; when dynamic, it must also match the date; when
    ''' clustered, it must also match the individual number.
    ''' </summary>
    Private mbGlobal As Boolean
    Private mbDynamic As Boolean
    Private mnDynamicStep As enuDynamicStepType
    Private mbCluster As Boolean
    Private mnNumIndividuals As Integer
    Private mbManual As Boolean
    ''' <summary>
    ''' Holds the average and standard deviation per input; LoadNetwork fills it only when
    ''' mbDiscretize is set.
    ''' </summary>
    Public matVariableStats() As tVariableStatistics
    Private manBins() As Short
    Private mnMaxBins As Short
    Private mnGridPoints As Short
    Private mnRescaleMethod As enuRescaleMethod

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Deserialization constructor. Each key must match a name written in GetObjectData. Fields not
    ''' listed here, such as msPath, the learning-rate arrays and the previous-weight copies, start
    ''' at their defaults; the hidden-neuron buffers RunNetwork fills are sized again here.
    ''' </summary>
    Protected Sub New( _
            ByVal oData As SerializationInfo, _
            ByVal oContext As StreamingContext _
            )
        mafWih = DirectCast(oData.GetValue("mafWih", GetType(Double(,))), Double(,))
        mafWhh = DirectCast(oData.GetValue("mafWhh", GetType(Double(,))), Double(,))
        mafWho = DirectCast(oData.GetValue("mafWho", GetType(Double())), Double())
        mbExtraLayer = DirectCast(oData.GetValue("mbExtraLayer", GetType(Boolean)), Boolean)
        mnNumInputs = DirectCast(oData.GetValue("mnNumInputs", GetType(Short)), Short)
        mnNumHiddenNeurons = DirectCast(oData.GetValue("mnNumHiddenNeurons", GetType(Short)), Short)
        mnNumHiddenNeuronsTwo = DirectCast(oData.GetValue("mnNumHiddenNeuronsTwo", GetType(Short)), Short)
        mnMaxSamples = DirectCast(oData.GetValue("mnMaxSamples", GetType(Integer)), Integer)
        mfLearningRate = DirectCast(oData.GetValue("mfLearningRate", GetType(Single)), Single)
        mbAdaptive = DirectCast(oData.GetValue("mbAdaptive", GetType(Boolean)), Boolean)
        mfMomentum = DirectCast(oData.GetValue("mfMomentum", GetType(Single)), Single)
        mfMaxError = DirectCast(oData.GetValue("mfMaxError", GetType(Single)), Single)
        mfOutlierStDev = DirectCast(oData.GetValue("mfOutlierStDev", GetType(Single)), Single)
        mabPerf = DirectCast(oData.GetValue("mabPerf", GetType(Boolean())), Boolean())
        mafGrid = DirectCast(oData.GetValue("mafGrid", GetType(Double(,))), Double(,))
        mafCertainty = DirectCast(oData.GetValue("mafCertainty", GetType(Single())), Single())
        mafCertaintyValidation = DirectCast(oData.GetValue("mafCertaintyValidation", GetType(Single())), Single())
        mafCertaintyGeneralization = DirectCast(oData.GetValue("mafCertaintyGeneralization", GetType(Single())), Single())
        mnLastEpoch = DirectCast(oData.GetValue("mnLastEpoch", GetType(Integer)), Integer)
        mbGlobal = DirectCast(oData.GetValue("mbGlobal", GetType(Boolean)), Boolean)
        mbDynamic = DirectCast(oData.GetValue("mbDynamic", GetType(Boolean)), Boolean)
        ' Enum fields are read back as Integer and then cast to their enum type.
        mnDynamicStep = DirectCast(oData.GetValue("mnDynamicStep", GetType(Integer)), enuDynamicStepType)
        mbCluster = DirectCast(oData.GetValue("mbCluster", GetType(Boolean)), Boolean)
        mnNumIndividuals = DirectCast(oData.GetValue("mnNumIndividuals", GetType(Integer)), Integer)
        mnPrecision = DirectCast(oData.GetValue("mnPrecision", GetType(Integer)), Integer)
        mbValidation = DirectCast(oData.GetValue("mbValidation", GetType(Boolean)), Boolean)
        mfValidationSamples = DirectCast(oData.GetValue("mfValidationSamples", GetType(Single)), Single)
        mbGeneralization = DirectCast(oData.GetValue("mbGeneralization", GetType(Boolean)), Boolean)
        mfGeneralizationSamples = DirectCast(oData.GetValue("mfGeneralizationSamples", GetType(Single)), Single)
        mdLastDate = DirectCast(oData.GetValue("mdLastDate", GetType(Date)), Date)
        mnBarsPriorTo = DirectCast(oData.GetValue("mnBarsPriorTo", GetType(Integer)), Integer)
        mbBackTest = DirectCast(oData.GetValue("mbBackTest", GetType(Boolean)), Boolean)
        mbAutomatic = DirectCast(oData.GetValue("mbAutomatic", GetType(Boolean)), Boolean)
        mnTrainFor = DirectCast(oData.GetValue("mnTrainFor", GetType(Integer)), enuTrainFor)
        mnNumEpochs = DirectCast(oData.GetValue("mnNumEpochs", GetType(Integer)), Integer)
        mnTransferFunction = DirectCast(oData.GetValue("mnTransferFunction", GetType(Integer)), enuTransferFunction)
        mnWarmUp = DirectCast(oData.GetValue("mnWarmUp", GetType(Integer)), Integer)
        mbDiscretize = DirectCast(oData.GetValue("mbDiscretize", GetType(Boolean)), Boolean)
        ' GetObjectData widens this Short to Integer, so it is read as Integer and narrowed back
        ' with CShort.
        mnNumBins = CShort(DirectCast(oData.GetValue("mnNumBins", GetType(Integer)), Integer))
        mbDataMining = DirectCast(oData.GetValue("mbDataMining", GetType(Boolean)), Boolean)
        mnRescaleMethod = DirectCast(oData.GetValue("mnRescaleMethod", GetType(Integer)), enuRescaleMethod)
        mnSamplesOutOfRange = DirectCast(oData.GetValue("mnSamplesOutOfRange", GetType(Integer)), Integer)
        ' A ReDim upper bound of count - 1 gives exactly one slot per hidden neuron; mafNet2 stays
        ' Nothing for a one-hidden-layer network.
        ReDim mafNet(mnNumHiddenNeurons - 1)
        If mbExtraLayer Then ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
    End Sub

    ''' <summary>
    ''' Demands the SerializationFormatter permission from callers before the object's state can be
    ''' pulled out through this method.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        oData.AddValue("mafWih", mafWih, GetType(Single(,)))
        oData.AddValue("mafWhh", mafWhh, GetType(Single(,)))
        oData.AddValue("mafWho", mafWho, GetType(Single()))
        oData.AddValue("mbExtraLayer", mbExtraLayer, GetType(Boolean))
        oData.AddValue("mnNumInputs", mnNumInputs, GetType(Short))
        oData.AddValue("mnNumHiddenNeurons", mnNumHiddenNeurons, GetType(Short))
        oData.AddValue("mnNumHiddenNeuronsTwo", mnNumHiddenNeuronsTwo, GetType(Short))
        oData.AddValue("mnMaxSamples", mnMaxSamples, GetType(Integer))
        oData.AddValue("mfLearningRate", mfLearningRate, GetType(Single))
        oData.AddValue("mbAdaptive", mbAdaptive, GetType(Boolean))
        oData.AddValue("mfMomentum", mfMomentum, GetType(Single))
        oData.AddValue("mfMaxError", mfMaxError, GetType(Single))
        oData.AddValue("mfOutlierStDev", mfOutlierStDev, GetType(Single))
        oData.AddValue("mabPerf", mabPerf, GetType(Boolean()))
        oData.AddValue("mafGrid", mafGrid, GetType(Single(,)))
        oData.AddValue("mafCertainty", mafCertainty, GetType(Single()))
        oData.AddValue("mafCertaintyValidation", mafCertaintyValidation, GetType(Single()))
        oData.AddValue("mafCertaintyGeneralization", mafCertaintyGeneralization, GetType(Single()))
        oData.AddValue("mnLastEpoch", mnLastEpoch, GetType(Integer))
        oData.AddValue("mbGlobal", mbGlobal, GetType(Boolean))
        oData.AddValue("mbDynamic", mbDynamic, GetType(Boolean))
        ' Enum values are stored as Integer, and the deserialization constructor reads them back
        ' the same way and casts them.
        oData.AddValue("mnDynamicStep", mnDynamicStep, GetType(Integer))
        oData.AddValue("mbCluster", mbCluster, GetType(Boolean))
        oData.AddValue("mnNumIndividuals", mnNumIndividuals, GetType(Integer))
        oData.AddValue("mnPrecision", mnPrecision, GetType(Integer))

        oData.AddValue("mbValidation", mbValidation, GetType(Boolean))
        oData.AddValue("mfValidationSamples", mfValidationSamples, GetType(Single))
        oData.AddValue("mbGeneralization", mbGeneralization, GetType(Boolean))
        oData.AddValue("mfGeneralizationSamples", mfGeneralizationSamples, GetType(Single))
        oData.AddValue("mdLastDate", mdLastDate, GetType(Date))
        oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
        oData.AddValue("mbBackTest", mbBackTest, GetType(Boolean))
        oData.AddValue("mbAutomatic", mbAutomatic, GetType(Boolean))
        oData.AddValue("mnTrainFor", mnTrainFor, GetType(Integer))
        oData.AddValue("mnNumEpochs", mnNumEpochs, GetType(Integer))
        oData.AddValue("mnTransferFunction", mnTransferFunction, GetType(Integer))
        oData.AddValue("mnWarmUp", mnWarmUp, GetType(Integer))
        oData.AddValue("mbDiscretize", mbDiscretize, GetType(Boolean))
        ' Widens the Short to Integer here; the constructor narrows it back.
        oData.AddValue("mnNumBins", mnNumBins, GetType(Integer))
        oData.AddValue("mbDataMining", mbDataMining, GetType(Boolean))
        oData.AddValue("mnRescaleMethod", mnRescaleMethod, GetType(enuRescaleMethod))
        oData.AddValue("mnSamplesOutOfRange", mnSamplesOutOfRange, GetType(Integer))

    End Sub

    ''' <summary>
    ''' Drops every weight and grid array so the next LoadNetwork allocates fresh ones; sizes,
    ''' flags, the mafNet buffers and matVariableStats are left as they are.
    ''' </summary>
    Public Sub ResetNetwork()
        Dim sStackTrace As String = String.Empty

        Try
            mafGrid = Nothing
            mafWih = Nothing
            mafWih_1 = Nothing
            mafWih_2 = Nothing
            mafWhh = Nothing
            mafWhh_1 = Nothing
            mafWhh_2 = Nothing
            mafWho = Nothing
            mafWho_1 = Nothing
            mafWho_2 = Nothing

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            ' Logs the exception with the managed stack trace followed by the sStackTrace text and
            ' does not rethrow it, so the caller sees a normal return.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)
        End Try

    End Sub

#Region "  Initialization  "


    ''' <summary>
    ''' Reads one side (long or short) of the tables for sUniqueID into the ByRef tables. Returns
    ''' True once every required table is read, and False if a required table fails to load or the
    ''' exception handler runs.
    ''' </summary>
    Public Function LoadDataTables(oConn As CADOConnection, bLong As Boolean, sUniqueID As String, ByRef dtDataWih As DataTable, ByRef dtDataWhh As DataTable, ByRef dtDataWho As DataTable, ByRef dtDataGrid As DataTable, ByRef dtInfo As DataTable, ByRef adtStats() As DataTable, ByRef dtRegression As DataTable) As Boolean
        Dim sStackTrace As String = String.Empty
        Dim sTable As String = Nothing
        Dim nStats As Integer = 0

        Try
            If Not mbDataMining Then
                ' IIf picks the suffix, and CStr is needed because IIf returns Object.
                sTable = sUniqueID + CStr(IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE))
                ' A failed required load jumps to CleanUp with the result False, which also skips
                ' the statistics tables.
                If Not GetDataTable(oConn, sTable, "ID", dtDataWih) Then
                    LoadDataTables = False
                    GoTo CleanUp
                End If

                ' The hidden-to-hidden table is read only for a two-hidden-layer network;
                ' otherwise dtDataWhh is left as passed in.
                If mbExtraLayer Then
                    sTable = sUniqueID + CStr(IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE))
                    If Not GetDataTable(oConn, sTable, "ID", dtDataWhh) Then
                        LoadDataTables = False
                        GoTo CleanUp
                    End If
                End If

                sTable = sUniqueID + CStr(IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE))
                If Not GetDataTable(oConn, sTable, "ID", dtDataWho) Then
                    LoadDataTables = False
                    GoTo CleanUp
                End If

                sTable = sUniqueID + CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
                If Not GetDataTable(oConn, sTable, "ID", dtDataGrid) Then
                    LoadDataTables = False
                    GoTo CleanUp
                End If

                sTable = sUniqueID + CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
                ' The certainty table is keyed by Epoch and is optional: its load result is
                ' ignored, so a missing table does not fail the load.
                GetDataTable(oConn, sTable, "Epoch", dtInfo)
            End If

            ' Statistics tables are numbered from 1 and read until the first missing number. For
            ' example, if _Stats1-L and _Stats2-L exist but _Stats3-L does not, adtStats gets two
            ' entries, at indices 0 and 1. If none exist, adtStats is left as passed in. This loop
            ' runs in data-mining mode too.
            Do Until Not oConn.TableExists(sUniqueID + "_Stats" + CStr(nStats + 1) + CStr(IIf(bLong, "-L", "-S")))
                ' ReDim Preserve grows the array by one slot and keeps the tables already read.
                ReDim Preserve adtStats(nStats)
                ' Each statistics table is keyed by Bin, and its load result is not checked.
                GetDataTable(oConn, sUniqueID + "_Stats" + CStr(nStats + 1) + CStr(IIf(bLong, "-L", "-S")), "Bin", adtStats(nStats))
                nStats += 1
            Loop

            LoadDataTables = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)
        End Try

' The success path, the GoTo paths and the handler all end here; no cleanup work is done.
CleanUp:

    End Function

    ''' <summary>
    ''' Copies the rows that belong to this symbol, date and individual from the tables
    ''' LoadDataTables filled into the weight, grid and statistics arrays. Returns whether each
    ''' table consulted gave at least one matching row. Sizes come from mnNumInputs and the hidden
    ''' counts already set on the instance, and ReDim discards any earlier weights.
    ''' </summary>
    Public Function LoadNetwork(dtDataWih As DataTable, dtDataWhh As DataTable, dtDataWho As DataTable, dtDataGrid As DataTable, adtStats() As DataTable, dtRegression As DataTable, sSymbol As String, dDate As Date, nIndividual As Integer) As Boolean
        Dim sStackTrace As String = String.Empty
        Dim lCtr As Integer = 0
        Dim lCtr2 As Integer = 0
        Dim nCol As Integer
        Dim bRead As Boolean
        ' Starts True so that each table's result can be ANDed into it.
        Dim bAtLeastOne As Boolean = True

        Try
            If Not mbDataMining Then
                'Initialize Input to Hidden Weight arrays to current configuration (only for this symbol if not global)
                ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
                ReDim mafWho(mnNumHiddenNeurons)
                ReDim mafNet(mnNumHiddenNeurons - 1)
                ' The second dimension runs from 0 to GRID_POINTS + 1, one slot past the Bound0 to
                ' Bound100 columns read below, so the last column stays zero.
                ReDim mafGrid(mnNumInputs, GRID_POINTS + 1)
                ReDim mabPerf(mnNumInputs)

                If mbExtraLayer Then
                    ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                    ' Replaces the mafWho sized above, because the output weights follow the
                    ' second hidden layer when it exists.
                    ReDim mafWho(mnNumHiddenNeuronsTwo)
                    ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
                End If

                ' Matching rows are packed in table order from index 0 through lCtr2, so the row
                ' order decides which input each weight row belongs to. For example, with rows for
                ' symbols A, B, A, sSymbol A and a non-global network, table rows 0 and 2 become
                ' mafWih rows 0 and 1.
                For lCtr = 0 To dtDataWih.Rows.Count - 1
                    bRead = True
                    If Not mbGlobal Then
                        ' SQLFixup is applied to the stored symbol before the comparison, so
                        ' sSymbol is compared with the stored symbol as SQLFixup returns it.
                        bRead = sSymbol = SQLFixup(CStr(dtDataWih.Rows(lCtr).Item("Symbol")))
                    End If
                    If mbDynamic Then
                        bRead = bRead And (dDate = CDate(dtDataWih.Rows(lCtr).Item("Date")))
                    End If
                    If mbCluster Then
                        bRead = bRead And (nIndividual = CInt(dtDataWih.Rows(lCtr).Item("Individual")))
                    End If

                    If bRead Then
                        ' Hidden columns are named H1 to Hn and map to zero-based neuron indices.
                        For nCol = 1 To mnNumHiddenNeurons
                            ' CSng narrows the stored value to Single before it is widened back
                            ' into the Double array.
                            mafWih(lCtr2, nCol - 1) = CSng(dtDataWih.Rows(lCtr).Item("H" + CStr(nCol)))
                        Next nCol

                        lCtr2 += 1

                    End If

                Next lCtr

                ' A table with no matching row makes the whole load return False, but the later
                ' tables are still read.
                bAtLeastOne = lCtr2 > 0

                If mbExtraLayer Then
                    ' Resets lCtr2 so the hidden-to-hidden rows also pack from index 0.
                    lCtr2 = 0
                    For lCtr = 0 To dtDataWhh.Rows.Count - 1
                        bRead = True
                        If Not mbGlobal Then
                            bRead = sSymbol = SQLFixup(CStr(dtDataWhh.Rows(lCtr).Item("Symbol")))
                        End If
                        If mbDynamic Then
                            bRead = bRead And (dDate = CDate(dtDataWhh.Rows(lCtr).Item("Date")))
                        End If
                        If mbCluster Then
                            bRead = bRead And (nIndividual = CInt(dtDataWhh.Rows(lCtr).Item("Individual")))
                        End If

                        If bRead Then
                            For nCol = 1 To mnNumHiddenNeuronsTwo
                                mafWhh(lCtr2, nCol - 1) = CSng(dtDataWhh.Rows(lCtr).Item("H" + CStr(nCol)))
                            Next nCol

                            lCtr2 += 1

                        End If

                    Next lCtr

                    bAtLeastOne = bAtLeastOne And lCtr2 > 0

                End If

                lCtr2 = 0
                For lCtr = 0 To dtDataWho.Rows.Count - 1
                    bRead = True
                    If Not mbGlobal Then
                        bRead = sSymbol = SQLFixup(CStr(dtDataWho.Rows(lCtr).Item("Symbol")))
                    End If
                    If mbDynamic Then
                        bRead = bRead And (dDate = CDate(dtDataWho.Rows(lCtr).Item("Date")))
                    End If
                    If mbCluster Then
                        bRead = bRead And (nIndividual = CInt(dtDataWho.Rows(lCtr).Item("Individual")))
                    End If

                    If bRead Then
                        ' Each matching output row contributes one weight, taken from its OUT
                        ' column.
                        mafWho(lCtr2) = CSng(dtDataWho.Rows(lCtr).Item("OUT"))
                        lCtr2 += 1
                    End If
                Next lCtr

                bAtLeastOne = bAtLeastOne And lCtr2 > 0

                lCtr2 = 0
                For lCtr = 0 To dtDataGrid.Rows.Count - 1
                    bRead = True
                    If Not mbGlobal Then
                        bRead = sSymbol = SQLFixup(CStr(dtDataGrid.Rows(lCtr).Item("Symbol")))
                    End If
                    If mbDynamic Then
                        bRead = bRead And (dDate = CDate(dtDataGrid.Rows(lCtr).Item("Date")))
                    End If
                    If mbCluster Then
                        bRead = bRead And (nIndividual = CInt(dtDataGrid.Rows(lCtr).Item("Individual")))
                    End If

                    If bRead Then
                        ' Perf is read as an integer, and any nonzero value counts as True.
                        mabPerf(lCtr2) = CInt(dtDataGrid.Rows(lCtr).Item("Perf")) <> 0
                        For nCol = 0 To GRID_POINTS
                            mafGrid(lCtr2, nCol) = CSng(dtDataGrid.Rows(lCtr).Item("Bound" + CStr(nCol)))
                        Next nCol
                        lCtr2 += 1
                    End If
                Next lCtr

                bAtLeastOne = bAtLeastOne And lCtr2 > 0

            End If

            ' Reallocated on every call, including in data-mining mode, so earlier statistics are
            ' lost even when mbDiscretize is off.
            ReDim matVariableStats(mnNumInputs)

            ' Takes the Average and StandardDev columns of the regression rows, filtered the same
            ' way as the weight tables.
            If mbDiscretize Then
                lCtr2 = 0
                For lCtr = 0 To dtRegression.Rows.Count - 1
                    bRead = True
                    If Not mbGlobal Then
                        bRead = sSymbol = SQLFixup(CStr(dtRegression.Rows(lCtr).Item("Symbol")))
                    End If
                    If mbDynamic Then
                        bRead = bRead And (dDate = CDate(dtRegression.Rows(lCtr).Item("Date")))
                    End If
                    If mbCluster Then
                        bRead = bRead And (nIndividual = CInt(dtRegression.Rows(lCtr).Item("Individual")))
                    End If

                    If bRead Then
                        matVariableStats(lCtr2).dAverage = CDbl(dtRegression.Rows(lCtr).Item("Average"))
                        matVariableStats(lCtr2).dStandardDeviation = CDbl(dtRegression.Rows(lCtr).Item("StandardDev"))
                        lCtr2 += 1
                    End If
                Next lCtr
            End If

            ' Uses whatever lCtr2 last held: the regression count when discretizing, otherwise the
            ' grid count. In data-mining mode without discretizing it is zero, which makes the
            ' result False.
            bAtLeastOne = bAtLeastOne And lCtr2 > 0

            LoadNetwork = bAtLeastOne

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            ' When the handler runs, LoadNetwork is never assigned, so the function returns False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sStackTrace, False)
        End Try

    End Function

#End Region

End Class
